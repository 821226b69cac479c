Module dlc24_iec_1
    Public Sub process_dlc24_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim startCulture As System.Globalization.CultureInfo
        startCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers are written through the thread culture, so en-US keeps decimals with a dot
        ' (0.12, not 0,12). The caller's culture is put back after Excel closes.
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim txt_template As String
        Dim txt_line As String
        Dim pj_temp_go As String
        Dim run_name, dummy As String
        Dim run_name_now As String
        Dim wind_dir, wind_go_now As String

        Dim i As Integer

        Dim excel_app As Microsoft.Office.Interop.Excel.Application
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
                ' The companion .IN file must sit next to the project file. Its path drops the last
                ' three characters ("$PJ"), so "C:\t\base.$PJ" becomes "C:\t\base.IN".
                pj_temp_go = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
                Dim txt_template_in As String = System.IO.File.ReadAllText(pj_temp_go)
                Dim txt_line_in As String = txt_template_in

                dummy = "CALCULATION"
                run_name = "10"
                process_replace_para(txt_line, dummy, run_name, 1)

                dummy = "CALCN"
                run_name = "10"
                process_replace_para(txt_line_in, dummy, run_name, 1)

                wind_dir = 3

                process_wind_model(txt_line, wind_dir)
                process_wind_model_in(txt_line_in, wind_dir)

                i = 11
                run_name_now = "run_name"
                ' The run number and wind model edits become the base that every case copies.
                txt_template = txt_line
                txt_template_in = txt_line_in

                ' Cases start at row 11. The first row with an empty name in column 3 ends the loop,
                ' so a blank row in the middle of the case list cuts off every case after it.
                Do While run_name_now <> ""
                    run_name_now = wk.Sheets("DLC24").cells(i, 3).value
                    ' Each case starts from a fresh copy of the prepared templates, so values filled
                    ' in for one row never carry into the next.
                    txt_line = txt_template
                    txt_line_in = txt_template_in

                    If run_name_now <> "" Then
                        dummy = "UBAR"
                        run_name = wk.Sheets("DLC24").cells(i, 4).value
                        ' The search starts at the section header, so the parameter with this name
                        ' inside WINDSEL is the one targeted.
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART WINDSEL"))

                        dummy = "TI"
                        ' The sheet gives turbulence in percent, and the file takes a fraction: 12
                        ' becomes 0.12.
                        run_name = wk.Sheets("DLC24").cells(i, 6).value / 100
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART WINDSEL"))

                        dummy = "TI_V"
                        run_name = wk.Sheets("DLC24").cells(i, 7).value / 100
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART WINDSEL"))

                        dummy = "TI_W"
                        run_name = wk.Sheets("DLC24").cells(i, 8).value / 100
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART WINDSEL"))

                        dummy = "FLINC"
                        ' Degrees become radians using 3.14159: 8 degrees becomes about 0.1396.
                        run_name = wk.Sheets("DLC24").cells(i, 9).value * (2 * 3.14159 / 360)
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART WINDSEL"))

                        dummy = "WDIR"
                        run_name = wk.Sheets("DLC24").cells(i, 10).value * (2 * 3.14159 / 360)
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART WINDSEL"))

                        dummy = "WINDF"
                        wind_go_now = wind_go + "\DLC13(21_22_24_51)\"
                        ' The wind file is looked up per wind speed:
                        ' wind_go\DLC13(21_22_24_51)\<column 4>\<column 11>.wnd, for example
                        ' ...\12\w1.wnd.
                        run_name = wind_go_now & wk.Sheets("DLC24").cells(i, 4).value & "\" & wk.Sheets("DLC24").cells(i, 11).value & ".wnd"
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART WINDSEL"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART WINDSEL"))

                        dummy = "WSHEAR"
                        run_name = wk.Sheets("DLC24").cells(i, 12).value
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART WINDV"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART WINDV"))

                        dummy = "OUTSTR"
                        run_name = wk.Sheets("DLC24").cells(i, 13).value
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART SIMCON"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART SIMCON"))

                        dummy = "ENDT"
                        run_name = wk.Sheets("DLC24").cells(i, 15).value
                        process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART SIMCON"))
                        process_replace_para(txt_line_in, dummy, run_name, txt_line_in.IndexOf("MSTART SIMCON"))

                        ' Column 16 picks the event. "a" sets a control fault at the column 14 time,
                        ' "b" sets safety-system timing from column 14, and any other value leaves the
                        ' template as it is.
                        If wk.Sheets("DLC24").cells(i, 16).value = "a" Then
                            dummy = "FAULTENABLED"
                            run_name = "True"
                            process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART CONTROLFAIL"))

                            dummy = "FAULTTIME"
                            run_name = wk.Sheets("DLC24").cells(i, 14).value
                            process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART CONTROLFAIL"))

                            dummy = "FAULTVAL"
                            run_name = "7"
                            process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART CONTROLFAIL"))
                        Else
                            If wk.Sheets("DLC24").cells(i, 16).value = "b" Then
                                dummy = "TIMEON"
                                run_name = "-1"
                                process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART SAFETYSYSTEM"))

                                dummy = "TIMEVAL"
                                run_name = wk.Sheets("DLC24").cells(i, 14).value
                                process_replace_para(txt_line, dummy, run_name, txt_line.IndexOf("MSTART SAFETYSYSTEM"))
                            Else
                                If wk.Sheets("DLC24").cells(i, 16).value = "c" Then

                                End If
                            End If

                        End If
                        process_replace_para(txt_line_in, "PATH", out_go & "\run\DLC24\" & run_name_now, 1)
                        process_replace_para(txt_line_in, "RUNNAME", run_name_now, 1)
                        ' Each case gets its own folder, named after the case, under out_go\run\DLC24.
                        System.IO.Directory.CreateDirectory(out_go & "\run\DLC24\" & run_name_now)

                        System.IO.File.WriteAllText(out_go & "\run\DLC24\" & run_name_now & "\" & run_name_now & ".$PJ", txt_line)
                        System.IO.File.WriteAllText(out_go & "\run\DLC24\" & run_name_now & "\dtbladed.IN", txt_line_in)

                    End If
                    i = i + 1
                Loop
            End With

        Finally
            With excel_app
                ' Alerts are turned off so Quit does not stop at a save prompt for the workbook.
                .DisplayAlerts = False
                .Quit()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
                GC.Collect()
            End With
            Threading.Thread.CurrentThread.CurrentCulture = startCulture
        End Try
    End Sub

End Module
