''' <summary>
''' Generates one DLC11 simulation case per spreadsheet row from a template project file and its
''' companion IN file. Both templates are read once and given fixed settings: calculation type,
''' wind, wave, current and tide models, state-machine time and the n4 step. Starting at row 15 of
''' the "DLC11" sheet, each named row restarts from those adjusted templates and writes the row's
''' wind, wave, current, tide, direction and output values into the matching MSTART sections. Each
''' finished pair is saved under out_go\run\DLC11\&lt;run name&gt;. Excel is shut down and the
''' thread culture restored even when an error occurs.
''' </summary>
Module dlc11_iec_3
    ''' <summary>
    ''' pj_go is the template project path, excel_go the workbook holding the "DLC11" sheet, wind_go
    ''' the root folder for wind files, and out_go the root folder for generated runs.
    ''' </summary>
    Sub process_dlc11_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim old_culture As System.Globalization.CultureInfo

        old_culture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Cell values and computed doubles are assigned to strings, so the culture fixes the
        ' decimal separator to a period (for example 0.12, not 0,12); the previous culture is put
        ' back in the Finally block.
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Dim pj_string, run_name, in_string, in_go, parameter, para_v As String
        Dim i As Integer
        Dim xlapp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            xlapp.Visible = False
            Dim xlworkbook As Microsoft.Office.Interop.Excel.Workbook
            xlworkbook = xlapp.Workbooks.Open(excel_go)
            Dim xlworksheet As Microsoft.Office.Interop.Excel.Worksheet
            xlworksheet = xlworkbook.Sheets("DLC11")

            pj_string = System.IO.File.ReadAllText(pj_go)

            Dim pj_new As String
            pj_new = pj_string

            ' The IN template path comes from the project path by swapping its last three
            ' characters for "IN", e.g. "C:\m\turbine.$PJ" becomes "C:\m\turbine.IN", so both
            ' files must share a folder and base name.
            in_go = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_string = System.IO.File.ReadAllText(in_go)

            Dim in_new As String
            in_new = in_string
            'PJ
            parameter = "CALCULATION"
            para_v = "10"
            process_replace_para(pj_new, parameter, para_v, 1)
            process_calculation_type(pj_new, para_v)
            'IN
            parameter = "CALCN"
            para_v = "10"
            process_replace_para(in_new, parameter, para_v, 1)
            process_calculation_type(in_new, para_v)


            Dim wind_model As String
            ' The integer 3 is implicitly converted, so wind_model holds the string "3".
            wind_model = (3)
            process_wind_model(pj_new, wind_model)
            process_wind_model_in(in_new, wind_model)
            process_wave_model(pj_new, 0)
            process_wave_model_in(in_new, 0)
            process_current_model(pj_new)
            process_current_model_in(in_new)
            process_tide_model(pj_new)
            process_tide_model_in(in_new)

            process_statemachinetime(pj_new)
            process_statemachinetime(in_new)

            process_n4_off(pj_new)
            process_n4_off_in(in_new)

            ' The adjusted texts become the baseline; every row starts again from them, so one
            ' row's values never carry into the next.
            pj_string = pj_new
            in_string = in_new
            ' Rows are read from 15 downward, with the run name in column C.
            i = 15
            '========================================

            run_name = "run_name"
            Do Until run_name = ""
                run_name = xlworkbook.Sheets("DLC11").cells(i, 3).value
                pj_new = pj_string
                in_new = in_string
                ' The run name is passed even for the blank row that ends the loop; the If below
                ' then skips all other work for that row.
                process_run_name(pj_new, run_name)
                process_run_name(in_new, run_name)

                If run_name <> "" Then
                    '-------------------EXCEL-------------------- UBAR
                    parameter = "UBAR"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 4).value
                    ' Each replacement passes the position of its section header as the search
                    ' start, so a keyword is looked for from that MSTART block onward rather than
                    ' from the top of the file.
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WINDSEL"))

                    '-------------------EXCEL-------------------- TI
                    parameter = "TI"
                    ' Turbulence intensities are entered as percentages and divided by 100, e.g.
                    ' 12 in column F gives "0.12"; columns G and H are handled the same way for
                    ' TI_V and TI_W.
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 6).value / 100
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WINDSEL"))

                    parameter = "TI_V"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 7).value / 100
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WINDSEL"))

                    parameter = "TI_W"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 8).value / 100
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WINDSEL"))

                    parameter = "FLINC"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 9).value * 0.01745327777777778
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WINDSEL"))
                    '-------------------EXCEL-------------------- WINDF

                    parameter = "WINDF"

                    ' The wind file path is built from the mean speed (column D) and a file name
                    ' (column J); with wind_go "D:\wind", D = 10 and J = "s1" it becomes
                    ' "D:\wind\DLC11\10\s1.wnd".
                    para_v = wind_go & "\DLC11\" & xlworkbook.Sheets("DLC11").cells(i, 4).value & "\" & xlworkbook.Sheets("DLC11").cells(i, 10).value & ".wnd"

                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WINDSEL"))

                    '-------------------EXCEL-------------------- WSHEAR
                    parameter = "WSHEAR"

                    para_v = xlworkbook.Sheets("DLC11").cells(i, 11).value
                    ' WSHEAR is looked up from the WINDV section, not WINDSEL.
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WINDV"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WINDV"))
                    '-------------------EXCEL-------------------- IDUM
                    parameter = "IDUM"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 12).value
                    ' IDUM, HS, TP and GAMMA come from columns L to O and are placed in the WAVE
                    ' section.
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WAVE"))
                    '-------------------EXCEL-------------------- HS
                    parameter = "HS"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 13).value
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WAVE"))
                    '-------------------EXCEL-------------------- TP
                    parameter = "TP"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 14).value
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WAVE"))
                    '-------------------EXCEL-------------------- GAMMA
                    parameter = "GAMMA"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 15).value
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WAVE"))
                    '=====================EXCEL==================== 
                    parameter = "ICURRW"
                    ' ICURRW and ICURRN are always set to 1, while the velocities come from
                    ' columns P and Q.
                    para_v = "1"
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART CURRENT"))

                    parameter = "NSVEL"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 16).value
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART CURRENT"))

                    parameter = "NSDEPTH"
                    ' NSDEPTH is read from fixed cell M10 rather than from row i, so every run
                    ' gets the same depth.
                    para_v = xlworkbook.Sheets("DLC11").cells(10, 13).value
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART CURRENT"))

                    parameter = "ICURRN"
                    para_v = "1"
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART CURRENT"))


                    parameter = "NSCURRN"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 17).value
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART CURRENT"))
                    '-------------------EXCEL-------------------- TIDE
                    parameter = "TIDE"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 18).value
                    ' Tide is applied through dedicated routines for each file instead of a
                    ' section-relative replacement.
                    process_tide_update(pj_new, parameter, para_v)
                    process_tide_update_in(in_new, parameter, para_v)
                    '=====================EXCEL====================
                    parameter = "WDIR"
                    ' Directions in columns T to W are scaled by the shared factor before writing.
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 20).value * 0.01745327777777778

                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WINDSEL"))
                    '=====================EXCEL====================
                    parameter = "MUW"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 21).value * 0.01745327777777778
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART WAVE"))
                    '=====================EXCEL====================
                    parameter = "MUCW"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 22).value * 0.01745327777777778
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART CURRENT"))
                    '=====================EXCEL====================
                    parameter = "MUCN"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 23).value * 0.01745327777777778
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART CURRENT"))
                    '=====================EXCEL====================
                    parameter = "OUTSTR"
                    ' OUTSTR and ENDT (columns X and Y) go into the SIMCON section.
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 24).value
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART SIMCON"))

                    parameter = "ENDT"
                    para_v = xlworkbook.Sheets("DLC11").cells(i, 25).value
                    process_replace_para(pj_new, parameter, para_v, pj_new.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_new, parameter, para_v, in_new.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are set only in the IN text, searched from index 1; PATH
                    ' matches the folder the files are written to below.
                    process_replace_para(in_new, "PATH", out_go & "\run\DLC11\" + run_name, 1)
                    process_replace_para(in_new, "RUNNAME", run_name, 1)

                    ' CreateDirectory also makes any missing parent folders and does nothing if
                    ' the folder exists; the two writes overwrite earlier output of the same run
                    ' name.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC11\" + run_name)
                    ' The project file is named after the run, while the IN file always gets the
                    ' fixed name dtbladed.IN.
                    System.IO.File.WriteAllText(out_go & "\run\DLC11\" + run_name & "\" & run_name & ".$PJ", pj_new)
                    System.IO.File.WriteAllText(out_go & "\run\DLC11\" + run_name & "\dtbladed.IN", in_new)


                End If

                ' Advancing here covers both named rows and the final blank row.
                i = i + 1
            Loop
        Finally
            ' Alerts are turned off so Quit does not stop on a save prompt for the open workbook.
            xlapp.DisplayAlerts = False
            xlapp.Quit()
            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' end instead of lingering after the method returns.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
            System.GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub
End Module
