''' <summary>
''' Turns one template project text file into a set of load-case run files, one for each filled row
''' of the "DLC22" worksheet in an Excel workbook. The template is read once and given a first set
''' of shared edits: the CALCULATION value and the wind, wave, current and tide model changes. That
''' edited text becomes the base for every row. For each row, a fresh copy of the base is edited
''' with that row's wind, wave, current, tide, direction and simulation values, plus fault settings
''' chosen by the letter in column 27. Each edited copy is then written to its own folder under the
''' output path. Excel is started hidden through COM and is always shut down in the Finally block,
''' even when a row fails.
''' </summary>
Module dlc22_iec_3_swt
    Public Sub process_dlc22_iec_3_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        ' The thread culture is saved here and set to en-US, so numbers that are turned into
        ' strings below use a "." decimal point, for example 0.12 rather than 0,12. The Finally
        ' block puts the saved culture back.
        Dim saveculture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim inputpj, run_name, para_group, para_name, para_value As String
        Dim i As Integer

        ' Excel is started through late-bound COM. Because the Try begins after this line, a
        ' failure to start Excel skips the cleanup in Finally.
        Dim objApp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim objBook As Microsoft.Office.Interop.Excel.Workbook
        Dim objSheets As Microsoft.Office.Interop.Excel.Worksheet
        Try

            objApp.Visible = False
            objBook = objApp.Workbooks.Open(excel_go)
            objSheets = objBook.Sheets("DLC22")

            ' The whole template is read into memory. Every edit after this works on strings, and
            ' nothing is written until a row is complete.
            inputpj = IO.File.ReadAllText(pj_go)
            ' CALCULATION
            para_group = inputpj
            para_name = "CALCULATION"
            para_value = "10"
            ' CALCULATION is set once for all runs, searching from position 1. It comes before the
            ' model changes below, so every row inherits it.
            dlc_p.process_replace_para(para_group, para_name, para_value, 1)

            '####################################################################################################################################################################
            ' DLC 16: NTM
            ' EWM
            ' STM
            ' MTM
            ' ETM
            '####################################################################################################################################################################
            ' WINDMODEL 
            ' change WINDMODEL to 3
            dlc_p.process_wind_model(para_group, 3)

            ' WAVEMODEL
            dlc_p.process_wave_model(para_group, 0)

            ' CURRENTMODEL
            dlc_p.process_current_model(para_group)

            ' TIDE update for DLC-2, need input
            dlc_p.process_tide_model(para_group)

            ' inputpj now holds the template with the shared edits applied. Each row starts again
            ' from this base, so the values set for one row never carry into the next.
            inputpj = para_group
            ' Data rows start at row 15. Rows above it hold fixed settings, which are read by
            ' absolute address in the fault branches.
            i = 15
            ' run_name is seeded with a non-empty placeholder only so the While test passes on the
            ' first pass. The real value is read at the top of the loop.
            run_name = "run_name"
            Do While run_name <> ""

                ' Column 3 names the run. An empty cell gives Nothing, which VB compares as equal
                ' to "", so the first blank row ends the loop. Any filled rows below a gap are
                ' never processed.
                run_name = objBook.Sheets("DLC22").cells(i, 3).value
                para_group = inputpj

                If run_name <> "" Then

                    '###############################################################################################################################################
                    '# MSTART WINDSEL
                    ' UBAR
                    para_name = "UBAR"
                    ' Each value is written with its section header's IndexOf as the start
                    ' position, so a name that also appears in other sections is looked for only
                    ' from the WINDSEL header onward.
                    para_value = objBook.Sheets("DLC22").cells(i, 4).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WINDSEL"))

                    ' TI_U
                    para_name = "TI"
                    ' Columns 6 to 8 hold turbulence as percentages, and dividing by 100 gives the
                    ' fraction. For example, 12 becomes 0.12.
                    para_value = objBook.Sheets("DLC22").cells(i, 6).value / 100
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WINDSEL"))

                    ' TI_V
                    para_name = "TI_V"
                    para_value = objBook.Sheets("DLC22").cells(i, 7).value / 100
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WINDSEL"))

                    ' TI_W
                    para_name = "TI_W"
                    para_value = objBook.Sheets("DLC22").cells(i, 8).value / 100
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WINDSEL"))

                    ' FLINC
                    para_name = "FLINC"
                    ' The factor scales degrees to radians, as the comment at the DIRRATE line
                    ' shows. For example, an 8° inflow angle gives about 0.1396.
                    para_value = objBook.Sheets("DLC22").cells(i, 9).value * 0.01745327777777778
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WINDSEL"))

                    ' WINDF
                    para_name = "WINDF"
                    ' The wind file path is built from the wind folder, a fixed DLC16 subfolder,
                    ' the UBAR value from column 4 and the file name from column 10. For example,
                    ' wind_go "D:\w", UBAR 11 and name "s1" give
                    ' D:\w\DLC16(21_22_24_51)\11\s1.wnd.
                    para_value = wind_go & "\DLC16(21_22_24_51)\" & objBook.Sheets("DLC22").cells(i, 4).value & "\" & objBook.Sheets("DLC22").cells(i, 10).value & ".wnd"
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WINDSEL"))

                    ' # MSTART WINDV
                    ' WSHEAR
                    para_name = "WSHEAR"
                    para_value = objBook.Sheets("DLC22").cells(i, 11).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WINDV"))

                    '###############################################################################################################################################
                    ' # MSTART WAVE
                    ' IDUM
                    para_name = "IDUM"
                    para_value = objBook.Sheets("DLC22").cells(i, 12).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WAVE"))

                    ' HS
                    para_name = "HS"
                    para_value = objBook.Sheets("DLC22").cells(i, 13).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WAVE"))

                    ' TP
                    para_name = "TP"
                    para_value = objBook.Sheets("DLC22").cells(i, 14).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WAVE"))

                    ' GAMMA
                    para_name = "GAMMA"
                    para_value = objBook.Sheets("DLC22").cells(i, 15).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WAVE"))

                    '###############################################################################################################################################
                    ' MSTART CURRENT #
                    ' # ICRRW
                    para_name = "ICURRW"
                    ' The current switches ICURRW and ICURRN are set to 1 for every row. Only
                    ' their magnitudes come from the sheet.
                    para_value = "1"
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART CURRENT"))

                    ' NSVEL
                    para_name = "NSVEL"
                    para_value = objBook.Sheets("DLC22").cells(i, 16).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART CURRENT"))

                    ' NSDEPTH
                    para_name = "NSDEPTH"
                    ' NSDEPTH is read from the fixed cell at row 10, column 13, not from row i, so
                    ' every run gets the same depth.
                    para_value = objBook.Sheets("DLC22").cells(10, 13).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART CURRENT"))

                    ' ICURRN 
                    para_name = "ICURRN"
                    para_value = "1"
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART CURRENT"))

                    ' NSCURRN
                    para_name = "NSCURRN"
                    para_value = objBook.Sheets("DLC22").cells(i, 17).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART CURRENT"))

                    '###############################################################################################################################################
                    ' TIDE   
                    para_name = "TIDE"
                    para_value = objBook.Sheets("DLC22").cells(i, 18).value
                    ' The tide is applied through its own routine rather than through
                    ' process_replace_para, and no section start is passed.
                    dlc_p.process_tide_update(para_group, para_name, para_value)

                    '###############################################################################################################################################
                    ' MSTART WINDSEL, WAVE, and CURRENT
                    ' wind misalignment wdir for single fault, usually from positive outmost to negative outmost
                    para_name = "WDIR"
                    ' WDIR, MUW, MUCW and MUCN are all converted from degrees to radians with the
                    ' same factor. They go into the WINDSEL, WAVE and CURRENT sections, each found
                    ' by its own header.
                    para_value = objBook.Sheets("DLC22").cells(i, 20).value * 0.01745327777777778
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WINDSEL"))

                    ' wave divation angle for multiple fault from positive outmost to negative outmost
                    para_name = "MUW"
                    para_value = objBook.Sheets("DLC22").cells(i, 21).value * 0.01745327777777778
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WAVE"))

                    ' current misalignment cdir for single fault usually 0, and for multi-errors from posotive outmost 
                    para_name = "MUCW"
                    para_value = objBook.Sheets("DLC22").cells(i, 22).value * 0.01745327777777778
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART CURRENT"))

                    ' current misalignment cdir for multiple fault from posotive outmost 
                    para_name = "MUCN"
                    para_value = objBook.Sheets("DLC22").cells(i, 23).value * 0.01745327777777778
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART CURRENT"))


                    ' OUT_STRING for different faulty ultimate load
                    para_name = "OUTSTR"
                    ' OUTSTR and ENDT both go into the SIMCON section. Column 24 is read again in
                    ' branch "d" and handed to process_supervisor_on.
                    para_value = objBook.Sheets("DLC22").cells(i, 24).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART SIMCON"))

                    ' ENDTIME
                    para_name = "ENDT"
                    para_value = objBook.Sheets("DLC22").cells(i, 26).value
                    dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART SIMCON"))

                    '##################################################################################################################################################
                    If objBook.Sheets("DLC22").cells(i, 27).value = "a" Then ' c.504
                        para_name = "TIMER1::Threshold"
                        ' In case "a", column 25 sets the timer threshold. The timer output and
                        ' the generator overspeed threshold and output are fixed strings that are
                        ' the same for every "a" row.
                        para_value = objBook.Sheets("DLC22").cells(i, 25).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("Subcomponent parameters"))

                        ' Timer1 Output
                        para_name = "TIMER1::Output"
                        para_value = "StopCommand=60"
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("Subcomponent parameters"))

                        ' Gen over speed
                        para_name = "GEN_OVRSPD::Threshold"
                        para_value = "1920"
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("Subcomponent parameters"))

                        para_name = "GEN_OVRSPD::Output"
                        para_value = "StopCommand=10"
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("Subcomponent parameters"))
                        '##################################################################################################################################################
                    ElseIf objBook.Sheets("DLC22").cells(i, 27).value = "b" Then '   c.524 fault
                        ' pitch spseizure MSTART SPSEIZUR
                        dlc_p.process_pitch_spseizure(para_group)


                        ' FAILTIME
                        para_name = "FAILTIME"
                        para_value = objBook.Sheets("DLC22").cells(i, 25).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART PITCHFAIL"))

                        ' fault time = pitch time +0.5s
                        para_name = "TIMER1::Threshold"
                        ' The stop timer is set 0.5 s after the pitch failure time. For example, a
                        ' FAILTIME of 30 gives a TIMER1 threshold of 30.5.
                        para_value = objBook.Sheets("DLC22").cells(i, 25).value + 0.5
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("Subcomponent parameters"))

                        ' Timer1 Output
                        para_name = "TIMER1::Output"
                        para_value = "StopCommand=10"
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("Subcomponent parameters"))
                        '##################################################################################################################################################
                    ElseIf objBook.Sheets("DLC22").cells(i, 27).value = "c" Then ' loss of grid loss load for UD direction 504
                        ' Timer1 Threshold = Loss Load Fault 
                        para_name = "DIRRATE"
                        ' In case "c", column 28 is read as a direction rate in degrees and
                        ' converted to radians. For example, 2 becomes about 0.0349.
                        para_value = objBook.Sheets("DLC22").cells(i, 28).value * 0.01745327777777778  ' / 180 * 3.1415926
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART WINDSEL"))

                        para_name = "TIMER1::Threshold"
                        ' Case "c" uses column 25 for the timer threshold directly, with no 0.5 s
                        ' offset.
                        para_value = objBook.Sheets("DLC22").cells(i, 25).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("Subcomponent parameters"))

                        ' Timer1 Output
                        para_name = "TIMER1::Output"
                        para_value = "StopCommand=50"
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("Subcomponent parameters"))
                        '######################################################################################################################################################
                    ElseIf objBook.Sheets("DLC22").cells(i, 27).value = "d" Then ' On/Off Drivetrain Damper - Loss Load 505
                        ' Driver drivetrain 
                        ' SLIPCLUTCH
                        para_name = "SLIPCLUTCH"
                        para_value = "1"
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART DTRAIN"))

                        ' SLIPCLUTCHFRICTION
                        para_name = "SLIPCLUTCHFRICTION"
                        ' In case "d", the drivetrain clutch values and the SIMCON settings are
                        ' read from fixed cells in rows 3 to 8. Most are in column 18, but TLOGBUF
                        ' comes from column 20. These values are the same for every "d" row,
                        ' unlike the per-row values above.
                        para_value = objBook.Sheets("DLC22").Cells(3, 18).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART DTRAIN"))

                        ' SLIPCLUTCHSTICTION
                        para_name = "SLIPCLUTCHSTICTION"
                        para_value = objBook.Sheets("DLC22").Cells(4, 18).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART DTRAIN"))


                        ' Generator stopping supervisor off
                        para_name = "OPSTP"
                        para_value = objBook.Sheets("DLC22").Cells(5, 18).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART SIMCON"))

                        ' time log buffer
                        para_name = "TLOGBUF"
                        para_value = objBook.Sheets("DLC22").Cells(6, 20).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART SIMCON"))

                        ' min step size
                        para_name = "MINSTP"
                        para_value = objBook.Sheets("DLC22").Cells(7, 18).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART SIMCON"))

                        ' max step size
                        para_name = "MAXSTP"
                        para_value = objBook.Sheets("DLC22").Cells(8, 18).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART SIMCON"))
                        '########################################################################################################################################################
                        ' short circuit - Generator short circuit 504

                        ' short circuit
                        para_name = "SHORTCIRC"
                        para_value = "1"
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART GENFAIL"))

                        ' short circuit time
                        para_name = "SCFAILTIME"
                        ' The short-circuit time comes from column 25, the same column the other
                        ' branches use for the timer threshold.
                        para_value = objBook.Sheets("DLC22").cells(i, 25).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART GENFAIL"))

                        para_name = "GENSCFILE"
                        ' The file name from column 28 is wrapped in single quotes. For example,
                        ' gen.txt is written as 'gen.txt'.
                        para_value = "'" & objBook.Sheets("DLC22").cells(i, 28).value & "'"
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("MSTART GENFAIL"))

                        ' WspSimAvg (-)
                        ' Variable speed [m/s]
                        para_name = "WspSimAvg::Constant"
                        ' UBAR from column 4 is written again here as the WspSimAvg constant in
                        ' the subcomponent section.
                        para_value = objBook.Sheets("DLC22").cells(i, 4).value
                        dlc_p.process_replace_para(para_group, para_name, para_value, para_group.IndexOf("Subcomponent parameters"))

                        ' OUT_STRING
                        para_value = objBook.Sheets("DLC22").cells(i, 24).value
                        ' process_supervisor_on receives the column 24 output string that was
                        ' already written as OUTSTR above.
                        dlc_p.process_supervisor_on(para_group, para_value)
                    End If

                    '############################################################################################################################################################
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC22\" & run_name)
                    ' The file is named after the run with a .$PJ extension. WriteAllText
                    ' overwrites an existing file, so two rows with the same run name leave only
                    ' the later row's output.
                    System.IO.File.WriteAllText(out_go & "\run\DLC22\" & run_name & "\" & run_name & ".$PJ", para_group)

                End If

                ' The row counter moves on even for the empty row that ends the loop. Nothing
                ' reads i after the loop ends.
                i = i + 1
            Loop


        Finally
            ' Alerts are turned off before Quit so Excel does not stop to ask about the open
            ' workbook. The workbook was opened but never saved.
            objApp.DisplayAlerts = False
            objApp.Quit()
            ' This releases the runtime's reference to the Excel application. Clearing the
            ' variables and calling GC.Collect then leaves the other COM wrappers, such as those
            ' for workbooks and cells, free to be collected.
            Runtime.InteropServices.Marshal.ReleaseComObject(objApp)
            objApp = Nothing
            objBook = Nothing
            objSheets = Nothing

            GC.Collect()
            ' The culture is restored last, after Excel is closed, so it is reset on both normal
            ' exit and an exception.
            System.Threading.Thread.CurrentThread.CurrentCulture = saveculture
        End Try
    End Sub

End Module
