' Builds one project file per load case from rows of the "DLCT8" sheet of an Excel workbook. It
' reads the template project text once, sets CALCULATION and the wind model, then edits that same
' text for each row and writes it out. Edits therefore accumulate: each row starts from what the
' previous row's helper calls left in pj_new. Excel is started hidden and is always quit and
' released in the Finally block.
Imports Microsoft.Office.Interop

Module dlct8_iec_1
    Sub process_dlct8_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        Dim currentCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Use en-US so numbers written into the project text always use "." as the decimal
        ' separator; the caller's culture is restored at the end, even if something throws.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim run_name, pj_new, para_tag, para_new, wind_model_num As String
        Dim rowid As Integer

        Dim xlApp As Excel.Application
        Dim xlBook As Excel.Workbook
        Dim xlSheet As Excel.Worksheet

        xlApp = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            xlBook = xlApp.Workbooks.Open(excel_go)
            xlSheet = xlBook.Sheets("DLCT8")
            pj_new = System.IO.File.ReadAllText(pj_go)


            para_tag = "CALCULATION"
            para_new = "14"
            process_replace_para(pj_new, para_tag, para_new, 1)

            ' The Integer 4 is stored as the String "4" by implicit conversion.
            wind_model_num = 4
            process_wind_model(pj_new, wind_model_num)

            ' Data rows start at row 11, and column 3 holds the run name.
            rowid = 11
            run_name = "run_name"
            Do While run_name <> ""
                ' An empty cell converts to Nothing, which VB treats as equal to "", so the loop
                ' ends at the first row with no run name.
                run_name = xlBook.Sheets("DLCT8").cells(rowid, 3).value
                If run_name <> "" Then
                    para_tag = "WSSTRT"
                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 4).value
                    ' The header offset is looked up again on every call, because earlier
                    ' replacements may have changed the text's length.
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART WINDSEL"))

                    para_tag = "WSAMP"
                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 8).value
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART WINDSEL"))

                    para_tag = "WSTYPE"
                    para_new = "X"
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART WINDSEL"))

                    para_tag = "WSTIMEP"
                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 10).value
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART WINDSEL"))

                    para_tag = "WSSTIME"
                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 11).value
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART WINDSEL"))

                    para_tag = "FLINC"
                    ' The product is a Double that is turned into a String using the current
                    ' culture, e.g. 10 * 0.01745327777777778 gives "0.1745327777777778".
                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 12).value * 0.01745327777777778
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART WINDSEL"))

                    para_tag = "DIRSTRT"
                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 13).value * 0.01745327777777778
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART WINDSEL"))

                    para_tag = "WSHEAR"
                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 14).value
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART WINDV"))

                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 15).value * 0.01745327777777778
                    process_azimuth_initial(pj_new, para_new)

                    para_tag = "OUTSTR"
                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 16).value
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART SIMCON"))

                    para_tag = "ENDT"
                    para_new = xlBook.Sheets("DLCT8").cells(rowid, 17).value
                    process_replace_para(pj_new, para_tag, para_new, pj_new.IndexOf("MSTART SIMCON"))

                    ' CreateDirectory does nothing if the folder exists, and WriteAllText
                    ' overwrites, so a repeated run name replaces the earlier file.
                    IO.Directory.CreateDirectory(out_go & "\run\DLCT8\" & run_name)
                    IO.File.WriteAllText(out_go & "\run\DLCT8\" & run_name & "\" & run_name & ".$PJ", pj_new)
                End If
                rowid = rowid + 1
            Loop

        Finally
            ' Alerts are turned off so Quit does not stop on a save prompt for the open workbook.
            xlApp.DisplayAlerts = False
            xlApp.Quit()

            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)

            xlApp = Nothing
            xlBook = Nothing
            xlSheet = Nothing
            ' Forces collection so the released interop references are finalised and the Excel
            ' process can exit.
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
        End Try
    End Sub

End Module
