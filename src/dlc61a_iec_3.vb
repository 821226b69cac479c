' Generates one pair of simulation input files for each row of the DLC61a worksheet in an Excel
' workbook. A project text and its companion IN text are read once, set to calculation 14 and to
' fixed wind, wave, current and tide model settings by the shared process_* helpers, and then kept
' as templates. Each worksheet row from row 15 down, until the run-name cell in column C is empty,
' fills a fresh copy of both templates with that row's wind, wave, current, tide, direction and
' simulation values. The two filled texts are written into a per-run folder under the output
' directory, and the hidden Excel instance is shut down and the thread culture restored whether or
' not an error occurs.
Imports Microsoft.Office.Interop

Module dlc61a_iec_3
    ''' <summary>
    ''' pj_go is the project file path, and its IN companion is found by replacing the last three
    ''' characters; excel_go is the workbook, wind_go is the root of the wind files named in WINDF,
    ''' and out_go is the root under which the run folders are created.
    ''' </summary>
    Public Sub process_dlc61a_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        Dim dtblade_pj As String
        Dim dtblade_in As String

        '==================================
        '== set culture information
        Dim old_culture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Forces en-US so that Double results below, such as the /100 and angle scaling, become
        ' strings with a period as the decimal separator when stored in the String para_value, and
        ' so that sheet values convert the same way on any machine; the previous culture is saved
        ' just above and put back in the Finally block.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        '==================================

        Dim run_name As String

        Dim sr1 As String
        Dim sr2 As String

        '=========================================
        '== start excel process
        Dim app_ex As Excel.Application
        Dim my_book1 As Excel.Workbook
        Dim my_sheet1 As Excel.Worksheet

        ' CreateObject starts a separate Excel instance through late-bound COM; it stays hidden
        ' and is quit in the Finally block, so an exception inside the Try still shuts it down.
        app_ex = CreateObject("Excel.Application")
        Try
            app_ex.Visible = False
            '== open excel file
            my_book1 = app_ex.Workbooks.Open(excel_go)
            ' The workbook must contain a sheet named exactly DLC61a; if it does not, the Sheets
            ' lookup throws and control goes straight to cleanup.
            my_sheet1 = my_book1.Sheets("DLC61a")
            '== end excel process
            '==========================================

            '=============================================
            '== process pj file
            dtblade_pj = System.IO.File.ReadAllText(pj_go)
            sr1 = dtblade_pj
            ' Drops the three-character extension and appends IN, so "C:\case\model.$PJ" becomes
            ' "C:\case\model.IN"; that file must exist beside the project file or ReadAllText
            ' throws.
            dtblade_in = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            dtblade_in = System.IO.File.ReadAllText(dtblade_in)
            sr2 = dtblade_in


            '== change dtblade file to "Standard" case
            Dim para_name As String
            Dim para_value As String
            para_name = "CALCULATION"
            para_value = "14"
            ' Position 1 is passed here, unlike the per-run values below, which pass a section
            ' header's offset; process_calculation_type is then given the same value 14 for the
            ' project text.
            process_replace_para(sr1, para_name, para_value, 1)
            process_calculation_type(sr1, para_value)


            '== change input settings to "Standard" case
            para_name = "CALCN"
            para_value = "14"
            ' The IN text uses the key CALCN rather than CALCULATION but receives the same value.
            process_replace_para(sr2, para_name, para_value, 1)
            process_calculation_type(sr2, para_value)

            '== process wind type
            Dim wind_type As String
            ' The Integer 3 is stored as the String "3", and that is the form the wind helpers
            ' receive; the wave helpers get 1 for both texts.
            wind_type = 3
            process_wind_model(sr1, wind_type)
            process_wave_model(sr1, 1)

            '== process current
            process_current_model(sr1)
            '== process tide
            process_tide_model(sr1)

            '== process wind type
            process_wind_model_in(sr2, wind_type)
            process_wave_model_in(sr2, 1)

            '== process current
            process_current_model_in(sr2)
            '== process tide
            process_tide_model_in(sr2)

            ' The prepared texts become templates: every run starts from these copies, so per-run
            ' replacements never carry over from one row into the next.
            dtblade_pj = sr1
            dtblade_in = sr2
            '== end process pj files
            '====================================================


            Dim run_stp As Integer

            '==========================================================
            '== loop for each 'run_name'
            run_stp = 15
            ' Seeded with a non-empty placeholder so the loop body runs at least once; data rows
            ' start at row 15, held in run_stp.
            run_name = "run_name"
            ' The name is read inside the body, so one extra pass runs for the first empty row: an
            ' empty cell yields Nothing, which VB compares as equal to "", so that pass writes
            ' nothing and the condition then ends the loop.
            Do While run_name <> ""

                '== read 'run_name'
                run_name = my_book1.Sheets("DLC61a").cells(run_stp, 3).value

                ' Restores clean copies of the templates before any replacement for this row.
                sr1 = dtblade_pj
                sr2 = dtblade_in

                '== process pj file
                process_run_name(sr1, run_name)

                '== process run_name
                process_run_name(sr2, run_name)

                ' Only rows with a run name produce files; the pass for the terminating empty row
                ' does the copy and the process_run_name calls but skips everything else.
                If run_name <> "" Then

                    '================================================
                    '== begin wind model

                    '== UBAR -> wind speed at hub height
                    para_name = "UBAR"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 4).value
                    ' Each value is passed with the offset of its block header, and that offset is
                    ' recomputed on every call because each replacement can change the text's
                    ' length and shift later positions; the offsets are looked up separately in
                    ' sr1 and sr2 because the two texts differ.
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WINDSEL"))

                    '== TI -> turbulence intensity
                    '== need to get wind fluctuation
                    para_name = "TI"
                    ' Columns F to H hold percentages: a cell of 12 becomes 0.12, written as
                    ' "0.12" under the en-US culture.
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 6).value / 100
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WINDSEL"))

                    '== TI_V
                    para_name = "TI_V"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 7).value / 100
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WINDSEL"))

                    '== TI_W
                    para_name = "TI_W"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 8).value / 100
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WINDSEL"))

                    '== FLINC
                    para_name = "FLINC"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 9).value * 0.01745327777777778
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WINDSEL"))

                    '== WINDF -> wind file
                    para_name = "WINDF"
                    ' Wind files are grouped by the hub-height speed from column D; with wind_go
                    ' "D:\wind", D = 50 and J = "s1", the value is "D:\wind\DLC61(62)\50\s1.wnd".
                    para_value = wind_go + "\DLC61(62)\" & my_book1.Sheets("DLC61a").cells(run_stp, 4).value & "\" & my_book1.Sheets("DLC61a").cells(run_stp, 10).value & ".wnd"
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WINDSEL"))

                    '== SHEAR -> shearing ?
                    para_name = "WSHEAR"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 11).value
                    ' WSHEAR is located from the WINDV block, not from WINDSEL.
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WINDV"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WINDV"))

                    '== IDUM -> random seed
                    para_name = "IDUM"
                    ' IDUM and the other wave values are taken from columns L to R of the run row
                    ' and placed relative to the WAVE block header.
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 12).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WAVE"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WAVE"))

                    '== HS -> significant wave height
                    para_name = "HS"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 13).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WAVE"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WAVE"))

                    '== TP -> peak period
                    para_name = "TP"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 14).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WAVE"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WAVE"))

                    '== GAMMA
                    para_name = "GAMMA"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 15).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WAVE"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WAVE"))

                    '== HC -> crest height
                    para_name = "HC"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 16).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WAVE"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WAVE"))

                    '== TNW -> storm duration (TNW = 12*60*60)
                    para_name = "TNW"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 17).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WAVE"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WAVE"))

                    '== TC -> transition duration 0.6*TNW
                    para_name = "TC"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 18).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WAVE"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WAVE"))
                    '== end wind model      
                    '========================================================

                    '================================================
                    '== begin current model

                    '== 'ICURRW'
                    para_name = "ICURRW"
                    ' The switches ICURRW, ICURRS and ICURRN are set to 1 for every run, and their
                    ' matching values come from columns S, T and U.
                    para_value = "1"
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))

                    '== 'NSVEL'
                    para_name = "NSVEL"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 19).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))


                    '== 'NSDEPTH'
                    para_name = "NSDEPTH"
                    ' NSDEPTH comes from the fixed cell M10, not from the run row, so every run
                    ' receives the same value.
                    para_value = my_book1.Sheets("DLC61a").cells(10, 13).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))

                    '== 'ICURRS'
                    para_name = "ICURRS"
                    para_value = "1"
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))

                    '== 'US0Z0'
                    para_name = "US0Z0"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 20).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))

                    '== 'ICURRN'
                    para_name = "ICURRN"
                    para_value = "1"
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))

                    '== 'NSCURRN'
                    para_name = "NSCURRN"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 21).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))

                    '== end current model
                    '========================================================

                    '================================================
                    '== begin tide model

                    '== TIDE
                    para_name = "TIDE"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 22).value
                    ' Tide goes through dedicated helpers for each text instead of
                    ' process_replace_para, using the value from column V.
                    process_tide_update(sr1, para_name, para_value)
                    process_tide_update_in(sr2, para_name, para_value)

                    '== end tide model
                    '========================================================

                    '================================================
                    '== begin misalignment model

                    '== WDIR ->  wind vector direction
                    para_name = "WDIR"
                    ' Directions for wind, wave and the three current components come from columns
                    ' X to AB and share one scaling constant; each value goes into its own model's
                    ' block, so WDIR goes to WINDSEL and MUCW, MUCS and MUCN go to CURRENT.
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 24).value * 0.01745327777777778
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WINDSEL"))

                    '== MUW ->  wave direction angle
                    para_name = "MUW"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 25).value * 0.01745327777777778
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART WAVE"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART WAVE"))

                    '== MUCW ->  current direction angle
                    para_name = "MUCW"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 26).value * 0.01745327777777778
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))

                    '== MUCS ->  current direction angle
                    para_name = "MUCS"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 27).value * 0.01745327777777778
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))

                    '== MUCN ->  current direction angle
                    para_name = "MUCN"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 28).value * 0.01745327777777778
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART CURRENT"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART CURRENT"))

                    '== end misalignment model
                    '================================================

                    '== 'OUTSTR'
                    para_name = "OUTSTR"
                    ' The output setting and end time come from columns AC and AD and are placed
                    ' relative to the SIMCON block.
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 29).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART SIMCON"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART SIMCON"))

                    '== 'ENDT'
                    para_name = "ENDT"
                    para_value = my_book1.Sheets("DLC61a").cells(run_stp, 30).value
                    process_replace_para(sr1, para_name, para_value, sr1.IndexOf("MSTART SIMCON"))
                    process_replace_para(sr2, para_name, para_value, sr2.IndexOf("MSTART SIMCON"))

                    '== set path and runname to proper position
                    process_replace_para(sr2, "PATH", out_go + "\run\DLC61a\" + run_name, 1)
                    process_replace_para(sr2, "RUNNAME", run_name, 1)

                    '== create needed folders
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC61a\" + run_name)

                    '== write 'PJ' file
                    System.IO.File.WriteAllText(out_go + "\run\DLC61a\" + run_name + "\" + run_name + ".$PJ", sr1)

                    '== write 'IN' file
                    System.IO.File.WriteAllText(out_go + "\run\DLC61a\" + run_name + "\dtbladed.IN", sr2)

                End If

                ' Moves to the next worksheet row for the next pass.
                run_stp = run_stp + 1
            Loop
        Finally
            '== end loop for each 'run_name'     
            '============================================================

            '== release memory
            app_ex.DisplayAlerts = False
            ' DisplayAlerts is turned off first so Quit cannot stop on a prompt; nothing in this
            ' routine saves the workbook, so the source sheet is left as it was.
            app_ex.Quit()
            ' Releasing the COM reference and forcing a collection lets the Excel process exit
            ' instead of lingering while .NET still holds its wrapper.
            Runtime.InteropServices.Marshal.ReleaseComObject(app_ex)
            GC.Collect()

            ' Puts the caller's culture back even when an exception ended the loop early, so later
            ' code on this thread formats numbers as before.
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try

    End Sub

End Module
