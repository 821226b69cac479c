''' <summary>
''' Builds one pair of simulation input files for each run listed on the "DLC71a" worksheet. It
''' reads a project file and its companion ".IN" file, then applies the settings shared by every run
''' to both texts: calculation type 14, wind model 3, and the wave, current and tide models. It then
''' walks the sheet from row 15 downward, restarting each run from that prepared text. For each run
''' it substitutes the per-run values from columns 4 to 31 into the wind, wave, current, tide, pitch
''' and simulation-control blocks, and writes both files into out_go\run\DLC71a\&lt;run name&gt;.
''' The thread culture is forced to en-US for the whole run and restored in the Finally block, where
''' Excel is also shut down.
''' </summary>
Module dlc71a_iec_3
    ''' <summary>
    ''' pj_go must end in a three-character extension because the companion file name is derived
    ''' from it. wind_go is the root folder of the wind files, and out_go is the root under which
    ''' the run folders are created.
    ''' </summary>
    Sub process_dlc71a_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim mainCulture As System.Globalization.CultureInfo
        mainCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numeric cell results are turned into strings implicitly, using the current culture, so
        ' en-US keeps the decimal separator a dot in the written files whatever the machine's
        ' settings are.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim run_name, value As String
        Dim row As Integer


        ' Excel is started hidden through late-bound COM automation; the Finally block quits and
        ' releases it even when processing throws.
        Dim excel_app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            excel_app.Visible = False
            Dim excel_book As Microsoft.Office.Interop.Excel.Workbook = excel_app.Workbooks.Open(excel_go)
            Dim excel_sheet As Microsoft.Office.Interop.Excel.Worksheet = excel_book.Sheets("DLC71a")


            Dim dtblade_content, dtblade_input As String
            dtblade_content = System.IO.File.ReadAllText(pj_go)
            Dim dblade_copy As String = dtblade_content
            ' Drops the last three characters of the project path and appends "IN", so
            ' "C:\m\turbine.$PJ" becomes "C:\m\turbine.IN", which is in the same folder with the
            ' dot kept.
            Dim dtblade_in As String = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            dtblade_input = System.IO.File.ReadAllText(dtblade_in)
            Dim input_copy As String = dtblade_input
            'process calculation type and standard
            Dim keyword As String

            keyword = "CALCULATION"
            value = "14"

            ' The project file names this key CALCULATION, while the .IN file uses CALCN below;
            ' both searches start at position 1.
            process_replace_para(dblade_copy, keyword, value, 1)
            process_calculation_type(dblade_copy, value)
            keyword = "CALCN"
            value = "14"
            process_replace_para(input_copy, keyword, value, 1)
            process_calculation_type(input_copy, value)

            ' The Integer literal 3 is implicitly converted, so windmodel holds the string "3".
            Dim windmodel As String = 3
            'process wind model, include check blade model, blade model and wind speed
            process_wind_model(dblade_copy, windmodel)
            ' These model set-ups run once, before the loop, because they are the same for every
            ' run; only the per-run values change inside the loop.
            process_wave_model(dblade_copy, 1)
            process_current_model(dblade_copy)
            process_tide_model(dblade_copy)
            process_wind_model_in(input_copy, windmodel)
            process_wave_model_in(input_copy, 1)
            process_current_model_in(input_copy)
            process_tide_model_in(input_copy)
            ' The prepared texts become the templates, and each iteration copies them afresh so
            ' that one row's substitutions never carry into the next.
            dtblade_content = dblade_copy
            dtblade_input = input_copy
            ' Run data starts at row 15; column 3 holds the run name.
            row = 15
            ' A non-empty seed is needed so that the While condition lets the first iteration read
            ' row 15.
            run_name = "run_name"
            While run_name <> ""
                ' An empty cell gives Nothing, which VB compares equal to "", so the loop ends at
                ' the first blank run name. The run-name calls just below still execute for that
                ' blank row, but nothing is written for it.
                run_name = excel_book.Sheets("DLC71a").cells(row, 3).value
                dblade_copy = dtblade_content
                input_copy = dtblade_input

                process_run_name(dblade_copy, run_name)
                process_run_name(input_copy, run_name)

                If run_name <> "" Then
                    keyword = "UBAR"
                    value = excel_book.Sheets("DLC71a").cells(row, 4).value

                    ' The search start is looked up again in the current copy for every call,
                    ' because earlier replacements can change text lengths and move the block
                    ' marker.
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WINDSEL"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WINDSEL"))
                    keyword = "TI"
                    ' Turbulence intensities are entered as percentages and stored as fractions,
                    ' so 12 in column 6 becomes 0.12.
                    value = excel_book.Sheets("DLC71a").cells(row, 6).value / 100
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WINDSEL"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WINDSEL"))
                    keyword = "TI_V"
                    value = excel_book.Sheets("DLC71a").cells(row, 7).value / 100
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WINDSEL"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WINDSEL"))
                    keyword = "TI_W"
                    value = excel_book.Sheets("DLC71a").cells(row, 8).value / 100
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WINDSEL"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WINDSEL"))

                    keyword = "FLINC"
                    ' Angle columns are scaled by 0.01745327777777778, so 30 in column 9 becomes
                    ' 0.5235983333333334.
                    value = excel_book.Sheets("DLC71a").cells(row, 9).value * 0.01745327777777778
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WINDSEL"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WINDSEL"))
                    keyword = "WINDF"
                    ' The wind file path is built from wind_go, the fixed folder DLC63(71_82),
                    ' column 4 (also used as UBAR) and column 10. For example, 40 and "s1" give
                    ' wind_go\DLC63(71_82)\40\s1.wnd.
                    value = wind_go & "\DLC63(71_82)\" & excel_book.Sheets("DLC71a").cells(row, 4).value & "\" & excel_book.Sheets("DLC71a").cells(row, 10).value & ".wnd"
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WINDSEL"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WINDSEL"))
                    keyword = "WSHEAR"
                    value = excel_book.Sheets("DLC71a").cells(row, 11).value
                    ' Shear belongs to the "MSTART WINDV" block, not WINDSEL, so the search is
                    ' anchored there.
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WINDV"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WINDV"))

                    keyword = "IDUM"
                    value = excel_book.Sheets("DLC71a").cells(row, 12).value
                    ' Keys from IDUM to TC are wave parameters, so each search is anchored on
                    ' "MSTART WAVE".
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WAVE"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WAVE"))
                    keyword = "HS"
                    value = excel_book.Sheets("DLC71a").cells(row, 13).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WAVE"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WAVE"))
                    keyword = "TP"
                    value = excel_book.Sheets("DLC71a").cells(row, 14).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WAVE"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WAVE"))
                    keyword = "GAMMA"
                    value = excel_book.Sheets("DLC71a").cells(row, 15).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WAVE"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WAVE"))
                    keyword = "HC"
                    value = excel_book.Sheets("DLC71a").cells(row, 16).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WAVE"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WAVE"))
                    keyword = "TNW"
                    value = excel_book.Sheets("DLC71a").cells(row, 17).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WAVE"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WAVE"))
                    keyword = "TC"
                    value = excel_book.Sheets("DLC71a").cells(row, 18).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WAVE"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WAVE"))
                    keyword = "ICURRW"
                    value = "1"
                    ' The three current flags ICURRW, ICURRS and ICURRN are forced to "1" for
                    ' every run, alongside their per-row magnitudes.
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    keyword = "NSVEL"
                    value = excel_book.Sheets("DLC71a").cells(row, 19).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    keyword = "NSDEPTH"
                    ' NSDEPTH comes from the fixed cell at row 10, column 13, so every run gets
                    ' the same depth regardless of its row.
                    value = excel_book.Sheets("DLC71a").cells(10, 13).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    keyword = "ICURRS"
                    value = "1"
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    keyword = "US0Z0"
                    value = excel_book.Sheets("DLC71a").cells(row, 20).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    keyword = "ICURRN"
                    value = "1"
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    keyword = "NSCURRN"
                    value = excel_book.Sheets("DLC71a").cells(row, 21).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    keyword = "TIDE"
                    value = excel_book.Sheets("DLC71a").cells(row, 22).value
                    ' Tide is written through dedicated routines for each file type rather than
                    ' through the generic keyword replacement.
                    process_tide_update(dblade_copy, keyword, value)
                    process_tide_update_in(input_copy, keyword, value)
                    keyword = "WDIR"
                    ' WDIR is anchored on the WINDSEL block, while the direction keys that follow
                    ' are anchored on WAVE and CURRENT.
                    value = excel_book.Sheets("DLC71a").cells(row, 24).value * 0.01745327777777778
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WINDSEL"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WINDSEL"))
                    keyword = "MUW"
                    value = excel_book.Sheets("DLC71a").cells(row, 25).value * 0.01745327777777778
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART WAVE"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART WAVE"))
                    keyword = "MUCW"
                    value = excel_book.Sheets("DLC71a").cells(row, 26).value * 0.01745327777777778
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    keyword = "MUCS"
                    value = excel_book.Sheets("DLC71a").cells(row, 27).value * 0.01745327777777778
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    keyword = "MUCN"
                    value = excel_book.Sheets("DLC71a").cells(row, 28).value * 0.01745327777777778
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART CURRENT"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART CURRENT"))
                    ' Builds a three-part string from scaled column 29, so 5 becomes
                    ' "0.0872663888888889, 0, 0"; only the first entry varies per run.
                    value = excel_book.Sheets("DLC71a").cells(row, 29).value * 0.01745327777777778 & ", 0, 0"
                    process_pitch_seizure(dblade_copy, value)
                    process_pitch_seizure_in(input_copy, value)
                    keyword = "OUTSTR"
                    value = excel_book.Sheets("DLC71a").cells(row, 30).value
                    ' OUTSTR and ENDT are simulation-control keys and are searched from the
                    ' "MSTART SIMCON" marker.
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART SIMCON"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART SIMCON"))
                    keyword = "ENDT"
                    value = excel_book.Sheets("DLC71a").cells(row, 31).value
                    process_replace_para(dblade_copy, keyword, value, dblade_copy.IndexOf("MSTART SIMCON"))
                    process_replace_para(input_copy, keyword, value, input_copy.IndexOf("MSTART SIMCON"))
                    ' PATH and RUNNAME are set only in the .IN text, pointing it at the run's own
                    ' output folder.
                    process_replace_para(input_copy, "PATH", out_go & "\run\DLC71a\" & run_name, 1)
                    process_replace_para(input_copy, "RUNNAME", run_name, 1)

                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites existing files, so a repeated run name silently replaces the
                    ' earlier run's files.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC71a\" & run_name)
                    ' The project file takes the run name with a ".$PJ" extension, while the input
                    ' file is always named dtbladed.IN.
                    System.IO.File.WriteAllText(out_go & "\run\DLC71a\" & run_name & "\" & run_name & ".$PJ", dblade_copy)
                    System.IO.File.WriteAllText(out_go & "\run\DLC71a\" & run_name & "\" & "dtbladed.IN", input_copy)


                End If
                ' Advances to the next sheet row; the loop's only exit is a blank run name, so the
                ' sheet must end with an empty column-3 cell.
                row=row+1
            End While
        Finally
            ' Alerts are turned off so Quit does not stop to ask about saving the workbook, which
            ' is never saved. Releasing the COM object and forcing a collection lets the Excel
            ' process exit, and the caller's culture is restored last.
            excel_app.DisplayAlerts = False
            excel_app.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
            System.GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = mainCulture
        End Try
    End Sub

End Module
