''' <summary>
''' Generates one simulation run per spreadsheet row: it opens the workbook given by excel_go and
''' reads its "DLC24" sheet, then loads the .$PJ project text and the matching .IN text that sits
''' beside it. Settings shared by every run are applied to both texts once, and the result is kept
''' as a template. Each data row, starting at row 11, copies that template and fills in wind,
''' turbulence, shear, output and end-time values from the row. It applies fault edits only to the
''' project text. It then writes both texts into out_go\run\DLC24\&lt;run name&gt;. The thread
''' culture is switched to en-US for the whole run and restored at the end.
''' </summary>
Module dlc24_iec_1
    Public Sub process_dlc24_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim startCulture As System.Globalization.CultureInfo
        startCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, numbers converted to text use "." as the decimal mark, so values like 0.16
        ' are written the same way on any machine.
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim txt_template As String
        Dim txt_line As String
        Dim in_path As String
        Dim para_value, para_name As String
        Dim run_name As String
        Dim wind_model As String

        Dim i As Integer

        Dim excel_app As Microsoft.Office.Interop.Excel.Application
        ' Starts a separate hidden Excel instance through COM, which the Finally block must always
        ' quit and release.
        excel_app = CreateObject("Excel.Application")
        Try
            With excel_app
                .Visible = False
                Dim wk As Microsoft.Office.Interop.Excel.Workbook
                Dim sheet As Microsoft.Office.Interop.Excel.Worksheet

                wk = .Workbooks.Open(excel_go)
                sheet = wk.Sheets("DLC24")

                txt_template = System.IO.File.ReadAllText(pj_go)
                txt_line = txt_template
                ' Swaps the last three characters for "IN", so "C:\m\model.$PJ" becomes
                ' "C:\m\model.IN"; the path must end in a three-character extension.
                in_path = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
                Dim txt_template_in As String = System.IO.File.ReadAllText(in_path)
                Dim txt_line_in As String = txt_template_in

                ' These edits use start position 1 and are made before the template snapshot, so
                ' every run inherits them: CALCULATION in the project text and CALCN in the .IN
                ' text.
                para_name = "CALCULATION"
                para_value = "10"
                process_replace_para(txt_line, para_name, para_value, 1)

                para_name = "CALCN"
                para_value = "10"
                process_replace_para(txt_line_in, para_name, para_value, 1)

                ' The assignment to a String variable stores the text "3".
                wind_model = 3

                process_wind_model(txt_line, wind_model)
                process_wind_model_in(txt_line_in, wind_model)

                ' Data rows begin at row 11, and column 3 holds the run name.
                i = 11
                run_name = "run_name"
                txt_template = txt_line
                txt_template_in = txt_line_in

                ' The sentinel value only lets the first pass start; an empty name cell ends the
                ' loop after that row is skipped.
                Do While run_name <> ""
                    run_name = wk.Sheets("DLC24").cells(i, 3).value
                    ' Each row starts again from the template, so edits from one row never carry
                    ' into the next.
                    txt_line = txt_template
                    txt_line_in = txt_template_in

                    If run_name <> "" Then
                        para_name = "UBAR"
                        para_value = wk.Sheets("DLC24").cells(i, 4).value
                        ' The position of the section header is found in each text on its own,
                        ' because the offsets in the .$PJ text and the .IN text differ.
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART WINDSEL"))

                        para_name = "TI"
                        ' The sheet holds percentages, so 16 becomes 0.16.
                        para_value = wk.Sheets("DLC24").cells(i, 6).value / 100
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART WINDSEL"))

                        para_name = "TI_V"
                        para_value = wk.Sheets("DLC24").cells(i, 7).value / 100
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART WINDSEL"))

                        para_name = "TI_W"
                        para_value = wk.Sheets("DLC24").cells(i, 8).value / 100
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART WINDSEL"))

                        para_name = "FLINC"
                        ' Degrees are converted to radians with the factor 2·3.14159/360; 8° gives
                        ' about 0.13963.
                        para_value = wk.Sheets("DLC24").cells(i, 9).value * (2 * 3.14159 / 360)
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART WINDSEL"))

                        para_name = "WDIR"
                        para_value = wk.Sheets("DLC24").cells(i, 10).value * (2 * 3.14159 / 360)
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART WINDSEL"))

                        para_name = "WINDF"
                        ' Builds the wind file path from the speed in column 4 and the name in
                        ' column 11; for example, 12 and "s1" give
                        ' wind_go\DLC13(21_22_24_51)\12\s1.wnd.
                        para_value = wind_go + "\DLC13(21_22_24_51)\" & wk.Sheets("DLC24").cells(i, 4).value & "\" & wk.Sheets("DLC24").cells(i, 11).value & ".wnd"
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART WINDSEL"))

                        para_name = "WSHEAR"
                        para_value = wk.Sheets("DLC24").cells(i, 12).value
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART WINDV"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART WINDV"))

                        para_name = "OUTSTR"
                        para_value = wk.Sheets("DLC24").cells(i, 13).value
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART SIMCON"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART SIMCON"))

                        para_name = "ENDT"
                        para_value = wk.Sheets("DLC24").cells(i, 15).value
                        process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART SIMCON"))
                        process_replace_para(txt_line_in, para_name, para_value, txt_line_in.IndexOf("MSTART SIMCON"))

                        ' Column 16 picks the fault case, with column 14 giving its time. "a"
                        ' edits CONTROLFAIL and "b" edits SAFETYSYSTEM, while "c" or any other
                        ' value changes nothing. Only the .$PJ text is touched.
                        If wk.Sheets("DLC24").cells(i, 16).value = "a" Then
                            para_name = "FAULTENABLED"
                            para_value = "True"
                            process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART CONTROLFAIL"))

                            para_name = "FAULTTIME"
                            para_value = wk.Sheets("DLC24").cells(i, 14).value
                            process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART CONTROLFAIL"))

                            para_name = "FAULTVAL"
                            para_value = "7"
                            process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART CONTROLFAIL"))
                        Else
                            If wk.Sheets("DLC24").cells(i, 16).value = "b" Then
                                para_name = "TIMEON"
                                para_value = "-1"
                                process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART SAFETYSYSTEM"))

                                para_name = "TIMEVAL"
                                para_value = wk.Sheets("DLC24").cells(i, 14).value
                                process_replace_para(txt_line, para_name, para_value, txt_line.IndexOf("MSTART SAFETYSYSTEM"))
                            Else
                                If wk.Sheets("DLC24").cells(i, 16).value = "c" Then

                                End If
                            End If

                        End If
                        ' PATH and RUNNAME are set only in the .IN text, searching from position
                        ' 1.
                        process_replace_para(txt_line_in, "PATH", out_go & "\run\DLC24\" & run_name, 1)
                        process_replace_para(txt_line_in, "RUNNAME", run_name, 1)
                        ' CreateDirectory does nothing if the folder already exists, and
                        ' WriteAllText overwrites any earlier files, so a rerun replaces its
                        ' outputs.
                        System.IO.Directory.CreateDirectory(out_go & "\run\DLC24\" & run_name)

                        System.IO.File.WriteAllText(out_go & "\run\DLC24\" & run_name & "\" & run_name & ".$PJ", txt_line)
                        System.IO.File.WriteAllText(out_go & "\run\DLC24\" & run_name & "\dtbladed.IN", txt_line_in)

                    End If
                    i = i + 1
                Loop
            End With

        Finally
            With excel_app
                ' Alerts are turned off so Quit does not wait on a save prompt. This cleanup runs
                ' even when reading or writing throws.
                .DisplayAlerts = False
                .Quit()
                ' Releasing the COM reference and forcing a collection lets the Excel process
                ' exit.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
                GC.Collect()
            End With
            ' Restores the caller's culture, which was saved before the switch to en-US.
            Threading.Thread.CurrentThread.CurrentCulture = startCulture
        End Try
    End Sub

End Module
