' Builds one project file per row of the "DLCT10" worksheet in a hidden Excel instance by editing
' a single template text read from pj_go. Before the loop, CALCULATION and the wind model are set
' once, so they hold for every row. Each row then writes wind, shear and simulation values into
' named sections of the text and saves the result under out_go. The thread culture and the Excel
' instance are both restored or shut down in Finally, even when a row fails.
Imports Microsoft.Office.Interop.Excel
Imports System.Reflection
Imports System.Runtime.InteropServices

Module dlct10_iec_1
    ''' <summary>
    ''' excel_go is the workbook, wind_go is the root of the wind file tree, and out_go is the root
    ''' of the output folders.
    ''' </summary>
    Public Sub process_dlct10_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim oldCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' en-US makes doubles such as v_pj become text with a dot as the decimal separator,
        ' whatever the machine's locale.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim run_name, pj_content, wind_model, pj_para, v_pj As String
        Dim pj_row As Integer
        Dim myExcel As Microsoft.Office.Interop.Excel.Application
        Dim myBooks As Microsoft.Office.Interop.Excel.Workbook
        Dim mysheet As Microsoft.Office.Interop.Excel.Worksheet
        myExcel = CreateObject("Excel.Application")
        Try
            myExcel.Visible = False
            myBooks = myExcel.Workbooks.Open(excel_go)
            mysheet = myBooks.Sheets("DLCT10")

            pj_content = IO.File.ReadAllText(pj_go)

            pj_para = "CALCULATION"
            v_pj = "14"
            Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, 1)
            ' The integer 3 is stored in a String, so it is passed on as "3".
            wind_model = 3
            Call dlc_p.process_wind_model(pj_content, wind_model)

            ' Data rows start at row 11. The loop reads column C and stops at the first empty
            ' cell, because an empty value becomes Nothing and VB treats Nothing as equal to "".
            pj_row = 11
            run_name = "run_name"
            Do While run_name <> ""
                ' pj_content is read once and is not reloaded for each row.
                run_name = myBooks.Sheets("DLCT10").cells(pj_row, 3).value
                If run_name <> "" Then

                    pj_para = "UBAR"
                    v_pj = myBooks.Sheets("DLCT10").cells(pj_row, 4).value
                    ' The last argument is the offset of the section marker, found again for each
                    ' edit.
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART WINDSEL"))
                    pj_para = "TI"
                    ' Percentages become fractions, so 12 becomes 0.12.
                    v_pj = myBooks.Sheets("DLCT10").cells(pj_row, 6).value / 100
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART WINDSEL"))
                    pj_para = "TI_V"
                    v_pj = myBooks.Sheets("DLCT10").cells(pj_row, 7).value / 100
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART WINDSEL"))
                    pj_para = "TI_W"
                    v_pj = myBooks.Sheets("DLCT10").cells(pj_row, 8).value / 100
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART WINDSEL"))
                    pj_para = "FLINC"
                    v_pj = myBooks.Sheets("DLCT10").cells(pj_row, 9).value * 0.01745327777777778
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART WINDSEL"))
                    pj_para = "WDIR"
                    v_pj = myBooks.Sheets("DLCT10").cells(pj_row, 10).value * 0.01745327777777778
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART WINDSEL"))
                    pj_para = "WINDF"
                    ' With D=12 and K=T10_a, this gives wind_go\DLCT\12\T10_a.wnd.
                    v_pj = wind_go & "\DLCT\" & myBooks.Sheets("DLCT10").cells(pj_row, 4).value & "\" & myBooks.Sheets("DLCT10").cells(pj_row, 11).value & ".wnd"
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART WINDSEL"))
                    pj_para = "WSHEAR"
                    v_pj = myBooks.Sheets("DLCT10").cells(pj_row, 12).value
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART WINDV"))

                    pj_para = "OUTSTR"
                    v_pj = myBooks.Sheets("DLCT10").cells(pj_row, 13).value
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART SIMCON"))
                    pj_para = "ENDT"
                    v_pj = myBooks.Sheets("DLCT10").cells(pj_row, 14).value
                    Call dlc_p.process_replace_para(pj_content, pj_para, v_pj, pj_content.IndexOf("MSTART SIMCON"))

                    ' Each run gets its own folder and writes run_name.$PJ inside it.
                    IO.Directory.CreateDirectory(out_go & "\run\DLCT10\" & run_name)
                    IO.File.WriteAllText(out_go & "\run\DLCT10\" & run_name & "\" & run_name & ".$PJ", pj_content)

                End If
                pj_row = pj_row + 1
            Loop

        Finally
            ' Turning off alerts lets Quit close the unsaved workbook without a prompt.
            myExcel.DisplayAlerts = False
            myExcel.Quit()
            Marshal.ReleaseComObject(myExcel)
            myExcel = Nothing
            myBooks = Nothing
            mysheet = Nothing
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = oldCI
        End Try
    End Sub
End Module
