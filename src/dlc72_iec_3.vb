' Generates one pair of simulation input files per row of the "DLC72" worksheet. A project text
' file and a companion .IN file are read once and given fixed calculation, wind, wave, current and
' tide settings, and the result becomes the template for every run. For each row from 15 down to
' the first blank run name in column C, the code copies the templates and substitutes that row's
' values by key, section by section. It then writes both files into a folder named after the run.
' Excel is opened hidden and always shut down in Finally.
Imports Excel = Microsoft.Office.Interop.Excel

Module dlc72_iec_3
    Public Sub process_dlc72_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim pj_text, in_text As String
        Dim in_go As String
        Dim old_culture As Globalization.CultureInfo
        ' The caller's culture is saved here and restored in Finally, so switching to en-US only
        ' lasts for this call.
        old_culture = Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, numbers turned into text when assigned to the String variables below use a
        ' dot as the decimal separator, e.g. 0.16 rather than 0,16.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")


        Dim pj_run, in_run, run_name, wind_model, pr, de As String
        Dim i As Integer

        Dim oExcel As Excel.Application

        oExcel = CreateObject("Excel.Application")
        Try
            oExcel.Visible = False
            Dim oBooks As Excel.Workbook
            Dim osheet As Excel.Worksheet
            oBooks = oExcel.Workbooks.Open(excel_go)
            osheet = oBooks.Sheets("DLC72")

            pj_text = System.IO.File.ReadAllText(pj_go)
            pj_run = pj_text

            ' Drops the last three characters of the project path and appends "IN", e.g.
            ' "C:\m\model.$PJ" becomes "C:\m\model.IN", so the .IN file must sit beside the
            ' project file with the same base name.
            in_go = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_text = System.IO.File.ReadAllText(in_go)
            in_run = in_text



            '''''''''''''''''''''''''OUT of Para'''''''''''''''''''''
            pr = "CALCULATION"
            de = "14"
            ' Both files receive the same calculation code 14, the project file under key
            ' CALCULATION and the .IN file under CALCN.
            process_replace_para(pj_run, pr, de, 1)
            process_calculation_type(pj_run, de)

            pr = "CALCN"
            de = "14"
            process_replace_para(in_run, pr, de, 1)
            process_calculation_type(in_run, de)


            ' wind_model is a String, so the integer 3 is stored as the text "3".
            wind_model = 3
            process_wind_model(pj_run, wind_model)
            process_wind_model_in(in_run, wind_model)

            process_wave_model(pj_run, 0)
            process_wave_model_in(in_run, 0)

            process_current_model(pj_run)
            process_current_model_in(in_run)

            process_tide_model(pj_run)
            process_tide_model_in(in_run)

            ' The once-edited texts become the templates, so each row below starts from the same
            ' clean copy and no row's edits leak into the next.
            pj_text = pj_run
            in_text = in_run


            '''''''''''''''''''''''''OUT of Para'''''''''''''''''''''
            i = 15
            run_name = "run_name"

            ' run_name is primed with a non-empty value so the loop body runs at least once. An
            ' empty cell yields Nothing, which VB compares equal to "", so the first blank column
            ' C row ends the loop.
            Do While run_name <> ""
                run_name = oBooks.Sheets("DLC72").cells(i, 3).value

                pj_run = pj_text
                in_run = in_text
                ' process_run_name runs even for the terminating blank row, but nothing is written
                ' for that row because of the If below.
                process_run_name(pj_run, run_name)
                process_run_name(in_run, run_name)

                If run_name <> "" Then

                    pr = "UBAR"
                    de = oBooks.Sheets("DLC72").cells(i, 4).value
                    ' Each substitution receives the index of its section marker in the current
                    ' text. If the marker is missing, IndexOf returns -1.
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WINDSEL"))

                    pr = "TI"
                    ' The sheet gives a percentage, e.g. 16 becomes 0.16.
                    de = oBooks.Sheets("DLC72").cells(i, 6).value / 100
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WINDSEL"))

                    pr = "TI_V"
                    de = oBooks.Sheets("DLC72").cells(i, 7).value / 100
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WINDSEL"))

                    pr = "TI_W"
                    de = oBooks.Sheets("DLC72").cells(i, 8).value / 100
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WINDSEL"))

                    pr = "FLINC"
                    ' The cell value is multiplied by a fixed factor before substitution. WDIR and
                    ' MUW below use the same factor.
                    de = oBooks.Sheets("DLC72").cells(i, 9).value * 0.01745327777777778
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WINDSEL"))

                    pr = "WINDF"
                    ' Column D feeds both the speed key and a folder level, e.g. wind_go "D:\w", D
                    ' = 10, J = s1 gives "D:\w\DLC12(13_72)\10\s1.wnd".
                    de = wind_go + "\DLC12(13_72)\" & oBooks.Sheets("DLC72").cells(i, 4).value & "\" & oBooks.Sheets("DLC72").cells(i, 10).value & ".wnd"
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WINDSEL"))


                    pr = "WSHEAR"
                    de = oBooks.Sheets("DLC72").cells(i, 11).value
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WINDV"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WINDV"))

                    pr = "IDUM"
                    de = oBooks.Sheets("DLC72").cells(i, 12).value
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WAVE"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WAVE"))

                    pr = "HS"
                    de = oBooks.Sheets("DLC72").cells(i, 13).value
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WAVE"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WAVE"))

                    pr = "TP"
                    de = oBooks.Sheets("DLC72").cells(i, 14).value
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WAVE"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WAVE"))

                    pr = "GAMMA"
                    de = oBooks.Sheets("DLC72").cells(i, 15).value
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WAVE"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WAVE"))

                    pr = "TIDE"
                    de = oBooks.Sheets("DLC72").cells(i, 16).value
                    ' TIDE goes through dedicated routines for each file type rather than the
                    ' section-indexed replacement.
                    process_tide_update(pj_run, pr, de)
                    process_tide_update_in(in_run, pr, de)


                    pr = "WDIR"
                    de = oBooks.Sheets("DLC72").cells(i, 18).value * 0.01745327777777778
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WINDSEL"))

                    pr = "MUW"
                    de = oBooks.Sheets("DLC72").cells(i, 19).value * 0.01745327777777778
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART WAVE"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART WAVE"))


                    pr = "OUTSTR"
                    de = oBooks.Sheets("DLC72").cells(i, 20).value
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART SIMCON"))

                    pr = "ENDT"
                    de = oBooks.Sheets("DLC72").cells(i, 21).value
                    process_replace_para(pj_run, pr, de, pj_run.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_run, pr, de, in_run.IndexOf("MSTART SIMCON"))


                    ' PATH and RUNNAME are set only in the .IN file, searched from position 1.
                    process_replace_para(in_run, "PATH", out_go + "\run\DLC72\" + run_name, 1)
                    process_replace_para(in_run, "RUNNAME", run_name, 1)

                    ' CreateDirectory does nothing if the folder exists. The two writes then
                    ' overwrite any earlier files of the same run.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC72\" + run_name)
                    ' The project file takes the run name, e.g. run "r1" gives
                    ' out_go\run\DLC72\r1\r1.$PJ, while the companion is always named dtbladed.IN.
                    System.IO.File.WriteAllText(out_go + "\run\DLC72\" + run_name + "\" + run_name + ".$PJ", pj_run)
                    System.IO.File.WriteAllText(out_go + "\run\DLC72\" + run_name + "\dtbladed.IN", in_run)

                End If
                i = i + 1
            Loop

        Finally
            ' Suppressing alerts lets Quit close Excel without prompting about the open workbook.
            oExcel.DisplayAlerts = False
            oExcel.Quit()
            ' Releasing the COM reference and forcing a collection allows the hidden Excel process
            ' to exit after Quit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            GC.Collect()
            Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub
End Module
