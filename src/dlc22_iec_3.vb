''' <summary>
''' Generates one simulation project file (.$PJ) and one dtbladed.IN file for each data row of the
''' DLC22 worksheet, each pair written to its own run folder under the output path. The routine
''' opens the workbook through Excel automation and reads both template files once. It applies the
''' calculation-type and environment-model settings shared by every run to each template, then reads
''' the sheet from row 15 until the run-name column is blank. For each row it copies the prepared
''' templates and overwrites wind, turbulence, wave, current, tide, direction and simulation keys
''' with that row's cells. It then applies one of four fault setups chosen by column 27. Excel is
''' shut down and the thread culture restored in the Finally block, even if a row throws.
''' </summary>
Module dlc22_iec_3
    ''' <summary>
    ''' pj_go is the template .$PJ path and also the base of the .IN path. excel_go is the workbook,
    ''' which is also handed to the short-circuit helper. wind_go is the root folder for wind files,
    ''' and out_go is the root under which the run folders are created.
    ''' </summary>
    Public Sub process_dlc22_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        dim tempstr4 as string

        Dim oldCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' Under en-US, the implicit Double-to-String conversions below use a period as the decimal
        ' separator whatever the machine's settings, so a turbulence of 12 becomes "0.12" and
        ' never "0,12". The old culture is put back in Finally.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        Dim pj_in_temp, pj_text As String
        Dim oldsource As String
        Dim newtext As String
        Dim tempstr As String
        Dim tempstr1 As String
        Dim num As Integer
        Dim temp_run_name As String

        'Open excel file
        Dim objXL As Microsoft.Office.Interop.Excel.Application
        Dim objWB As Microsoft.Office.Interop.Excel.Workbook
        Dim objSheets As Microsoft.Office.Interop.Excel.Worksheet

        ' Starts a separate hidden Excel instance through late binding. Every cell read below goes
        ' through it, so Excel must be installed on the machine.
        objXL = CreateObject("Excel.Application")
        Try
            objXL.Visible = False
            objWB = objXL.Workbooks.Open(excel_go)
            ' Sheets.Item throws if the workbook has no "DLC22" sheet, which sends control to
            ' Finally before any run folder is written.
            objSheets = objWB.Sheets.Item("DLC22")

            'Read blade_template.$PJ
            pj_text = System.IO.File.ReadAllText(pj_go)
            pj_in_temp = pj_text

            'Read Dtbladed.IN
            oldsource = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            ' The .IN path swaps the last three characters of the project path: "C:\a\model.$PJ"
            ' loses "$PJ", giving "C:\a\model." & "IN" = "C:\a\model.IN".
            newtext = System.IO.File.ReadAllText(oldsource)

            'Set calculation type
            tempstr = "CALCULATION"
            tempstr1 = "10"
            ' Each file gets its own key (CALCULATION in the .$PJ, CALCN in the .IN), set to "10"
            ' and searched from offset 1. The type-specific helper then adjusts the rest of that
            ' text.
            process_replace_para(pj_text, tempstr, tempstr1, 1)
            process_calculation_type(pj_text, tempstr1)
            tempstr = "CALCN"
            tempstr1 = "10"
            process_replace_para(newtext, tempstr, tempstr1, 1)
            process_calculation_type(newtext, tempstr1)


            'Set wind, wave, current, tide
            tempstr = 3
            ' The Integer 3 is implicitly converted to "3". The same value goes to the .$PJ and
            ' .IN wind helpers, so both files get the same wind model; waves get 0 in both.
            process_wind_model(pj_text, tempstr)
            process_wave_model(pj_text, 0)
            process_current_model(pj_text)
            process_tide_model(pj_text)
            'For dtbladed.in
            process_wind_model_in(newtext, tempstr)
            process_wave_model_in(newtext, 0)
            process_current_model_in(newtext)
            process_tide_model_in(newtext)

            ' From here oldsource holds the configured .IN text. It serves as the per-row
            ' template, just as pj_text does for the .$PJ.
            oldsource = newtext

            num = 15
            ' The non-empty value only lets the Do Until loop start. Row 15 is the first data row,
            ' and the loop ends at the first row whose column 3 is blank, so rows after a gap are
            ' never read.
            temp_run_name = "run_name"
            'Start loop
            Do Until temp_run_name = ""
                'Read run_name
                temp_run_name = objWB.Sheets("DLC22").cells(num, 3).value

                ' Both working copies are reset from the templates on every pass, so keys written
                ' for one row never carry over into the next.
                pj_in_temp = pj_text
                newtext = oldsource
                ' The run name is applied before the blank check. On the terminating row an empty
                ' cell yields Nothing, which VB compares equal to "". The edited copies are then
                ' discarded without being written.
                process_run_name(pj_in_temp, temp_run_name)
                process_run_name(newtext, temp_run_name)

                If temp_run_name <> "" Then

                    'Replace Ubar
                    tempstr = "UBAR"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 4).value
                    ' The search starts at the section marker's index, so the key replaced is the
                    ' one inside that block rather than an earlier key with the same name. Column
                    ' 4 is also reused as a folder name in the WINDF path.
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WINDSEL"))


                    'Replace TI
                    tempstr = "TI"
                    ' Percent values are turned into fractions: a cell value of 12 gives 12 / 100
                    ' = 0.12.
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 6).value / 100
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WINDSEL"))

                    'Replace TI_V
                    tempstr = "TI_V"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 7).value / 100
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WINDSEL"))


                    'Replace TI_W
                    tempstr = "TI_W"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 8).value / 100
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WINDSEL"))

                    'Replace FLINC
                    tempstr = "FLINC"
                    ' The cell value is multiplied by the fixed constant 0.01745327777777778; for
                    ' example, 8 gives about 0.1396262. WDIR, MUW, MUCW, MUCN and the yaw FAILRATE
                    ' below use the same scaling.
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 9).value * 0.01745327777777778
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WINDSEL"))


                    'Replace WINDF
                    tempstr = "WINDF"
                    ' The path is built from two cells: with wind_go "W:\wind", column 4 = 10 and
                    ' column 10 = "seed1", it becomes "W:\wind\DLC16(21_22_24_51)\10\seed1.wnd".
                    tempstr1 = wind_go + "\DLC16(21_22_24_51)\" & objWB.Sheets("DLC22").cells(num, 4).value & "\" & objWB.Sheets("DLC22").cells(num, 10).value & ".wnd"
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WINDSEL"))

                    'Replace WSHEAR
                    tempstr = "WSHEAR"
                    ' WSHEAR is searched from the MSTART WINDV block instead of WINDSEL, and the
                    ' wave keys that follow are searched from MSTART WAVE.
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 11).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WINDV"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WINDV"))

                    'Replace IDUM
                    tempstr = "IDUM"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 12).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WAVE"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WAVE"))

                    'Replace HS
                    tempstr = "HS"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 13).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WAVE"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WAVE"))

                    'Replace TP
                    tempstr = "TP"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 14).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WAVE"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WAVE"))

                    'Replace GAMMA
                    tempstr = "GAMMA"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 15).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WAVE"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WAVE"))

                    'Replace cur speed
                    tempstr = "ICURRW"
                    ' The current settings come in pairs: a fixed flag of "1" followed by the
                    ' row's value. All of them are searched from the MSTART CURRENT block.
                    tempstr1 = "1"
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CURRENT"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART CURRENT"))
                    tempstr = "NSVEL"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 16).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CURRENT"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART CURRENT"))

                    'Replace cur depth
                    tempstr = "NSDEPTH"
                    ' Current depth comes from the fixed cell at row 10, column 13, so every run
                    ' gets the same value.
                    tempstr1 = objWB.Sheets("DLC22").cells(10, 13).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CURRENT"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART CURRENT"))

                    'Replace cur profile
                    tempstr = "ICURRN"
                    tempstr1 = "1"
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CURRENT"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART CURRENT"))
                    tempstr = "NSCURRN"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 17).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CURRENT"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART CURRENT"))

                    'Replace TIDE
                    tempstr = "TIDE"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 18).value
                    ' Tide is written by dedicated helpers rather than by key replacement, with a
                    ' separate variant for the .IN text.
                    process_tide_update(pj_in_temp, tempstr, tempstr1)
                    process_tide_update_in(newtext, tempstr, tempstr1)

                    'Repalce wind dir
                    tempstr = "WDIR"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 20).value * 0.01745327777777778
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WINDSEL"))

                    'Repace MUW
                    tempstr = "MUW"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 21).value * 0.01745327777777778
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART WAVE"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART WAVE"))


                    'Replace MUCW
                    tempstr = "MUCW"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 22).value * 0.01745327777777778
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CURRENT"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART CURRENT"))


                    'Replace MUCN
                    tempstr = "MUCN"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 23).value * 0.01745327777777778
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CURRENT"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART CURRENT"))


                    'Replace OUTSTR
                    tempstr = "OUTSTR"
                    ' OUTSTR and ENDT are replaced within MSTART SIMCON. Column 24 is read again
                    ' by case "d" for the supervisor helper.
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 24).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART SIMCON"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART SIMCON"))

                    'Replace ENDT
                    tempstr = "ENDT"
                    tempstr1 = objWB.Sheets("DLC22").cells(num, 26).value
                    process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART SIMCON"))
                    process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART SIMCON"))

                    ' Column 27 picks the fault setup by exact match on "a", "b", "c" or "d". Any
                    ' other value, including blank, leaves the row without fault edits.
                    If objWB.Sheets("DLC22").cells(num, 27).value = "a" Then
                        tempstr = "FAULTENABLED"
                        tempstr1 = "True"
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CONTROLFAIL"))
                        tempstr = "FAULTTIME"
                        tempstr1 = objWB.Sheets("DLC22").cells(num, 25).value
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CONTROLFAIL"))
                        ' In the .IN text the overspeed fault is written by a helper, using the
                        ' fault time still held in tempstr1 and the same "8" that FAULTVAL gets in
                        ' the .$PJ. FAULTENABLED and FAULTVAL are set only in the .$PJ.
                        process_overspeed_in(newtext, tempstr1, "8")

                        tempstr = "FAULTVAL"
                        tempstr1 = "8"
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART CONTROLFAIL"))
                    ElseIf objWB.Sheets("DLC22").cells(num, 27).value = "b" Then
                        ' The pitch-seizure helpers run first, and FAILTIME is replaced
                        ' afterwards.
                        process_pitch_spseizure(pj_in_temp)
                        process_pitch_spseizure_in(newtext)

                        tempstr = "FAILTIME"
                        tempstr1 = objWB.Sheets("DLC22").cells(num, 25).value
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART PITCHFAIL"))
                        ' The .IN search starts at MSTART RTOL, while the .$PJ search uses MSTART
                        ' PITCHFAIL, so the two files place the key under different markers.
                        process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART RTOL"))

                        ElseIf objWB.Sheets("DLC22").cells(num, 27).value = "c" Then
                        ' OPTNS is replaced only in the .IN text, searching from offset 1.
                        tempstr = "OPTNS"
                        tempstr1 = "151991"
                        process_replace_para(newtext, tempstr, tempstr1, 1)
                        ' This reads the fixed cell at row 15, column 24, the first data row's
                        ' column 24, whatever the current row is.
                        tempstr4 = objWB.Sheets("DLC22").cells(15,24).value
                        process_statemachinetime_others(pj_in_temp, tempstr4)
                        process_statemachinetime_others(newtext, tempstr4)

                        process_YawRunaway(pj_in_temp)
                        process_YawRunaway_in(newtext)

                        tempstr = "QCOUL"
                        ' Cell (3, 20) is scaled by 1000; a value of 2.5 gives 2500.
                        tempstr1 = objWB.Sheets("DLC22").cells(3, 20).value * 1000
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART YAWCON"))
                        process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART YAWCON"))

                        tempstr = "USEENDSTOP"
                        tempstr1 = "0"
                        ' USEENDSTOP is written only to the .$PJ. FAILTYPE, FAILRATE (column 28,
                        ' scaled by the same constant) and FAILTIME are written to both files
                        ' under MSTART YAWFAIL.
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART YAWFAIL"))
                        tempstr = "FAILTYPE"
                        tempstr1 = "R"
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART YAWFAIL"))
                        process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART YAWFAIL"))
                        tempstr = "FAILRATE"
                        tempstr1 = objWB.Sheets("DLC22").cells(num, 28).value * 0.01745327777777778
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART YAWFAIL"))
                        process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART YAWFAIL"))
                        tempstr = "FAILTIME"
                        tempstr1 = objWB.Sheets("DLC22").cells(num, 25).value
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART YAWFAIL"))
                        process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART YAWFAIL"))
                        ElseIf objWB.Sheets("DLC22").cells(num, 27).value = "d" Then
                            ' The short-circuit helper is given the workbook path as well as the
                            ' text being edited.
                            process_shortcircuit_model(pj_in_temp,excel_go)
                            process_shortcircuit_model(newtext,excel_go)

                        tempstr = "OPSTP"
                        ' OPSTP and TLOGBUF come from fixed cells on the DLC22d sheet. OPSTP goes
                        ' to both files, TLOGBUF only to the .$PJ.
                        tempstr1 = objWB.Sheets("DLC22d").cells(4,20).value
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART SIMCON"))
                        process_replace_para(newtext, tempstr, tempstr1, newtext.IndexOf("MSTART SIMCON"))
                        tempstr = "TLOGBUF"
                        tempstr1 = objWB.Sheets("DLC22d").cells(5,20).value
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART SIMCON"))

                        tempstr = "SCFAILTIME"
                        tempstr1 = objWB.Sheets("DLC22").cells(num, 25).value
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART GENFAIL"))

                        tempstr = "GENSCFILE"
                        ' The file name from column 28 is wrapped in single quotes, so sc1 becomes
                        ' 'sc1'.
                        tempstr1 = "'" & objWB.Sheets("DLC22").cells(num, 28).value & "'"
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART GENFAIL"))

                        tempstr4 = objWB.Sheets("DLC22").cells(num, 25).value
                        tempstr1 = "'" & objWB.Sheets("DLC22").cells(num, 28).value & "'"
                        ' The .IN text gets the short-circuit time and the quoted file through
                        ' process_SC_in, not through key replacement.
                        process_SC_in(newtext,tempstr4,tempstr1)

                        ' Here tempstr holds the column 24 value rather than a key name.
                        tempstr = objWB.Sheets("DLC22").cells(num, 24).value
                        process_supervisor_on(pj_in_temp,tempstr)
                        process_supervisor_on(newtext,tempstr)

                        tempstr = "SHORTCIRC"
                        tempstr1 = "1"
                        process_replace_para(pj_in_temp, tempstr, tempstr1, pj_in_temp.IndexOf("MSTART GENFAIL"))

                    End If

                    'Write pj file
                    process_replace_para(newtext, "PATH", out_go & "\run\DLC22\" & temp_run_name, 1)
                    ' PATH and RUNNAME are set only in the .IN text. PATH points at the same
                    ' folder the two files are written into.
                    process_replace_para(newtext, "RUNNAME", temp_run_name, 1)
                    ' CreateDirectory also creates missing parent folders and does nothing if the
                    ' folder exists. WriteAllText overwrites files left by an earlier run with the
                    ' same name.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC22\" & temp_run_name)
                    ' The run name is both the folder name and the .$PJ file name, while the .IN
                    ' file is always named dtbladed.IN.
                    System.IO.File.WriteAllText(out_go & "\run\DLC22\" & temp_run_name & "\" & temp_run_name + ".$PJ", pj_in_temp)
                    System.IO.File.WriteAllText(out_go & "\run\DLC22\" & temp_run_name & "\" & "dtbladed.IN", newtext)
                End If

                ' The row advances on every pass, including the blank row that ends the loop.
                num = num + 1
            Loop


        Finally
            ' With alerts off, Quit closes Excel without a save prompt, and the opened workbook is
            ' not saved.
            objXL.DisplayAlerts = False
            objXL.Quit()

            ' Only the application reference is released explicitly. The workbook, sheet and
            ' temporary cell references are left for the forced collection below.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objXL)

            GC.Collect() 'force final cleanup

            ' Restores the caller's culture after the en-US conversions, even when a row has
            ' thrown.
            Threading.Thread.CurrentThread.CurrentCulture = oldCulture
        End Try
    End Sub
End Module
