''' <summary>
''' Builds one project text file for each row of the DLC31 worksheet, starting from a template
''' project file. The template at pj_go is read once and given a fixed set of base edits through the
''' helper routines. The loop then walks the sheet from row 15 downward, writes that row's cell
''' values into the same text and saves it under out_go\run\DLC31\&lt;run name&gt;. Excel runs
''' hidden through COM and is shut down in the Finally block, which also puts back the thread
''' culture that is switched to en-US for the whole run.
''' </summary>
Module dlc31_iec_3_swt
    Public Sub process_dlc31_iec_3_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        ' The caller's culture is kept here and restored in Finally. en-US makes the implicit
        ' number-to-string conversions below use a period as the decimal separator, whatever the
        ' machine's locale.
        Dim CultureSave As System.Globalization.CultureInfo
        CultureSave = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim text As String, run_name As String, para_name As String, para_value As String, row As Integer
        Dim excelapp As Microsoft.Office.Interop.Excel.Application, excelbook As Microsoft.Office.Interop.Excel.Workbook
        Dim dlc31 As Microsoft.Office.Interop.Excel.Worksheet

        ' Excel is created before the Try, so the Finally cleanup covers only failures from
        ' opening the workbook onward.
        excelapp = CType(CreateObject("Excel.Application"), Microsoft.Office.Interop.Excel.Application)
        Try
            excelapp.Visible = False
            excelbook = excelapp.Workbooks.Open(excel_go)

            dlc31 = CType(excelbook.Sheets("DLC31"), Microsoft.Office.Interop.Excel.Worksheet)

            text = System.IO.File.ReadAllText(pj_go)
            Dim text_sv As String

            ' text_sv is never reset inside the loop, so each run's edits apply on top of the
            ' previous run's text rather than the raw template.
            text_sv = text

            '-----Process the basic parameters---------------------------------------------------
            para_name = "CALCULATION"
            para_value = "10"
            process_replace_para(text_sv, para_name, para_value, 1)
            ' With implicit conversion, the integer 1 becomes the string "1".
            Dim wind_model As String = 1
            Call process_wind_model(text_sv, wind_model)
            Call process_wave_model(text_sv, 0)
            Call process_current_model(text_sv)
            Call process_tide_model(text_sv)
            para_name = "TIMER1::Threshold"
            para_value = "60"
            ' The start index is looked up again on every call because earlier edits shift
            ' positions in the text. IndexOf returns -1 if the marker is absent.
            process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("Subcomponent parameters"))
            para_name = "TIMER1::Output"
            ' The value spans two lines, so the second line adds a TIMER2::Input entry directly
            ' after the TIMER1 output value.
            para_value = "StopCommand=50" & vbNewLine & "TIMER2::Input                               SimulationPhase"
            process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("Subcomponent parameters"))
            para_name = "TIMER2::Threshold"
            para_value = "2.0"
            process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("Subcomponent parameters"))
            para_name = "TIMER2::Output"
            para_value = "StopCommand=0"
            process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("Subcomponent parameters"))

            '--------------------------------------------------------------------------
            row = 15
            ' Data rows begin at row 15. run_name gets a non-empty placeholder only so that the
            ' loop body runs at least once.
            run_name = "run_name"

            Do While run_name <> ""
                ' The first empty cell in column 3 ends the loop, because its value comes back as
                ' Nothing and VB compares Nothing as equal to "". The values for each run come
                ' from columns 4 to 17 of the same row.
                run_name = excelbook.Sheets("DLC31").cells(row, 3).value

                If run_name <> "" Then

                    '-----Process the parameters need to update for each run------------------------------
                    para_name = "USPD"
                    para_value = excelbook.Sheets("DLC31").cells(row, 4).value
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    ' The cell value is scaled before it is converted to text. For example, a cell
                    ' holding 8 gives 8 × 0.01745327777777778 ≈ 0.1396.
                    para_value = excelbook.Sheets("DLC31").cells(row, 5).value * 0.01745327777777778
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = excelbook.Sheets("DLC31").cells(row, 6).value
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART WINDV"))

                    para_name = "IDUM"
                    para_value = excelbook.Sheets("DLC31").cells(row, 7).value
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART WAVE"))

                    para_name = "HS"
                    para_value = excelbook.Sheets("DLC31").cells(row, 8).value
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART WAVE"))

                    para_name = "TP"
                    para_value = excelbook.Sheets("DLC31").cells(row, 9).value
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART WAVE"))

                    para_name = "GAMMA"
                    para_value = excelbook.Sheets("DLC31").cells(row, 10).value
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART WAVE"))

                    para_name = "TIDE"
                    para_value = excelbook.Sheets("DLC31").cells(row, 11).value
                    ' Tide is handled by its own routine, which takes no search start index.
                    process_tide_update(text_sv, para_name, para_value)

                    para_name = "WDIR"
                    para_value = excelbook.Sheets("DLC31").cells(row, 13).value * 0.01745327777777778
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART WINDSEL"))

                    para_name = "MUW"
                    para_value = excelbook.Sheets("DLC31").cells(row, 14).value * 0.01745327777777778
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART WAVE"))

                    para_name = "OUTSTR"
                    para_value = excelbook.Sheets("DLC31").cells(row, 15).value
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = excelbook.Sheets("DLC31").cells(row, 17).value
                    process_replace_para(text_sv, para_name, para_value, text_sv.IndexOf("MSTART SIMCON"))

                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites any earlier file. A repeated run name therefore replaces the
                    ' earlier output, for example out_go\run\DLC31\R1\R1.$PJ.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC31\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC31\" & run_name & "\" & run_name & ".$PJ", text_sv)
                End If

                row += 1
            Loop

        Finally
            ' With alerts off, Quit closes the opened workbook without a save prompt. The workbook
            ' is never saved.
            excelapp.DisplayAlerts = False
            excelapp.Quit()
            Runtime.InteropServices.Marshal.ReleaseComObject(excelapp)
            excelapp = Nothing
            excelbook = Nothing
            dlc31 = Nothing

            ' A forced collection lets the runtime release COM wrappers still held, such as the
            ' workbook and sheet, so the Excel process can exit.
            GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = CultureSave
        End Try
    End Sub
End Module
