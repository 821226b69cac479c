''' <summary>
''' Builds one pair of simulation input texts for each spreadsheet row of load case DLC81_a. A base
''' project file (.$PJ) and its companion .IN file are read once and given the fixed edits:
''' calculation type, environment models and braking. The results are kept as templates. Each filled
''' row from row 15 down on sheet "DLC81_a" then supplies a run name and wind, wave, current, tide,
''' direction and timing values. These are written into fresh copies of both templates and saved
''' under the output folder. Excel is driven through COM, and the thread culture is held at en-US
''' until the end.
''' </summary>
Module DLC81_a_iec_3
    ''' <summary>
    ''' pj_go must end in a three-character extension, and a file with the same stem and extension
    ''' IN must sit beside it. wind_go is the root of the wind files and out_go the root of the
    ''' generated run folders.
    ''' </summary>
    Sub process_dlc81_a_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        Dim tx_pj As String
        Dim tx_in As String

        Dim in_path As String
        ' Cell values are turned into strings by implicit conversion, which follows the current
        ' culture, so en-US is forced here to get "." as the decimal separator (0.15 rather than
        ' 0,15). The original culture is restored in the Finally block.
        Dim initial_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim run_name As String
        Dim cell_row As Integer
        Dim tx_pj_out As String
        Dim tx_in_out As String
        Dim para_name As String
        Dim para_value As String
        Dim wind_model As String

        Dim xlApp1 As Microsoft.Office.Interop.Excel.Application 'activate excel
        ' Starts a separate, late-bound Excel instance that is hidden and then shut down in the
        ' Finally block, so a failing row still closes it.
        xlApp1 = CreateObject("Excel.Application")
        Try
            xlApp1.Visible = False
            Dim xlDataBook As Microsoft.Office.Interop.Excel.Workbook
            xlDataBook = xlApp1.Workbooks.Open(excel_go)
            Dim xlDataSheet As Microsoft.Office.Interop.Excel.Worksheet

            xlDataSheet = xlDataBook.Sheets("DLC81_a")

            tx_pj = System.IO.File.ReadAllText(pj_go)
            tx_pj_out = tx_pj

            ' Swaps the last three characters of the project path for "IN", keeping the dot, so
            ' "model.$PJ" becomes "model.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            tx_in = System.IO.File.ReadAllText(in_path)
            tx_in_out = tx_in

            '2.1 Calculation type
            para_name = "CALCULATION"
            para_value = "15"
            ' The global edits search from index 1, i.e. the whole text, since these keys are not
            ' tied to a section marker.
            Call process_replace_para(tx_pj_out, para_name, para_value, 1)
            Call process_calculation_type(tx_pj_out, para_value)
            para_name = "CALCN"
            para_value = "15"
            Call process_replace_para(tx_in_out, para_name, para_value, 1)
            Call process_calculation_type(tx_in_out, para_value)

            ' wind_model is a String, so this stores "3". The same value goes to both the .$PJ and
            ' the .IN model setup.
            wind_model = 3
            ' The model setup routines run once on the base texts, so every run inherits them. The
            ' .$PJ and .IN texts each get their own variant of each routine.
            Call process_wind_model(tx_pj_out, wind_model)
            Call process_wave_model(tx_pj_out, 0)
            Call process_current_model(tx_pj_out)
            Call process_tide_model(tx_pj_out)

            Call process_wind_model_in(tx_in_out, wind_model)
            Call process_wave_model_in(tx_in_out, 0)
            Call process_current_model_in(tx_in_out)
            Call process_tide_model_in(tx_in_out)

            Call process_maxbrake(tx_pj_out)
            Call process_maxbrake(tx_in_out)

            ' The edited texts become the templates. Each row starts again from these (see inside
            ' the loop), so values from one row never carry into the next.
            tx_pj = tx_pj_out
            tx_in = tx_in_out
            ' Data rows start at 15. run_name gets a non-empty placeholder only so the While test
            ' passes on entry. The loop then stops after the first row whose column 3 is blank.
            cell_row = 15
            run_name = "run_name"

            '2.2 run name
            Do While run_name <> ""

                ' Every value for a run comes from the same row of columns 3 to 26. The one
                ' exception is the current depth, which comes from a fixed cell.
                run_name = xlDataBook.Sheets("DLC81_a").cells(cell_row, 3).value
                tx_pj_out = tx_pj
                tx_in_out = tx_in
                ' The name is applied before the blank check. On the final blank row these copies
                ' are simply never written.
                Call process_run_name(tx_pj_out, run_name)
                Call process_run_name(tx_in_out, run_name)

                If run_name <> "" Then
                    '2.3 Wind
                    '2.3.1 wind speed 
                    para_name = "UBAR"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 4).value
                    ' The fourth argument is the position of the section marker, looked up in each
                    ' text at call time. The two texts differ in layout, and earlier replacements
                    ' change their lengths, so the position cannot be reused.
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WINDSEL"))
                    '2.3.2 turbulence intensity 
                    '2.3.3 TI for vrel
                    para_name = "TI"
                    ' Columns 6 to 8 hold percentages, and dividing by 100 gives the fraction
                    ' written to the file. For example, 16 becomes 0.16, which the en-US culture
                    ' renders as "0.16".
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 6).value / 100
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WINDSEL"))
                    '2.3.4 TI for vel
                    para_name = "TI_V"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 7).value / 100
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WINDSEL"))
                    '2.3.5 TI for power
                    para_name = "TI_W"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 8).value / 100
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WINDSEL"))
                    '2.3.6 wind inclination
                    para_name = "FLINC"
                    ' Angle columns are given in degrees and converted with 3.14159/180. For
                    ' example, 8 degrees becomes about 0.1396.
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 9).value * (3.14159 / 180)
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WINDSEL"))
                    '2.3.7 wind model file
                    para_name = "WINDF"
                    ' Wind files are grouped in a folder named after the column 4 wind speed. With
                    ' wind_go "D:\w", speed 12 and column 10 "s1", the path is
                    ' "D:\w\DLC81\12\s1.wnd".
                    para_value = wind_go & "\" & "DLC81" & "\" & xlDataBook.Sheets("DLC81_a").cells(cell_row, 4).value & "\" & xlDataBook.Sheets("DLC81_a").cells(cell_row, 10).value & ".wnd"
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WINDSEL"))
                    '2.3.8 wind shear
                    para_name = "WSHEAR"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 11).value
                    ' Shear is located from the WINDV section, unlike the other wind keys, which
                    ' use WINDSEL.
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WINDV"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WINDV"))
                    '2.3.9 wind blowing angle
                    para_name = "PARKAZIM" 'positive is turbine return to wind
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 12).value * (3.14159 / 180)
                    ' The direction value goes into PARKAZIM, located from the PLOAD section.
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART PLOAD"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART PLOAD"))

                    '2.4 wave

                    para_name = "IDUM"
                    ' IDUM is taken as-is from column 13 and written into the WAVE section of both
                    ' texts.
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 13).value
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WAVE"))
                    '2.4.1 wave signifcant height 
                    para_name = "HS"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 14).value
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WAVE"))
                    '2.4.2 Wave peak spectral periods
                    para_name = "TP"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 15).value
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WAVE"))
                    '2.4.3 peakness factor
                    para_name = "GAMMA"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 16).value
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WAVE"))

                    '2.5 current
                    '2.5.1 current layer start at 1
                    para_name = "ICURRW"
                    ' ICURRW and ICURRN are fixed at "1" for every run. Only the velocity, depth
                    ' and elevation come from the sheet.
                    para_value = "1"
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART CURRENT"))
                    '2.5.2  current layer velocity
                    para_name = "NSVEL"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 17).value
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART CURRENT"))
                    '2.5.3 current layer water depth
                    para_name = "NSDEPTH"
                    ' The depth comes from cell row 10, column 13, whatever the current row. Every
                    ' run therefore gets the same value.
                    para_value = xlDataBook.Sheets("DLC81_a").cells(10, 13).value
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART CURRENT"))
                    '2.5.4 current layer surface water elevation 
                    para_name = "ICURRN"
                    para_value = "1"
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART CURRENT"))
                    '2.5.5 current layer nacelle elevation
                    para_name = "NSCURRN"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 18).value
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART CURRENT"))
                    '2.6 tide
                    para_name = "TIDE"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 19).value
                    ' Tide uses its own update routines rather than process_replace_para. Each
                    ' text has its own variant, as with the model setup above.
                    Call process_tide_update(tx_pj_out, para_name, para_value)
                    Call process_tide_update_in(tx_in_out, para_name, para_value)

                    '2.7 wave direction
                    para_name = "WDIR"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 21).value * (3.14159 / 180)
                    ' The wave direction is located from the WINDSEL section. The three
                    ' misalignment angles that follow go to the WAVE and CURRENT sections.
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WINDSEL"))
                    '2.7.2 mislignment for wind and wave 
                    para_name = "MUW"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 22).value * (3.14159 / 180)
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART WAVE"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART WAVE"))
                    '2.7.3 mislignment for wind and current
                    para_name = "MUCW"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 23).value * (3.14159 / 180)
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART CURRENT"))
                    '2.7.4 mislignment between current and wave
                    para_name = "MUCN"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 24).value * (3.14159 / 180)
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART CURRENT"))


                    '2.8 simulation control 
                    '2.8.1 output start time
                    para_name = "OUTSTR"
                    ' Output start and end times are copied without conversion into the SIMCON
                    ' section.
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 25).value
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART SIMCON"))

                    '2.8.2 end time
                    para_name = "ENDT"
                    para_value = xlDataBook.Sheets("DLC81_a").cells(cell_row, 26).value
                    Call process_replace_para(tx_pj_out, para_name, para_value, tx_pj_out.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(tx_in_out, para_name, para_value, tx_in_out.IndexOf("MSTART SIMCON"))
                    '2.9 output path and run name
                    Call process_replace_para(tx_in_out, "PATH", out_go & "\run\DLC81_a\" & run_name, 1)
                    Call process_replace_para(tx_in_out, "RUNNAME", run_name, 1)
                    ' CreateDirectory does nothing if the folder exists, so a rerun overwrites the
                    ' previous files for the same run name. The project file is named after the
                    ' run, while the .IN copy is always named dtbladed.IN.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC81_a\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC81_a\" & run_name & "\" & run_name & ".$PJ", tx_pj_out)
                    System.IO.File.WriteAllText(out_go & "\run\DLC81_a\" & run_name & "\" & "dtbladed.IN", tx_in_out)
                End If
                ' The row advances whether or not anything was written, so the blank row ends the
                ' loop on the next test.
                cell_row = cell_row + 1
            Loop

        Finally
            ' Alerts are turned off so that Quit does not wait on a save prompt for the workbook
            ' left open.
            xlApp1.DisplayAlerts = False
            xlApp1.Quit()
            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' exit rather than linger after the run.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp1)
            GC.Collect()

            ' Runs even when a row fails, so the caller always gets its own culture back.
            System.Threading.Thread.CurrentThread.CurrentCulture = initial_culture
        End Try

    End Sub

End Module
