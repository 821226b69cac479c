' Builds one run folder per spreadsheet row from the DLC16a sheet of an Excel workbook. A project
' text file and its matching .IN file are read once, given fixed calculation, wind, wave, current
' and tide settings, and kept as baseline templates. For each row from 15 down, fresh copies of
' both templates receive that row's values under keyed parameters, each key searched from the
' start of its MSTART section. The two edited texts are then written under out_go\run\DLC16a\<run
' name>. The Finally block shuts Excel down and restores the thread culture even if the loop
' throws.
Imports Excel = Microsoft.Office.Interop.Excel
Module dlc16a_iec_3
    Public Sub process_dlc16a_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        ' Saved so the Finally block can put the caller's culture back.
        Dim culture As System.Globalization.CultureInfo
        culture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Under en-US, the implicit number-to-string conversions below, such as the divided
        ' turbulence values, use a period as the decimal separator whatever the machine locale.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim pj_str As String
        Dim in_str As String
        Dim in_name As String

        Dim pj_str1 As String
        Dim in_str1 As String
        Dim col_get As String
        Dim col_put As String
        Dim run_name As String
        Dim model_wind As String
        Dim ind_s As Integer

        ' Created before the Try, so this instance is the one the Finally block quits and
        ' releases.
        Dim xlApp As Excel.Application = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            ' The workbook is only read here; nothing below saves it, and alerts are switched off
            ' before Quit.
            Dim xlBook As Excel.Workbook = xlApp.Workbooks.Open(excel_go)
            Dim xlsheet As Excel.Worksheet = xlBook.Sheets("DLC16a")

            pj_str = IO.File.ReadAllText(pj_go)
            pj_str1 = pj_str

            ' Drops the last three characters of the project path and appends IN, so
            ' "C:\p\model.$PJ" becomes "C:\p\model.IN".
            in_name = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_str = IO.File.ReadAllText(in_name)
            in_str1 = in_str

            ' Calculation setup is applied once to the templates. The project text uses key
            ' CALCULATION and the .IN text uses CALCN, both set to 10 and searched from position
            ' 1.
            col_put = "CALCULATION"
            col_get = "10"
            Call process_replace_para(pj_str1, col_put, col_get, 1)
            Call process_calculation_type(pj_str1, col_get)
            col_put = "CALCN"
            col_get = "10"
            Call process_replace_para(in_str1, col_put, col_get, 1)
            Call process_calculation_type(in_str1, col_get)

            ' An integer literal assigned to a String, so model_wind holds "3".
            model_wind = 3

            Call process_wind_model(pj_str1, model_wind)
            Call process_wind_model_in(in_str1, model_wind)

            Call process_wave_model(pj_str1, 1)
            Call process_wave_model_in(in_str1, 1)

            Call process_current_model(pj_str1)
            Call process_current_model_in(in_str1)

            Call process_tide_model(pj_str1)
            Call process_tide_model_in(in_str1)

            ' The set-up texts become the baselines that every row starts from.
            pj_str = pj_str1
            in_str = in_str1

            ' Data rows begin at sheet row 15, and column 3 holds the run name.
            ind_s = 15

            ' A non-empty seed so the loop body runs at least once; the real name is read at the
            ' top of each pass.
            run_name = "run_name"
            ' The loop ends after the first row whose column-3 cell is empty. An empty cell yields
            ' Nothing, which VB string comparison treats as equal to "".
            Do While run_name <> ""
                run_name = xlBook.Sheets("DLC16a").cells(ind_s, 3).value
                ' Fresh copies of the baselines, so one row's replacements never carry into the
                ' next.
                pj_str1 = pj_str
                in_str1 = in_str
                ' Also runs on the final empty row, but those copies are discarded because nothing
                ' is written for it.
                Call process_run_name(pj_str1, run_name)
                Call process_run_name(in_str1, run_name)
                If run_name <> "" Then
                    'WRITE the file
                    col_put = "UBAR"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 4).value
                    ' Each key is searched from the index of its section header in that particular
                    ' string, so a key of the same name earlier in the file is not touched. The pj
                    ' and in texts each get their own index.
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WINDSEL"))

                    col_put = "TI"
                    ' Column 6 is in percent, so 12 becomes 0.12 before it is turned into text
                    ' under en-US.
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 6).value / 100
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WINDSEL"))

                    col_put = "TI_V"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 7).value / 100
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WINDSEL"))

                    col_put = "TI_W"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 8).value / 100
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WINDSEL"))

                    col_put = "FLINC"
                    ' Column 9 is multiplied by a fixed factor. WDIR, MUW, MUCW and MUCN below use
                    ' the same factor.
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 9).value * 0.01745327777777778
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WINDSEL"))

                    col_put = "WINDF"
                    ' With wind_go "D:\w", column 4 = 10 and column 10 = "s1", this gives
                    ' "D:\w\DLC16(21_22_24_51)\10\s1.wnd". The folder therefore depends on the
                    ' same column-4 value written as UBAR.
                    col_get = wind_go + "\DLC16(21_22_24_51)\" & xlBook.Sheets("DLC16a").cells(ind_s, 4).value & "\" & xlBook.Sheets("DLC16a").cells(ind_s, 10).value & ".wnd"
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WINDSEL"))

                    col_put = "WSHEAR"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 11).value
                    ' Shear is located from the MSTART WINDV header, not from WINDSEL.
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WINDV"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WINDV"))
                    ''''''''''''''''''WAVE
                    col_put = "IDUM"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 12).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WAVE"))

                    col_put = "HS"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 13).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WAVE"))

                    col_put = "TP"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 14).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WAVE"))

                    col_put = "GAMMA"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 15).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WAVE"))

                    col_put = "HC"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 16).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WAVE"))

                    col_put = "TNW"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 17).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WAVE"))
                    ''''''''''''''''''CURRENT 'per ogni corrente
                    col_put = "ICURRW"
                    ' Fixed at 1 for every row rather than read from the sheet; ICURRN below is
                    ' handled the same way.
                    col_get = "1"
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART CURRENT"))

                    col_put = "NSVEL"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 18).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART CURRENT"))

                    col_put = "NSDEPTH"
                    ' Read from the fixed cell at row 10, column 13, so every run gets the same
                    ' NSDEPTH.
                    col_get = xlBook.Sheets("DLC16a").cells(10, 13).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART CURRENT"))

                    'per ogni corrente
                    col_put = "ICURRN"
                    col_get = "1"
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART CURRENT"))

                    col_put = "NSCURRN"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 19).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART CURRENT"))
                    ''''''''''''''''''TIDE
                    col_put = "TIDE"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 20).value
                    ' Tide goes through its own update routines, one for each file type, rather
                    ' than through process_replace_para.
                    Call process_tide_update(pj_str1, col_put, col_get)
                    Call process_tide_update_in(in_str1, col_put, col_get)

                    col_put = "WDIR"
                    ' The direction angles are spread across sections: WDIR under WINDSEL, MUW
                    ' under WAVE, and MUCW and MUCN under CURRENT.
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 22).value * 0.01745327777777778
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WINDSEL"))

                    col_put = "MUW"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 23).value * 0.01745327777777778
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WAVE"))

                    col_put = "MUCW"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 24).value * 0.01745327777777778
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART CURRENT"))

                    col_put = "MUCN"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 25).value * 0.01745327777777778
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART CURRENT"))

                    col_put = "OUTSTR"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 26).value
                    ' OUTSTR and ENDT are located from MSTART SIMCON, while TC in between is
                    ' located from MSTART WAVE.
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART SIMCON"))

                    col_put = "TC"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 27).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART WAVE"))

                    col_put = "ENDT"
                    col_get = xlBook.Sheets("DLC16a").cells(ind_s, 28).value
                    Call process_replace_para(pj_str1, col_put, col_get, pj_str1.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_str1, col_put, col_get, in_str1.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are set only in the .IN text and searched from position 1.
                    ' PATH names the same folder created below, so each .IN file points at its own
                    ' run directory.
                    Call process_replace_para(in_str1, "PATH", out_go + "\run\DLC16a\" + run_name, 1)
                    Call process_replace_para(in_str1, "RUNNAME", run_name, 1)

                    ' CreateDirectory does not fail when the folder already exists, and
                    ' WriteAllText overwrites. Rerunning therefore replaces earlier output for the
                    ' same run name, and duplicate names in the sheet leave only the later row's
                    ' files.
                    IO.Directory.CreateDirectory(out_go + "\run\DLC16a\" + run_name)
                    IO.File.WriteAllText(out_go + "\run\DLC16a\" + run_name + "\" + run_name + ".$PJ", pj_str1)
                    ' The .IN output always has the fixed name dtbladed.IN, while the project file
                    ' is named after the run.
                    IO.File.WriteAllText(out_go + "\run\DLC16a\" + run_name + "\" + "dtbladed.IN", in_str1)
                End If

                ' Moves to the next sheet row. Termination depends entirely on reaching an empty
                ' column-3 cell.
                ind_s = ind_s + 1
            Loop

        Finally
            ' Turning alerts off keeps Quit from blocking on a prompt about the unsaved workbook.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' exit instead of lingering.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            System.GC.Collect()
            ' Restores the culture saved at entry, whether the loop finished normally or threw.
            System.Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Module
