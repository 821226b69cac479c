''' <summary>
''' Turns a project text file into one edited copy per spreadsheet row of sheet DLCT9, reading rows
''' from 11 down until column 3 is empty. The file is read once, given fixed CALCULATION and wind
''' model settings, then edited in place for each row and written to out_go\run\DLCT9\&lt;run
''' name&gt;\&lt;run name&gt;.$PJ. Each row's cells fill keyed parameters within the WINDSEL, WINDV
''' and SIMCON sections, and the section's position is looked up again for every edit. The culture
''' is forced to en-US so that numbers become strings with a period decimal point, and the Finally
''' block restores the culture and closes Excel even when a step throws.
''' </summary>
Module dlct9_iec_1
    Sub process_dlct9_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim row_num As Integer, run_name As String, pj_text As String, key_name As String, para_value As String
        Dim excel_app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim objBooks As Microsoft.Office.Interop.Excel.Workbook
        Dim objSheet As Microsoft.Office.Interop.Excel.Worksheet
        Try
            excel_app.Visible = False
            objBooks = excel_app.Workbooks.Open(excel_go)
            objSheet = objBooks.Sheets("DLCT9")
            pj_text = System.IO.File.ReadAllText(pj_go)
            ' pj_text is never reset between rows, so each run starts from the previous run's edited
            ' text and keeps any value a row does not overwrite.
            key_name = "CALCULATION"
            para_value = "14"
            process_replace_para(pj_text, key_name, para_value, 1)
            Call process_wind_model(pj_text, 3)
            row_num = 11
            run_name = "run_name"
            Do While run_name <> ""
                run_name = objBooks.Sheets("DLCT9").cells(row_num, 3).value
                If run_name <> "" Then
                    key_name = "UBAR"
                    para_value = objBooks.Sheets("DLCT9").cells(row_num, 4).value
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART WINDSEL"))

                    key_name = "TI"
                    para_value = objBooks.Sheets("DLCT9").cells(row_num, 6).value / 100
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART WINDSEL"))

                    key_name = "TI_V"
                    para_value = objBooks.Sheets("DLCT9").cells(row_num, 7).value / 100
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART WINDSEL"))

                    key_name = "TI_W"
                    para_value = objBooks.Sheets("DLCT9").cells(row_num, 8).value / 100
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART WINDSEL"))

                    key_name = "FLINC"
                    para_value = objBooks.Sheets("DLCT9").cells(row_num, 9).value * 0.01745327777777778
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART WINDSEL"))

                    key_name = "WDIR"
                    para_value = objBooks.Sheets("DLCT9").cells(row_num, 10).value * 0.01745327777777778
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART WINDSEL"))

                    key_name = "WINDF"
                    para_value = wind_go & "\DLCT\" & objBooks.Sheets("DLCT9").cells(row_num, 4).value & "\" & objBooks.Sheets("DLCT9").cells(row_num, 11).value & ".wnd"
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART WINDSEL"))

                    key_name = "WSHEAR"
                    para_value = objBooks.Sheets("DLCT9").cells(row_num, 12).value
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART WINDV"))

                    key_name = "OUTSTR"
                    para_value = objBooks.Sheets("DLCT9").cells(row_num, 13).value
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART SIMCON"))

                    key_name = "ENDT"
                    para_value = objBooks.Sheets("DLCT9").cells(row_num, 14).value
                    process_replace_para(pj_text, key_name, para_value, pj_text.IndexOf("MSTART SIMCON"))

                    System.IO.Directory.CreateDirectory(out_go & "\run\DLCT9\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLCT9\" & run_name & "\" & run_name & ".$PJ", pj_text)
                End If
                row_num = row_num + 1
            Loop
        Finally
            excel_app.DisplayAlerts = False
            excel_app.Quit()
            Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
            excel_app = Nothing
            objBooks = Nothing
            objSheet = Nothing
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = ci
        End Try
    End Sub
End Module
