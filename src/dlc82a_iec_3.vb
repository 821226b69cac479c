''' <summary>
''' Builds one pair of simulation input files for each row of the DLC82a sheet. It reads a .$PJ
''' project file and the .IN file beside it as templates, applies fixed calculation, wind, wave,
''' current and tide settings to both, then reads the sheet from row 15 downward. For each row it
''' starts again from the prepared templates, replaces values section by section through the dlc_p
''' helpers, and writes both texts into a folder named after the run under out_go. The project text
''' (x) and the .IN text (y) get the same edits in the same order. In the Finally block, Excel is
''' shut down and released and the thread culture is restored.
''' </summary>
Module dlc82a_iec_3

    Sub process_dlc82a_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim in_path, in_text As String

        ' The caller's culture is saved here so the Finally block can put it back.
        Dim old_culture As System.Globalization.CultureInfo = _
System.Threading.Thread.CurrentThread.CurrentCulture

        ' Under en-US, CStr on the computed doubles uses a period as the decimal separator on any
        ' machine, so 12/100 is written as "0.12" and never "0,12".
        System.Threading.Thread.CurrentThread.CurrentCulture = _
            New System.Globalization.CultureInfo("en-US")


        Dim pj_str, run_name, x, y, type_loa, para_value, wind_type As String
        Dim n As Integer

        Dim app As Microsoft.Office.Interop.Excel.Application
        ' CreateObject starts a separate Excel process, which keeps running unless the Finally
        ' block quits and releases it.
        app = CreateObject("Excel.Application")
        Try
            app.Visible = False
            Dim wb As Microsoft.Office.Interop.Excel.Workbook = app.Workbooks.Open(excel_go)
            ' Indexing a sheet name that does not exist throws, and the Finally block still closes
            ' Excel.
            Dim run_s As Microsoft.Office.Interop.Excel.Worksheet = wb.Sheets("DLC82a")
            pj_str = System.IO.File.ReadAllText(pj_go)
            x = pj_str

            'process outside file
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            in_text = System.IO.File.ReadAllText(in_path)
            y = in_text

            ' The project text uses the key CALCULATION and the .IN text uses CALCN; both are
            ' given "15", searched from position 1.
            type_loa = "CALCULATION"
            para_value = "15"

            dlc_p.process_replace_para(x, type_loa, para_value, 1)
            dlc_p.process_calculation_type(x, para_value)


            type_loa = "CALCN"
            para_value = "15"

            dlc_p.process_replace_para(y, type_loa, para_value, 1)
            dlc_p.process_calculation_type(y, para_value)

            ' The integer 3 is stored in a String variable as "3". The same wind model value and
            ' wave model 1 go to both the project helpers and their _in counterparts.
            wind_type = 3


            dlc_p.process_wind_model(x, wind_type)

            dlc_p.process_wave_model(x, 1)

            dlc_p.process_current_model(x)

            dlc_p.process_tide_model(x)

            dlc_p.process_wind_model_in(y, wind_type)

            dlc_p.process_wave_model_in(y, 1)

            dlc_p.process_current_model_in(y)

            dlc_p.process_tide_model_in(y)
            ' From here pj_str and in_text hold the edited templates that every run starts from.
            pj_str = x
            in_text = y
            ' Data rows start at row 15. run_name is seeded with a non-empty value so the While
            ' test passes on the first check.
            n = 15
            run_name = "run_name"


            Do While (run_name <> "")

                ' A blank cell in column C yields an empty run name, so that row writes nothing
                ' and the While test then ends the loop. Rows below the first blank are never
                ' read.
                run_name = wb.Sheets("DLC82a").cells(n, 3).value
                ' Each row starts again from the prepared templates, so no replacement from the
                ' previous row carries over.
                x = pj_str
                y = in_text
                dlc_p.process_run_name(x, run_name)
                dlc_p.process_run_name(y, run_name)

                If run_name <> "" Then

                    type_loa = "UBAR"
                    para_value = wb.Sheets("DLC82a").cells(n, 4).value

                    ' The section header position is computed again on every call from the current
                    ' text. If the header is absent, IndexOf returns -1 and that value is passed
                    ' on unchanged.
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WINDSEL"))

                    type_loa = "TI"
                    ' Columns F, G and H are divided by 100; a cell holding 12 gives "0.12".
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 6).value / 100)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WINDSEL"))
                    type_loa = "TI_V"
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 7).value / 100)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WINDSEL"))
                    type_loa = "TI_W"
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 8).value / 100)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WINDSEL"))
                    type_loa = "FLINC"
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 9).value * 0.01745327777777778)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WINDSEL"))

                    type_loa = "WINDF"
                    ' The folder level comes from column D, the same cell used for UBAR. With
                    ' wind_go "D:\w", D=25 and J="s1", the path is "D:\w\DLC63(71_82)\25\s1.wnd".
                    para_value = CStr(wind_go & "\DLC63(71_82)\" & wb.Sheets("DLC82a").cells(n, 4).value & "\" & wb.Sheets("DLC82a").cells(n, 10).value & ".wnd")
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WINDSEL"))


                    type_loa = "WSHEAR"
                    para_value = wb.Sheets("DLC82a").cells(n, 11).value
                    ' WSHEAR is searched from the MSTART WINDV header, not from WINDSEL like the
                    ' values above.
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WINDV"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WINDV"))

                    type_loa = "PARKAZIM"
                    ' PARKAZIM (column L) is searched from the MSTART PLOAD header.
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 12).value * 0.01745327777777778)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART PLOAD"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART PLOAD"))

                    type_loa = "IDUM"
                    para_value = wb.Sheets("DLC82a").cells(n, 13).value
                    ' Columns M through S (IDUM, HS, TP, GAMMA, HC, TNW, TC) are copied unscaled
                    ' and searched from the MSTART WAVE header.
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WAVE"))

                    type_loa = "HS"
                    para_value = wb.Sheets("DLC82a").cells(n, 14).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WAVE"))

                    type_loa = "TP"
                    para_value = wb.Sheets("DLC82a").cells(n, 15).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WAVE"))

                    type_loa = "GAMMA"
                    para_value = wb.Sheets("DLC82a").cells(n, 16).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WAVE"))

                    type_loa = "HC"
                    para_value = wb.Sheets("DLC82a").cells(n, 17).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WAVE"))

                    type_loa = "TNW"
                    para_value = wb.Sheets("DLC82a").cells(n, 18).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WAVE"))

                    type_loa = "TC"
                    para_value = wb.Sheets("DLC82a").cells(n, 19).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WAVE"))

                    type_loa = "ICURRW"
                    ' ICURRW, ICURRS and ICURRN are set to "1" for every row. Each is followed by
                    ' one value from the row: columns T, U and V.
                    para_value = "1"
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))

                    type_loa = "NSVEL"

                    para_value = wb.Sheets("DLC82a").cells(n, 20).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))

                    type_loa = "NSDEPTH"
                    ' NSDEPTH comes from the fixed cell at row 10, column 13, not from row n, so
                    ' every run gets the same depth.
                    para_value = wb.Sheets("DLC82a").cells(10, 13).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))

                    type_loa = "ICURRS"
                    para_value = "1"
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))

                    type_loa = "US0Z0"

                    para_value = wb.Sheets("DLC82a").cells(n, 21).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))

                    type_loa = "ICURRN"
                    para_value = "1"
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))

                    type_loa = "NSCURRN"

                    para_value = wb.Sheets("DLC82a").cells(n, 22).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))

                    type_loa = "TIDE"
                    para_value = wb.Sheets("DLC82a").cells(n, 23).value
                    ' TIDE (column W) goes through the dedicated tide update helpers, which take
                    ' no section position, and not through process_replace_para.
                    dlc_p.process_tide_update(x, type_loa, para_value)
                    dlc_p.process_tide_update_in(y, type_loa, para_value)
                    type_loa = "WDIR"
                    ' WDIR (column Y) belongs to the WINDSEL section. MUW (column Z) goes to the
                    ' WAVE section, and MUCW, MUCS and MUCN (columns AA to AC) go to the CURRENT
                    ' section.
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 25).value * 0.01745327777777778)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WINDSEL"))

                    type_loa = "MUW"
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 26).value * 0.01745327777777778)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART WAVE"))

                    type_loa = "MUCW"
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 27).value * 0.01745327777777778)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))
                    type_loa = "MUCS"
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 28).value * 0.01745327777777778)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))

                    type_loa = "MUCN"
                    para_value = CStr(wb.Sheets("DLC82a").cells(n, 29).value * 0.01745327777777778)
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART CURRENT"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART CURRENT"))

                    type_loa = "OUTSTR"

                    para_value = wb.Sheets("DLC82a").cells(n, 30).value
                    ' OUTSTR (column AD) and ENDT (column AE) are replaced inside the MSTART
                    ' SIMCON section.
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART SIMCON"))

                    type_loa = "ENDT"

                    para_value = wb.Sheets("DLC82a").cells(n, 31).value
                    dlc_p.process_replace_para(x, type_loa, para_value, x.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(y, type_loa, para_value, y.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are set only in the .IN text, searched from position 1.
                    ' PATH names the same folder that both files are written to below.
                    dlc_p.process_replace_para(y, "PATH", out_go & "\run\DLC82a\" & run_name, 1)
                    dlc_p.process_replace_para(y, "RUNNAME", run_name, 1)
                    ' CreateDirectory does not fail if the folder already exists. WriteAllText
                    ' overwrites existing files, so when two rows share a run name the later row's
                    ' files replace the earlier ones.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC82a\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC82a\" & run_name & "\" & run_name & ".$PJ", x)
                    ' The .IN file is always named dtbladed.IN, while the project file takes the
                    ' run name.
                    System.IO.File.WriteAllText(out_go & "\run\DLC82a\" & run_name & "\dtbladed.IN", y)

                End If

                ' The row counter also advances after the blank row, but the loop ends at the next
                ' While test.
                n = n + 1

            Loop
        Finally
            ' With alerts off, Quit does not stop on a prompt for the open workbook, and the
            ' workbook is closed without being saved.
            app.DisplayAlerts = False
            app.Quit()
            ' Releasing the COM reference and forcing a collection drops this process's hold on
            ' Excel so the Excel process can exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(app)
            GC.Collect()

            ' The caller's culture is restored even when reading or writing fails partway through
            ' the rows.
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try


    End Sub

End Module
