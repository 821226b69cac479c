' Builds one project file for each row of the DLCT5 sheet in an Excel workbook. It loads a
' template project text, sets the calculation parameter and wind model once, then walks the sheet
' downward from row 11. Each row's cells are written into named parameters under the MSTART
' WINDSEL, MSTART WINDV and MSTART SIMCON sections, and the text is saved under
' out_go\run\DLCT5\<case name>. The thread culture is forced to en-US for the run and restored in
' the Finally block, which also shuts Excel down.
Imports Microsoft.Office.Interop
Imports System.Globalization
Module dlct5_iec_1
    Public Sub process_dlct5_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
#Region "Read excel and pj"
        Dim pj As String 'zeninka
        Dim pj_run As String 'pj gono name
        Dim changestr As String 'old name wo kaeru reference parameter
        '-readed Excel
        Dim excelApp As Excel.Application
        Dim EX_Book As Excel.Workbook
        Dim EX_sheet1 As Excel.Worksheet
        Dim excelrw As Integer
        Dim windModel As String
#End Region

        'saving current culture
        Dim curCult As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

        'setting CultureInfo to en-US
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        '- Excelの参照をセットし、読み込み
        excelApp = CreateObject("Excel.Application")
        Try
            excelApp.Visible = False
            EX_Book = excelApp.Workbooks.Open(excel_go)
            EX_sheet1 = EX_Book.Sheets("DLCT5")

            pj = System.IO.File.ReadAllText(pj_go)
    #Region "Preprocess pj keisan"
            ' pj_run is copied from the template only once, so each row's edits are applied on top
            ' of the text left by the previous row rather than on a fresh copy.
            pj_run = pj
            changestr = "CALCULATION"
            Dim para_value As String
            para_value = "14"
            process_replace_para(pj_run, changestr, para_value, 1)
            ' The integer 4 is stored as the string "4", because windModel is declared As String.
            windModel = 4
            process_wind_model(pj_run, windModel)
    #End Region

    #Region "DLCT5"
            Dim Casename As String
            excelrw = 11
            ' A non-empty seed value lets the loop body run at least once; the real name comes
            ' from column 3 on the first pass.
            Casename = "run_name"
            ' The loop stops at the first row whose column 3 is empty. An empty Excel cell yields
            ' Nothing, and VB string comparison treats Nothing as equal to "", so both cases end
            ' the loop.
            Do Until Casename = ""
                Casename = EX_Book.Sheets("DLCT5").cells(excelrw, 3).value
                If Casename <> "" Then

                    '---- parameter change seek hido kaetai
                    changestr = "WSSTRT"

                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 4).value
                    ' The section marker's position is looked up again before every call instead
                    ' of being cached, so it reflects the text as it stands after the previous
                    ' edits.
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "WSAMP"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 5).value
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "DIRAMP"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 6).value * 0.01745327777777778 'degree to rad
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "WSTYPE"
                    para_value = "H"
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "DIRTYPE"
                    para_value = "H"
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "WSTIMEP"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 8).value
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "DIRTIMEP"
                    ' Column 8 feeds both WSTIMEP and DIRTIMEP, and column 9 below feeds both
                    ' WSSTIME and DIRSTIME, so wind speed and direction share the same timing
                    ' values.
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 8).value
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "WSSTIME"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 9).value
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "DIRSTIME"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 9).value
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "FLINC"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 10).value * 0.01745327777777778 'degree to rad
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "DIRSTRT"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 11).value * 0.01745327777777778
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    changestr = "WSHEAR"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 12).value
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART WINDV"))

                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 13).value * 0.01745327777777778 'degree to rad
                    ' The azimuth is passed in radians to its own routine instead of going through
                    ' process_replace_para.
                    process_azimuth_initial(pj_run, para_value)

                    changestr = "OUTSTR"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 14).value
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART SIMCON"))

                    changestr = "ENDT"
                    para_value = EX_Book.Sheets("DLCT5").cells(excelrw, 15).value
                    process_replace_para(pj_run, changestr, para_value, pj_run.IndexOf("MSTART SIMCON"))

                    '-save pj
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLCT5\" + Casename)
                    ' CreateDirectory does nothing if the folder already exists. A repeated case
                    ' name therefore overwrites the earlier row's file.
                    System.IO.File.WriteAllText(out_go + "\run\DLCT5\" + Casename + "\" + Casename + ".$PJ", pj_run)
                End If

                excelrw = excelrw + 1
            Loop
    #End Region

        Finally
            ' Turning alerts off lets Quit close the unsaved workbook without a save prompt.
            excelApp.DisplayAlerts = False '-警告メッセージはOFF
            excelApp.Quit() 'エクセルを終了
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excelApp)
            excelApp = Nothing
            EX_Book = Nothing
            EX_sheet1 = Nothing
            ' Forcing a collection after ReleaseComObject helps the hidden Excel process exit once
            ' its references are dropped.
            System.GC.Collect()

            'returning CultureInfo back to original
            System.Threading.Thread.CurrentThread.CurrentCulture = curCult
        End Try
    End Sub
End Module
