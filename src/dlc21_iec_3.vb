''' <summary>
''' Generates one pair of simulation input files per data row of the "DLC21" worksheet, using a
''' template project file and its companion ".IN" file as the starting text. Settings shared by
''' every run (calculation type 10, wind model 3, wave, current and tide models) are applied once to
''' both texts, which then become the per-run templates. Each row from 15 down, until column 3 is
''' empty, restarts from those templates, fills in wind, wave, current, tide, simulation and fault
''' values from that row's cells, and writes both texts into a folder named after the run. The
''' thread culture is switched to en-US for the whole run and restored, along with shutting Excel
''' down, in the Finally block.
''' </summary>
Module dlc21_iec_3
    ''' <summary>
    ''' pj_go is the template project file, excel_go the workbook, wind_go the root folder of wind
    ''' files, and out_go the output root; the ".IN" template must sit beside pj_go under the same
    ''' base name.
    ''' </summary>
    Public Sub process_dlc21_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        ' The caller's culture is kept here so that the Finally block can put it back.
        Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers from the sheet are turned into strings implicitly, which uses the current
        ' culture; en-US makes them come out with a "." decimal separator whatever the machine's
        ' settings are.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim out_pj, out_in, pj_text, in_text As String
        Dim in_path As String

        '-----------------read excel--------------------------------------------------

        Dim app_ex As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            app_ex.Visible = False
            Dim book_ex As Microsoft.Office.Interop.Excel.Workbook = app_ex.Workbooks.Open(excel_go)
            ' Sheets("DLC21") raises an error if the workbook has no sheet of that name, and the
            ' Finally block still shuts Excel down.
            Dim sheet21 As Microsoft.Office.Interop.Excel.Worksheet = book_ex.Sheets("DLC21")

            pj_text = System.IO.File.ReadAllText(pj_go)
            out_pj = pj_text
            ' Drops the last three characters of the project path and appends "IN", so
            ' "C:\m\model.$PJ" becomes "C:\m\model.IN"; this only works when the extension is
            ' three characters long.
            in_path = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_text = System.IO.File.ReadAllText(in_path)
            out_in = in_text
            Dim pj_para, pj_value As String
            pj_para = "CALCULATION" 'CALCULATION TYPE
            pj_value = "10"
            ' The same key is set in each file under its own name, "CALCULATION" in the project
            ' text and "CALCN" in the IN text, always from position 1.
            process_replace_para(out_pj, pj_para, pj_value, 1)
            process_calculation_type(out_pj, pj_value)
            pj_para = "CALCN" 'CALCULATION TYPE IN DISCON.IN
            pj_value = "10"
            process_replace_para(out_in, pj_para, pj_value, 1)
            process_calculation_type(out_in, pj_value)
            ' The integer 3 is converted implicitly to the string "3".
            Dim wind_model As String = 3
            process_wind_model(out_pj, wind_model)
            process_wind_model_in(out_in, wind_model)
            process_wave_model(out_pj, 0)
            process_wave_model_in(out_in, 0)
            process_current_model(out_pj)
            process_current_model_in(out_in)
            process_tide_model(out_pj)
            process_tide_model_in(out_in)
            ' The texts with the shared settings applied now replace the raw templates, so every
            ' row starts from them.
            pj_text = out_pj
            in_text = out_in

            '------------------------------------------------------
            Dim row_loop As Integer = 15
            Dim run_name As String = "run_name"
            ' run_name starts as a non-empty placeholder only so that the loop is entered; the
            ' real stop test uses the name read from column 3.
            While run_name <> ""
                ' An empty cell yields Nothing, and VB treats Nothing <> "" as False, so the first
                ' blank run name ends the loop after the current pass.
                run_name = book_ex.Sheets("DLC21").cells(row_loop, 3).value
                ' Both texts are reset from the templates on every row, so edits made for one run
                ' never carry into the next.
                out_pj = pj_text
                out_in = in_text
                process_run_name(out_pj, run_name)
                process_run_name(out_in, run_name)
                If run_name <> "" Then

                    pj_para = "UBAR"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 4).value
                    ' The fourth argument is the character index of a section marker in the
                    ' current text; it is recomputed on every call rather than stored, so it
                    ' follows the text as each substitution changes its length, and IndexOf gives
                    ' -1 when the marker is absent.
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WINDSEL"))
                    pj_para = "TI"
                    ' Turbulence intensities are entered in the sheet as percentages, so 12
                    ' becomes 0.12.
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 6).value / 100
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WINDSEL"))
                    pj_para = "TI_V"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 7).value / 100
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WINDSEL"))
                    pj_para = "TI_W"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 8).value / 100
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WINDSEL"))
                    pj_para = "FLINC"
                    ' Degrees are converted to radians with 3.14159/180; for example, 8 degrees
                    ' becomes about 0.139626.
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 9).value * (3.14159 / 180)
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WINDSEL"))
                    pj_para = "WINDF"
                    ' With a mean speed of 12 in column 4 and "s1" in column 10, the result is
                    ' wind_go\DLC16(21_22_24_51)\12\s1.wnd.
                    pj_value = wind_go + "\DLC16(21_22_24_51)\" & book_ex.Sheets("DLC21").cells(row_loop, 4).value & "\" & book_ex.Sheets("DLC21").cells(row_loop, 10).value & ".wnd"
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WINDSEL"))
                    pj_para = "WSHEAR"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 11).value
                    ' Shear is placed under the "MSTART WINDV" section, not WINDSEL like the other
                    ' wind values.
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WINDV"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WINDV"))


                    pj_para = "IDUM"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 12).value
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WAVE"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WAVE"))
                    pj_para = "HS"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 13).value
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WAVE"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WAVE"))
                    pj_para = "TP"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 14).value
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WAVE"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WAVE"))
                    pj_para = "GAMMA"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 15).value
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WAVE"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WAVE"))

                    pj_para = "ICURRW"
                    pj_value = "1"
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CURRENT"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART CURRENT"))
                    pj_para = "NSVEL"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 16).value
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CURRENT"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART CURRENT"))
                    pj_para = "NSDEPTH"
                    ' Depth is read from the fixed cell at row 10, column 13, so every run gets
                    ' the same value.
                    pj_value = book_ex.Sheets("DLC21").cells(10, 13).value
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CURRENT"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART CURRENT"))
                    pj_para = "ICURRN"
                    pj_value = "1"
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CURRENT"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART CURRENT"))
                    pj_para = "NSCURRN"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 17).value
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CURRENT"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART CURRENT"))

                    pj_para = "TIDE"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 18).value
                    ' Tide is not anchored to a section marker; dedicated routines update it,
                    ' separately for the project text and the IN text.
                    process_tide_update(out_pj, pj_para, pj_value)
                    process_tide_update_in(out_in, pj_para, pj_value)
                    pj_para = "WDIR"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 20).value * (3.14159 / 180)
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WINDSEL"))
                    pj_para = "MUW"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 21).value * (3.14159 / 180)
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART WAVE"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART WAVE"))
                    pj_para = "MUCW"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 22).value * (3.14159 / 180)
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CURRENT"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART CURRENT"))
                    pj_para = "MUCN"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 23).value * (3.14159 / 180)
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CURRENT"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART CURRENT"))

                    pj_para = "OUTSTR"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 24).value
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART SIMCON"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART SIMCON"))
                    pj_para = "ENDT"
                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 26).value
                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART SIMCON"))
                    process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART SIMCON"))

                    ' Column 27 picks the fault case: "a" is a controller fault with value 7, "b"
                    ' and "c" use the pitch routines with the angle from column 28, and "d"
                    ' combines a fixed pitch with fault value 6. Any other entry leaves the fault
                    ' settings as they are in the template, and column 25 always holds the fault
                    ' time.
                    If book_ex.Sheets("DLC21").cells(row_loop, 27).value = "a" Then 'FAULTTIME
                        pj_para = "FAULTENABLED"
                        pj_value = "True"
                        process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CONTROLFAIL"))
                        pj_para = "FAULTTIME"
                        pj_value = book_ex.Sheets("DLC21").cells(row_loop, 25).value
                        process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CONTROLFAIL"))
                        ' This must run while pj_value still holds the fault time from column 25,
                        ' before it is overwritten with "7"; the IN text gets its fault only
                        ' through this call, because the CONTROLFAIL keys are written to the
                        ' project text alone.
                        process_overspeed_in(out_in, pj_value, "7")
                        pj_para = "FAULTVAL"
                        pj_value = "7"
                        process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CONTROLFAIL"))
                    Else
                        'pitch runaway 
                        If book_ex.Sheets("DLC21").cells(row_loop, 27).value = "b" Then
                            ' One angle in radians is written three times as a comma list, for
                            ' example "0.0872664, 0.0872664, 0.0872664" for about 5 degrees.
                            pj_value = book_ex.Sheets("DLC21").cells(row_loop, 28).value * (3.14159 / 180)
                            process_pitch_srunaway(out_pj, pj_value & ", " & pj_value & ", " & pj_value)
                            process_pitch_srunaway_in(out_in, pj_value & ", " & pj_value & ", " & pj_value)
                            pj_para = "FAILTIME"
                            pj_value = book_ex.Sheets("DLC21").cells(row_loop, 25).value
                            process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART PITCHFAIL"))
                            ' In the IN text the fail time is located from the "MSTART RTOL"
                            ' marker rather than PITCHFAIL.
                            process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART RTOL"))
                        Else
                            If book_ex.Sheets("DLC21").cells(row_loop, 27).value = "c" Then 'pitch fail at fine pitch
                                pj_value = book_ex.Sheets("DLC21").cells(row_loop, 28).value * (3.14159 / 180)
                                process_pitch_srunaway(out_pj, pj_value & ", " & pj_value & ", " & pj_value)
                                process_pitch_srunaway_in(out_in, pj_value & ", " & pj_value & ", " & pj_value)
                                pj_para = "FAILTIME"
                                pj_value = book_ex.Sheets("DLC21").cells(row_loop, 25).value
                                process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART PITCHFAIL"))
                                process_replace_para(out_in, pj_para, pj_value, out_in.IndexOf("MSTART RTOL"))
                            Else


                                ' Case "d" both fixes the pitch angle and enables the controller
                                ' fault with value 6 at the column 25 time.
                                If book_ex.Sheets("DLC21").cells(row_loop, 27).value = "d" Then 'pitch stuck at fixed pitch angle
                                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 28).value * (3.14159 / 180)
                                    process_pitch_cfine(out_pj, pj_value)
                                    process_pitch_cfine(out_in, pj_value)
                                    'fault method overspeed
                                    pj_para = "FAULTENABLED"
                                    pj_value = "True"
                                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CONTROLFAIL"))
                                    pj_para = "FAULTTIME"
                                    pj_value = book_ex.Sheets("DLC21").cells(row_loop, 25).value
                                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CONTROLFAIL"))
                                    ' As in case "a", the fault time is passed before pj_value is
                                    ' reused for the fault value.
                                    process_overspeed_in(out_in, pj_value, "6")
                                    pj_para = "FAULTVAL"
                                    pj_value = "6"
                                    process_replace_para(out_pj, pj_para, pj_value, out_pj.IndexOf("MSTART CONTROLFAIL"))
                                End If

                            End If

                        End If
                    End If

                    '--------------------------write file--------------------------------------------
                    process_replace_para(out_in, "PATH", out_go + "\run\DLC21\" + run_name, 1)
                    process_replace_para(out_in, "RUNNAME", run_name, 1)
                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites files from an earlier run of the same name.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC21\" + run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLC21\" + run_name + "\" + run_name + ".$PJ", out_pj)
                    ' The project file is named after the run, while the IN file always has the
                    ' fixed name dtbladed.IN.
                    System.IO.File.WriteAllText(out_go + "\run\DLC21\" + run_name + "\dtbladed.IN", out_in)

                End If

                ' The row advances even on the blank row; the While test then ends the loop.
                row_loop += 1
            End While
        Finally
            ' Turning alerts off lets Quit close without prompting about the still-open workbook.
            app_ex.DisplayAlerts = False
            app_ex.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(app_ex)
            ' A forced collection clears the remaining COM wrappers, such as book_ex and the cell
            ' objects, so the Excel process can exit.
            System.GC.Collect()
            ' The culture is restored last, on both success and failure.
            System.Threading.Thread.CurrentThread.CurrentCulture = ci
        End Try


    End Sub
End Module
