' Produces one pair of simulation input files for each run listed on the "DLC64" worksheet. It
' first reads the project file and its companion ".IN" file, then sets the calculation type and
' the wind, wave, current and tide models once in both texts. Starting at row 15, each worksheet
' row restores both texts from that prepared state and writes the row's wind, wave, tide,
' direction and timing values into the matching MSTART sections. It then saves both texts under
' out_go\run\DLC64\<run name>, stopping at the first blank run name. Excel runs hidden through
' COM, and the Finally block quits it and restores the thread culture.
Imports Microsoft.Office.Interop

Module dlc64_iec_3
    Sub process_dlc64_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        Dim dtbladed_IN_T As String
        Dim old_culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Fixes the culture to en-US so that numbers computed below turn into strings with a "."
        ' decimal separator in both files. The caller's culture, saved in old_culture, is restored at the
        ' end.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        Dim pj, pj_o, Run_name, parameter, value, dtbladed_IN, dtbladed_IN_o As String
        Dim row As Integer

        Dim oExcel As Excel.Application
        ' Late binding starts a separate Excel instance, which the Finally block always quits,
        ' even when opening or reading fails.
        oExcel = CreateObject("Excel.Application")
        Try
            oExcel.Visible = False
            Dim oBooks As Excel.Workbooks = oExcel.Workbooks
            Dim oBook As Excel.Workbook = oBooks.Open(excel_go)
            Dim pj_sheet As Excel.Worksheet 'Set proper type of OP object!!!!!!
            ' The workbook must contain a sheet named "DLC64"; every value below is read from it
            ' by fixed column number.
            pj_sheet = oBook.Sheets("DLC64")


            '---------------------------------------------------------------------
            pj = IO.File.ReadAllText(pj_go)
            pj_o = pj
            ' The companion file path comes from dropping the last three characters of pj_go and
            ' appending "IN", so "C:\m\model.$PJ" becomes "C:\m\model.IN".
            dtbladed_IN = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            dtbladed_IN_T = IO.File.ReadAllText(dtbladed_IN)
            dtbladed_IN_o = dtbladed_IN_T

            '---------------------------------------------------------------------

            process_replace_para(pj, "CALCULATION", "14", 1)
            ' Both texts get calculation type 14, but the project text uses the key CALCULATION
            ' and the .IN text uses CALCN.
            process_calculation_type(pj, "14")

            process_replace_para(dtbladed_IN_T, "CALCN", "14", 1)
            process_calculation_type(dtbladed_IN_T, "14")

            ' The wind model (3) and wave model (0) are applied once, before the per-row loop, so
            ' every run inherits them.
            process_wind_model(pj, 3)
            process_wind_model_in(dtbladed_IN_T, 3)

            process_wave_model(pj, 0)
            process_wave_model_in(dtbladed_IN_T, 0)

            process_current_model(pj)
            process_current_model_in(dtbladed_IN_T)


            process_tide_model(pj)
            process_tide_model_in(dtbladed_IN_T)
            '-------------------------------------------------------------------------------------------------------------------------

            pj_o = pj
            ' These snapshots include the one-time edits above; each pass restores both texts from
            ' them so that one row's values never leak into the next run.
            dtbladed_IN_o = dtbladed_IN_T

            row = 15
            Run_name = "run_name"
            ' The seed value only gets the loop started; the loop ends after a row whose column 3
            ' is blank, and that row writes no files.
            While Run_name <> ""

                Run_name = pj_sheet.Cells(row, 3).value
                pj = pj_o
                dtbladed_IN_T = dtbladed_IN_o

                process_run_name(pj, Run_name)
                process_run_name(dtbladed_IN_T, Run_name)

                If Run_name <> "" Then

                    parameter = "UBAR"
                    value = pj_sheet.Cells(row, 4).value
                    ' Starting the search at "MSTART WINDSEL" targets that section's UBAR rather
                    ' than an earlier key with the same name.
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WINDSEL"))

                    parameter = "TI"
                    ' The sheet holds turbulence intensities as percentages, so 16 becomes 0.16,
                    ' formatted with "." under the en-US culture set above.
                    value = pj_sheet.Cells(row, 6).value / 100
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WINDSEL"))

                    parameter = "TI_V"
                    value = pj_sheet.Cells(row, 7).value / 100
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WINDSEL"))

                    parameter = "TI_W"
                    value = pj_sheet.Cells(row, 8).value / 100
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WINDSEL"))

                    parameter = "FLINC"
                    ' Degrees become radians using 3.14159 for pi, so 8 degrees gives about
                    ' 0.1396.
                    value = pj_sheet.Cells(row, 9).value * (3.14159 / 180)
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WINDSEL"))

                    parameter = "WINDF"
                    ' The wind file path is built from the wind folder, the wind speed in column 4
                    ' (the same cell used for UBAR) and the file name in column 10, giving
                    ' wind_go\DLC64\<speed>\<name>.wnd.
                    value = wind_go + "\DLC64\" & pj_sheet.Cells(row, 4).value & "\" & pj_sheet.Cells(row, 10).value & ".wnd"
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WINDSEL"))


                    parameter = "WSHEAR"
                    value = pj_sheet.Cells(row, 11).value
                    ' Wind shear is written in the MSTART WINDV section, not WINDSEL.
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WINDV"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WINDV"))

                    parameter = "IDUM"
                    value = pj_sheet.Cells(row, 12).value
                    ' IDUM, HS, TP and GAMMA all go into the MSTART WAVE section.
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WAVE"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WAVE"))

                    parameter = "HS"
                    value = pj_sheet.Cells(row, 13).value
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WAVE"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WAVE"))

                    parameter = "TP"
                    value = pj_sheet.Cells(row, 14).value
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WAVE"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WAVE"))

                    parameter = "GAMMA"
                    value = pj_sheet.Cells(row, 15).value
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WAVE"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WAVE"))

                    parameter = "TIDE"
                    value = pj_sheet.Cells(row, 16).value
                    ' The tide value uses dedicated helpers, one for each file format, instead of
                    ' the section-based replace.
                    process_tide_update(pj, parameter, value)
                    process_tide_update_in(dtbladed_IN_T, parameter, value)



                    parameter = "WDIR"
                    ' The wave direction uses the same degree-to-radian conversion; column 17 is
                    ' not read.
                    value = pj_sheet.Cells(row, 18).value * (3.14159 / 180)
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WINDSEL"))

                    parameter = "MUW"
                    value = pj_sheet.Cells(row, 19).value * (3.14159 / 180)
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART WAVE"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART WAVE"))

                    parameter = "OUTSTR"
                    value = pj_sheet.Cells(row, 20).value
                    ' OUTSTR and ENDT are set in the MSTART SIMCON section.
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART SIMCON"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART SIMCON"))

                    parameter = "ENDT"
                    value = pj_sheet.Cells(row, 21).value
                    process_replace_para(pj, parameter, value, pj.IndexOf("MSTART SIMCON"))
                    process_replace_para(dtbladed_IN_T, parameter, value, dtbladed_IN_T.IndexOf("MSTART SIMCON"))

                    '------------------------------------------------------

                    process_replace_para(dtbladed_IN_T, "PATH", out_go + "\run\DLC64\" + Run_name, 1)
                    ' PATH and RUNNAME go only into the .IN text, searched from position 1; PATH
                    ' points at the same folder the files are written to.
                    process_replace_para(dtbladed_IN_T, "RUNNAME", Run_name, 1)
                    '-------------------------------------------------------------
                    IO.Directory.CreateDirectory(out_go + "\run\DLC64\" + Run_name)
                    ' Each run folder gets <run>.$PJ and a fixed-name dtbladed.IN; rerunning
                    ' overwrites existing files.
                    IO.File.WriteAllText(out_go + "\run\DLC64\" + Run_name + "\" + Run_name + ".$PJ", pj)
                    IO.File.WriteAllText(out_go + "\run\DLC64\" + Run_name + "\dtbladed.IN", dtbladed_IN_T)


                End If

                row = row + 1
            End While
        Finally
            ' Turning alerts off lets Quit close the opened workbook without a save prompt, since
            ' nothing is ever saved back.
            oExcel.DisplayAlerts = False
            oExcel.Quit()

            ' Releasing the COM reference and forcing a collection frees the application object
            ' promptly after Quit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            GC.Collect()
            ' Restoring the culture here puts back the caller's setting on both normal exit and
            ' exceptions.
            Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub

End Module
