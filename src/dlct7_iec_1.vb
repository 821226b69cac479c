''' <summary>
''' Generates one project file per run row of the DLCT7 worksheet in an Excel workbook by filling in
''' a text template. process_dlct7_iec_1 reads the template at pj_go and applies fixed edits once
''' through process_replace_para and process_wind_model. It then walks the worksheet from row 11
''' downward, restarting each row from that edited template, substituting the row's cell values and
''' writing the result under out_go. Excel is driven through COM interop and shut down in the
''' Finally block, which also restores the thread culture that was switched to en-US at the start.
''' </summary>
Module dlct7_iec_1
    Public Sub process_dlct7_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        Dim defaultCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US as the current culture, numbers that are implicitly converted to String (such
        ' as the products on later lines) are written with a period as the decimal separator,
        ' whatever the machine's regional settings are.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim objTemplate As String
        Dim run_name As String
        Dim objTemplate_replace_string As String
        Dim objTemplate_replace_keyword As String
        Dim objTemplate_replace_value As String
        Dim objTemplate_wind_number As String
        Dim q As Integer
        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet

        ' Excel is started before the Try, so the Finally block can always quit this instance,
        ' even if opening the workbook or reading the template fails.
        xlApp = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            xlWorkBook = xlApp.Workbooks.Open(excel_go)
            xlWorkSheet = xlWorkBook.Sheets("DLCT7")

            ' The template is read as a whole text file, and the run-independent edits are made on
            ' a working copy.
            objTemplate = IO.File.ReadAllText(pj_go)
            objTemplate_replace_string = objTemplate

            objTemplate_replace_keyword = "CALCULATION"
            objTemplate_replace_value = "14"
            ' The start position passed here is 1, while the later calls pass a position found
            ' with IndexOf.
            process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, 1)

            objTemplate_wind_number = 4
            process_wind_model(objTemplate_replace_string, objTemplate_wind_number)
            ' The edited text becomes the base for every run, so the CALCULATION and wind-model
            ' edits are shared by all output files.
            objTemplate = objTemplate_replace_string

            'process rund name from excel data
            q = 11
            ' This non-empty sentinel only lets the loop run once before the first real cell is
            ' read.
            run_name = "run_name"

            ' The loop stops at the first row whose column 3 is empty. An empty cell yields
            ' Nothing, which VB compares as equal to "". For example, if rows 11 to 13 hold names
            ' and row 14 is blank, exactly three files are written.
            Do While run_name <> ""

                run_name = xlWorkBook.Sheets("DLCT7").cells(q, 3).value
                ' Resetting the working copy from the base template on every pass keeps one row's
                ' substitutions from carrying into the next.
                objTemplate_replace_string = objTemplate
                If run_name <> "" Then

                    objTemplate_replace_keyword = "WSSTRT"
                    objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 4).value
                    ' The start position comes from IndexOf on the section marker, and IndexOf
                    ' returns -1 when the template lacks that marker.
                    process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))

                    ' Column 11 chooses which amplitude keyword group is filled. Any value other
                    ' than "Vertical" or "Horizontal" leaves both groups as they are in the
                    ' template.
                    If xlWorkBook.Sheets("DLCT7").cells(q, 11).value = "Vertical" Then
                        objTemplate_replace_keyword = "VWSAMP"
                        objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 10).value
                        process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))

                        objTemplate_replace_keyword = "VWSTYPE"
                        objTemplate_replace_value = "F"
                        process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))

                        objTemplate_replace_keyword = "VWSTIMEP"
                        objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 13).value
                        process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))

                        objTemplate_replace_keyword = "VWSSTIME"
                        objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 14).value
                        process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))
                    End If

                    If xlWorkBook.Sheets("DLCT7").cells(q, 11).value = "Horizontal" Then
                        objTemplate_replace_keyword = "HWSAMP"
                        objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 10).value
                        process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))

                        objTemplate_replace_keyword = "HWSTYPE"
                        objTemplate_replace_value = "F"
                        process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))

                        objTemplate_replace_keyword = "HWSTIMEP"
                        objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 13).value
                        process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))

                        objTemplate_replace_keyword = "HWSSTIME"
                        objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 14).value
                        process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))
                    End If

                    objTemplate_replace_keyword = "FLINC"
                    ' The cell value is multiplied by a fixed factor before it is converted to
                    ' text. For example, 30 becomes 0.5235983333333334.
                    objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 15).value * 0.01745327777777778
                    process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))

                    objTemplate_replace_keyword = "DIRSTRT"
                    objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 16).value * 0.01745327777777778
                    process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDSEL"))

                    objTemplate_replace_keyword = "WSHEAR"
                    objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 17).value
                    ' WSHEAR is searched from the WINDV section marker, unlike the keywords above,
                    ' which are searched from WINDSEL.
                    process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART WINDV"))

                    objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 18).value * 0.01745327777777778
                    ' Column 18 is scaled by the same factor and handed to process_azimuth_initial
                    ' instead of being replaced by keyword.
                    process_azimuth_initial(objTemplate_replace_string, objTemplate_replace_value)

                    objTemplate_replace_keyword = "OUTSTR"
                    objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 19).value
                    ' OUTSTR and ENDT are located from the SIMCON section marker.
                    process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART SIMCON"))

                    objTemplate_replace_keyword = "ENDT"
                    objTemplate_replace_value = xlWorkBook.Sheets("DLCT7").cells(q, 20).value
                    process_replace_para(objTemplate_replace_string, objTemplate_replace_keyword, objTemplate_replace_value, objTemplate_replace_string.IndexOf("MSTART SIMCON"))

                    ' CreateDirectory does nothing if the folder already exists. The file written
                    ' next replaces any earlier file with the same run name.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLCT7\" & run_name)
                    IO.File.WriteAllText(out_go & "\run\DLCT7\" & run_name & "\" & run_name & ".$PJ", objTemplate_replace_string)
                End If
            ' The row advances even when the current row was skipped, but a skipped row has an
            ' empty name, so the loop condition ends iteration right after it.
            q = q + 1

            Loop
        Finally
            ' Alerts are turned off before Quit so that Excel does not block on prompts while it
            ' closes.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            ' Releasing the runtime callable wrapper and then collecting garbage lets the COM
            ' references to Excel be dropped, so the process can exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            xlApp = Nothing
            xlWorkBook = Nothing
            xlWorkSheet = Nothing
            GC.Collect()

            ' The caller's culture is restored here, so the en-US switch does not outlast this
            ' call, even when an exception is propagating.
            System.Threading.Thread.CurrentThread.CurrentCulture = defaultCulture
        End Try
    End Sub


End Module
