' Builds one pair of simulation input files per run row of the "DLC22d" worksheet in an Excel
' workbook, starting from a template project file and its companion IN file. It first applies
' settings shared by all runs to both texts and keeps them as a base. It then reads rows from row
' 11 down, resets both texts to that base, and fills in the row's wind, azimuth, output, end-time
' and short-circuit values. The current culture is switched to en-US for the whole run and
' restored afterwards, along with shutting down the Excel instance.
Imports System.IO
Imports Microsoft.Office.Interop

Module dlc22d_iec_1
    Public Sub process_dlc22d_iec_1(ByVal pj_go As String, ByVal excel_go As String, _
                                    ByVal wind_go As String, ByVal out_go As String)
        ' The caller's culture is saved here so the Finally block can put it back; en-US makes
        ' number-to-text conversions use a period decimal separator.
        Dim myculture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Dim xlapp As Excel.Application = CreateObject("Excel.Application")
        ' The Finally block quits Excel and restores the culture even if opening the workbook or
        ' writing a file throws.
        Try
            xlapp.Visible = False
            Dim xlWB As Excel.Workbook = xlapp.Workbooks.Open(excel_go)
            Dim xlWS1 As Excel.Worksheet = xlWB.Sheets("DLC22d")
            Dim i As Integer
            Dim run_name As String
            Dim j As String
            Dim k As String
            Dim pjall As String
            Dim pj As String
            Dim inall As String
            Dim inf As String
            Dim ino As String
            pjall = File.ReadAllText(pj_go)
            pj = pjall
            ' The IN file path swaps the last three characters of the project path for "IN", so
            ' "C:\m\model.$PJ" becomes "C:\m\model.IN".
            inf = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            inall = File.ReadAllText(inf)
            ino = inall
            j = "CALCULATION"
            k = 10
            process_replace_para(pj, j, k, 1)
            j = "CALCN"
            k = 10
            process_replace_para(ino, j, k, 1)
            Dim windmodel As String = 3
            process_wind_model(pj, windmodel)
            process_wind_model_in(ino, windmodel)
            process_shortcircuit_model(pj, excel_go)
            process_shortcircuit_model(ino, excel_go)
            j = "OPSTP"
            ' OPSTP and TLOGBUF come from fixed cells in column 20 and are applied once, before
            ' the row loop, so every run shares them; TLOGBUF goes only into the project text.
            k = xlWB.Sheets("DLC22d").cells(4, 20).value
            process_replace_para(pj, j, k, pj.IndexOf("MSTART SIMCON"))
            process_replace_para(ino, j, k, ino.IndexOf("MSTART SIMCON"))
            j = "TLOGBUF"
            k = xlWB.Sheets("DLC22d").cells(5, 20).value
            process_replace_para(pj, j, k, pj.IndexOf("MSTART SIMCON"))
            i = 11
            run_name = "run_name"
            ' The texts with the shared settings become the base that each row starts from.
            pjall = pj
            inall = ino
            ' The loop ends on the first row whose column 3 is blank, so the run list must have no
            ' gaps: runs after a blank row are never generated.
            Do While run_name <> ""
                run_name = xlWB.Sheets("DLC22d").cells(i, 3).value

                pj = pjall
                ino = inall
                If run_name <> "" Then
                    j = "UBAR"
                    k = xlWB.Sheets("DLC22d").cells(i, 4).value
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART WINDSEL"))
                    j = "TI"
                    ' Columns 6 to 8 are divided by 100 before use, so a cell value of 16 is
                    ' written as 0.16.
                    k = xlWB.Sheets("DLC22d").cells(i, 6).value / 100
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART WINDSEL"))
                    j = "TI_V"
                    k = xlWB.Sheets("DLC22d").cells(i, 7).value / 100
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART WINDSEL"))
                    j = "TI_W"
                    k = xlWB.Sheets("DLC22d").cells(i, 8).value / 100
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART WINDSEL"))
                    j = "FLINC"
                    ' Columns 9, 10 and 13 are multiplied by this same fixed factor before being
                    ' written.
                    k = xlWB.Sheets("DLC22d").cells(i, 9).value * 0.01745327777777778
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART WINDSEL"))
                    j = "WDIR"
                    k = xlWB.Sheets("DLC22d").cells(i, 10).value * 0.01745327777777778
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART WINDSEL"))
                    j = "WINDF"
                    ' The wind file path is wind_go\DLC13(21_22_24_51)\<column 4>\<column 11>.wnd,
                    ' so column 4 serves as both UBAR and a folder name.
                    k = wind_go & "\DLC13(21_22_24_51)\" & xlWB.Sheets("DLC22d").cells(i, 4).value & "\" & xlWB.Sheets("DLC22d").cells(i, 11).value & ".wnd"
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART WINDSEL"))
                    j = "WSHEAR"
                    k = xlWB.Sheets("DLC22d").cells(i, 12).value
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART WINDV"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART WINDV"))
                    k = xlWB.Sheets("DLC22d").cells(i, 13).value * 0.01745327777777778
                    process_azimuth_initial(pj, k)
                    process_azimuth_initial_in(ino, k)
                    j = "OUTSTR"
                    k = xlWB.Sheets("DLC22d").cells(i, 14).value
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART SIMCON"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART SIMCON"))
                    j = "ENDT"
                    k = xlWB.Sheets("DLC22d").cells(i, 16).value
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART SIMCON"))
                    process_replace_para(ino, j, k, ino.IndexOf("MSTART SIMCON"))

                    ' SCFAILTIME, GENSCFILE and SHORTCIRC are written only to the project text;
                    ' the IN text gets the same column 15 and column 17 values through
                    ' process_SC_in.
                    j = "SCFAILTIME"
                    k = xlWB.Sheets("DLC22d").cells(i, 15).value
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART GENFAIL"))
                    j = "GENSCFILE"
                    k = "'" & xlWB.Sheets("DLC22d").cells(i, 17).value & "'"
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART GENFAIL"))
                    Dim sc_fail_time As String
                    ' Column 15 gives both SCFAILTIME above and the fault time passed here.
                    sc_fail_time = xlWB.Sheets("DLC22d").cells(i, 15).value
                    Dim scname As String
                    scname = "'" & xlWB.Sheets("DLC22d").cells(i, 17).value & "'"
                    process_SC_in(ino, sc_fail_time, scname)
                    ' Column 14 is read again here, the same cell already written as OUTSTR, and
                    ' passed to process_supervisor_on for both texts.
                    k = xlWB.Sheets("DLC22d").cells(i, 14).value
                    process_supervisor_on(pj, k)
                    process_supervisor_on(ino, k)
                    j = "SHORTCIRC"
                    k = "1"
                    process_replace_para(pj, j, k, pj.IndexOf("MSTART GENFAIL"))
                    ' PATH and RUNNAME point the IN text at this row's own output folder,
                    ' out_go\run\DLC22d\<run_name>.
                    process_replace_para(ino, "PATH", out_go & "\run\DLC22d\" & run_name, 1)
                    process_replace_para(ino, "RUNNAME", run_name, 1)
                    ' CreateDirectory does nothing if the folder already exists, so rerunning
                    ' overwrites the two files in place.
                    Directory.CreateDirectory(out_go & "\run\DLC22d\" & run_name)
                    File.WriteAllText(out_go & "\run\DLC22d\" & run_name & "\" & run_name & ".$PJ", pj)
                    File.WriteAllText(out_go & "\run\DLC22d\" & run_name & "\dtbladed.IN", ino)
                End If
                i = i + 1
            Loop
        Finally
            ' DisplayAlerts is turned off before Quit so Excel closes without prompting about the
            ' open workbook.
            xlapp.DisplayAlerts = False
            xlapp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = myculture
        End Try
    End Sub
End Module
