' Turns one project text file into a separate project file per row of the "DLCT2" sheet of an
' Excel workbook. A few parameters are set once for all rows. The loop then reads the rows from
' row 11 and, for each row, writes that row's cell values into the text as keyed parameters. It
' saves the text as out_go\run\DLCT2\<run_name>\<run_name>.$PJ. The thread culture is forced to
' en-US for the whole run, and the Finally block both shuts Excel down and restores the culture.
Imports Microsoft.Office.Interop
Module dlct2_iec_1_swt
    Public Sub process_dlct2_iec_1_swt(pj_go As String, excel_go As String, out_go As String)

        'to avoid number type conversion error due to different system locale settings
        Dim current_ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, the numbers turned into strings below use a dot as the decimal mark. The
        ' saved culture is put back in Finally, so every exit from the Try restores it.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")


        'excel 
        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet

        ' Excel is created late-bound. Opening the workbook and reading the template both happen
        ' inside the Try, so Excel is quit even if either throws.
        xlApp = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            xlWorkBook = xlApp.Workbooks.Open(excel_go)
            xlWorkSheet = xlWorkBook.Sheets("DLCT2")

            'pj_go
            Dim source_text As String = System.IO.File.ReadAllText(pj_go)

            'replace command
            Dim key As String
            Dim para As String

            key = "CALCULATION"
            para = "10"
            ' The last argument is a start position: 1 here, while the per-row calls pass the
            ' index of a section header such as "MSTART WINDSEL", recomputed from the current text
            ' on each call.
            process_replace_para(source_text, key, para, 1)

            'process WINDMODEl
            Dim wind_model As String = 4
            process_wind_model(source_text, wind_model)

            process_nstop_model(source_text)

            Dim live_row As Integer = 11

            'get the number of total row and loop it

            Dim run_name As String

            ' The non-empty seed makes the loop body run at least once. An empty column-3 cell
            ' reads as Nothing, which VB treats as equal to "", so the first blank run name ends
            ' the loop and later rows are ignored.
            run_name = "run_name"
            Do Until run_name = ""
                run_name = xlWorkBook.Sheets("DLCT2").cells(live_row, 3).value
                If run_name <> "" Then
                    'process wsstrt
                    key = "WSSTRT"
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 4).value
                    ' source_text is never reset from the template, so each row edits the text the
                    ' previous row produced. Only CALCULATION, the wind model and the stop model are
                    ' set once for all rows.
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART WINDSEL"))
                    'process wsamp
                    key = "WSAMP"
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 8).value
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART WINDSEL"))
                    'process WSTYPE
                    key = "WSTYPE"
                    para = "X"
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART WINDSEL"))
                    'wstimep 
                    key = "WSTIMEP"
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 10).value
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART WINDSEL"))
                    'wstimes 
                    key = "WSSTIME"
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 11).value
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART WINDSEL"))
                    'FLINC
                    key = "FLINC"
                    ' Degrees become radians with pi taken as 3.14159; for example, 90 gives
                    ' 1.570795, stored in para as the string "1.570795".
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 12).value * (3.14159 / 180)
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART WINDSEL"))
                    'dirstrt
                    key = "DIRSTRT"
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 13).value * (3.14159 / 180)
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART WINDSEL"))
                    'WSHEAR
                    key = "WSHEAR"
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 14).value
                    ' Unlike the other wind settings, WSHEAR is located from the "MSTART WINDV"
                    ' header.
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART WINDV"))
                    'AZIMUTH INITIAL
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 15).value * (3.14159 / 180)
                    ' The initial azimuth uses the same degree conversion but goes through its own
                    ' routine instead of a key replacement.
                    process_azimuth_initial(source_text, para)
                    'process blade sensor
                    'Timer1::Threshold
                    key = "TIMER1::Threshold"
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 16).value
                    ' The timer threshold and its output are searched from the "Subcomponent
                    ' parameters" position.
                    process_replace_para(source_text, key, para, source_text.IndexOf("Subcomponent parameters"))
                    key = "TIMER1::Output"
                    para = "StopCommand=50"
                    process_replace_para(source_text, key, para, source_text.IndexOf("Subcomponent parameters"))
                    'process OUTSTR
                    key = "OUTSTR"
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 17).value
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART SIMCON"))
                    'process ENDT
                    key = "ENDT"
                    para = xlWorkBook.Sheets("DLCT2").cells(live_row, 18).value
                    process_replace_para(source_text, key, para, source_text.IndexOf("MSTART SIMCON"))
                    'output
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLCT2\" & run_name)

                    System.IO.File.WriteAllText(out_go & "\run\DLCT2\" & run_name & "\" & run_name & ".$PJ", source_text)
                End If
                live_row += 1
            Loop


        Finally
            'close excel
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            xlApp = Nothing
            xlWorkBook = Nothing
            xlWorkSheet = Nothing

            ' A forced collection releases the remaining runtime wrappers for the workbook and
            ' sheet so the Excel process can end.
            System.GC.Collect()

            'returen current locale settings to avoid inpact the rest of program
            System.Threading.Thread.CurrentThread.CurrentCulture = current_ci
        End Try
    End Sub
End Module
