''' <summary>
''' Generates one pair of simulation input files for each filled row of the DLC15 worksheet. It
''' reads a project text file and its companion .IN file, applies fixed calculation, wind, wave,
''' current and tide model settings to both, and keeps the result as a template. Then, starting at
''' row 15, each row's run name and cell values are written into fresh copies of the template by
''' process_replace_para and related helpers. Both texts are saved under a per-run folder beneath
''' the output path. The thread culture and the Excel instance are shared state that the Finally
''' block restores and shuts down.
''' </summary>
Module dlc15_iec_3
    ''' <summary>
    ''' pj_go is the project file path, excel_go the workbook path, and out_go the root under which
    ''' run\DLC15\&lt;run name&gt; folders are created; WriteAllText overwrites existing files of
    ''' the same name.
    ''' </summary>
    Public Sub process_dlc15_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        Dim old_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Forcing en-US makes the numeric cell values that are implicitly converted to String
        ' below use a period as the decimal separator, whatever the machine setting; the original
        ' culture is put back in Finally.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim pj_in As String, t_in As String, pj_out As String, t_out As String
        Dim row_number As Integer, run_name As String
        ' The Excel instance is created before Try so the Finally block can quit and release it
        ' even when opening the workbook or reading a file fails.
        Dim xlApp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            Dim xlWb As Microsoft.Office.Interop.Excel.Workbook = xlApp.Workbooks.Open(excel_go)
            Dim xlSh As Microsoft.Office.Interop.Excel.Worksheet = xlWb.Sheets("DLC15")
            pj_in = System.IO.File.ReadAllText(pj_go)
            pj_out = pj_in

            ' The companion path drops the last three characters of the project path and appends
            ' IN, so C:\w\base.$PJ becomes C:\w\base.IN; the companion must sit beside the project
            ' file, and the project file needs a three-character extension.
            t_in = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            t_in = System.IO.File.ReadAllText(t_in)
            t_out = t_in
            Dim para_name As String
            Dim para_value As String

            ' The same calculation code 10 is written under a different parameter name in each
            ' file, CALCULATION in the project text and CALCN in the companion text, with the
            ' search starting at offset 1.
            para_name = "CALCULATION"
            para_value = "10"
            Call process_replace_para(pj_out, para_name, para_value, 1)
            Call process_calculation_type(pj_out, para_value)

            para_name = "CALCN"
            para_value = "10"
            Call process_replace_para(t_out, para_name, para_value, 1)
            Call process_calculation_type(t_out, para_value)

            ' Settings from here to the tide model are applied once, to the whole template, before
            ' any row is read.
            Dim wind_model As String
            wind_model = 4
            Call process_wind_model(pj_out, wind_model)
            Call process_wind_model_in(t_out, wind_model)

            Dim wave_model As Integer
            wave_model = 0
            Call process_wave_model(pj_out, wave_model)
            Call process_wave_model_in(t_out, wave_model)

            Call process_current_model(pj_out)
            Call process_current_model_in(t_out)

            Call process_tide_model(pj_out)
            Call process_tide_model_in(t_out)

            ' The edited texts become the template, and every row starts from this base so values
            ' from the previous row never carry over.
            pj_in = pj_out
            t_in = t_out
            row_number = 15
            run_name = "run_name"
            ' run_name is seeded with a non-empty placeholder only to enter the loop. The loop
            ' stops after the first row whose column 3 is empty, because an empty cell converts to
            ' Nothing, which VB compares as equal to "". That final iteration writes no files.
            Do While run_name <> ""
                run_name = xlWb.Sheets("DLC15").cells(row_number, 3).value
                pj_out = pj_in
                t_out = t_in
                ' The run name is applied before the empty check, so on the last iteration it runs
                ' with an empty name, but the resulting texts are discarded when the loop resets
                ' them or exits.
                Call process_run_name(pj_out, run_name)
                Call process_run_name(t_out, run_name)

                If run_name <> "" Then

                    para_name = "WSSTRT"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 4).value
                    ' Section offsets are looked up afresh from the current text for every call
                    ' instead of being cached, because each preceding replacement may have changed
                    ' the string's length.
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))

                    ' Column 11 picks which wind-step block is filled, and the match is exact.
                    ' "Vertical" writes the VWS parameters and "Horizontal" the HWS ones, both
                    ' taking their values from columns 10, 13 and 14 with the type fixed to F. Any
                    ' other text leaves both blocks as they are in the template.
                    If xlWb.Sheets("DLC15").cells(row_number, 11).value = "Vertical" Then
                        para_name = "VWSAMP"
                        para_value = xlWb.Sheets("DLC15").cells(row_number, 10).value
                        Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                        Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))


                        para_name = "VWSTYPE"
                        para_value = "F"
                        Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                        Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))

                        para_name = "VWSTIMEP"
                        para_value = xlWb.Sheets("DLC15").cells(row_number, 13).value
                        Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                        Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))

                        para_name = "VWSSTIME"
                        para_value = xlWb.Sheets("DLC15").cells(row_number, 14).value
                        Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                        Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))

                    Else
                    End If

                    If xlWb.Sheets("DLC15").cells(row_number, 11).value = "Horizontal" Then
                        para_name = "HWSAMP"
                        para_value = xlWb.Sheets("DLC15").cells(row_number, 10).value
                        Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                        Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))

                        para_name = "HWSTYPE"
                        para_value = "F"
                        Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                        Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))

                        para_name = "HWSTIMEP"
                        para_value = xlWb.Sheets("DLC15").cells(row_number, 13).value
                        Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                        Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))

                        para_name = "HWSSTIME"
                        para_value = xlWb.Sheets("DLC15").cells(row_number, 14).value
                        Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                        Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))
                    Else
                    End If

                    para_name = "FLINC"
                    ' Columns 15, 17, 26, 27, 28 and 29 are multiplied by the fixed factor
                    ' 0.01745327777777778 before writing. For example, a cell holding 90 becomes
                    ' about 1.570795, formatted with a period because of the culture set above.
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 15).value * (0.01745327777777778)
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 16).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDV"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDV"))

                    ' The initial azimuth uses dedicated helpers, one per file format, instead of
                    ' the generic parameter replacement.
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 17).value * (0.01745327777777778)
                    Call process_azimuth_initial(pj_out, para_value)
                    Call process_azimuth_initial_in(t_out, para_value)

                    para_name = "IDUM"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 18).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WAVE"))

                    para_name = "HS"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 19).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WAVE"))

                    para_name = "TP"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 20).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WAVE"))

                    para_name = "GAMMA"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 21).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WAVE"))

                    ' ICURRW and ICURRN are forced to 1 for every row, while the matching NSVEL
                    ' and NSCURRN values come from columns 22 and 23.
                    para_name = "ICURRW"
                    para_value = "1"
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART CURRENT"))

                    para_name = "NSVEL"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 22).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART CURRENT"))

                    para_name = "NSDEPTH"
                    ' NSDEPTH is read from the fixed cell at row 10, column 13, not from the
                    ' current row, so every run gets the same value.
                    para_value = xlWb.Sheets("DLC15").cells(10, 13).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART CURRENT"))

                    para_name = "ICURRN"
                    para_value = "1"
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART CURRENT"))


                    para_name = "NSCURRN"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 23).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART CURRENT"))

                    para_name = "TIDE"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 24).value
                    ' Tide goes through its own helpers, one per file format, rather than through
                    ' process_replace_para.
                    Call process_tide_update(pj_out, para_name, para_value)
                    Call process_tide_update_in(t_out, para_name, para_value)

                    para_name = "DIRSTRT"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 26).value * (0.01745327777777778)
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WINDSEL"))

                    para_name = "MUW"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 27).value * (0.01745327777777778)
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART WAVE"))

                    para_name = "MUCW"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 28).value * (0.01745327777777778)
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART CURRENT"))

                    para_name = "MUCN"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 29).value * (0.01745327777777778)
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART CURRENT"))

                    para_name = "OUTSTR"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 30).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = xlWb.Sheets("DLC15").cells(row_number, 31).value
                    Call process_replace_para(pj_out, para_name, para_value, pj_out.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(t_out, para_name, para_value, t_out.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are set only in the companion text; PATH points at the same
                    ' folder that the following line creates.
                    Call process_replace_para(t_out, "PATH", out_go + "\run\DLC15\" + run_name, 1)
                    Call process_replace_para(t_out, "RUNNAME", run_name, 1)
                    ' CreateDirectory does nothing when the folder already exists, so rerunning
                    ' the sheet refreshes the files in place.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC15\" + run_name)

                    ' The project copy is named after the run, while the companion file is always
                    ' dtbladed.IN inside that run's folder.
                    System.IO.File.WriteAllText(out_go + "\run\DLC15\" + run_name + "\" + run_name + ".$PJ", pj_out)
                    System.IO.File.WriteAllText(out_go + "\run\DLC15\" + run_name + "\dtbladed.IN", t_out)
                End If
                row_number = row_number + 1
            Loop


        Finally
            ' DisplayAlerts is turned off so Quit does not stop on a prompt for the workbook,
            ' which is opened but never saved. Releasing the COM reference and forcing a
            ' collection then lets the Excel process go, and the culture is restored last so it is
            ' reset even after an exception.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            xlApp = Nothing
            System.GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub
End Module
