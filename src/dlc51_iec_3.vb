''' <summary>
''' Builds one pair of simulation input files for each row of the DLC51 sheet by editing the text of
''' a .$PJ project file and its matching .IN file. process_dlc51_iec_3 reads both files once and
''' applies fixed calculation-type and environment-model settings to make two templates. It then
''' walks the sheet from row 15 downward, restarting each row from clean template copies,
''' substituting that row's values through process_replace_para and related helpers, and writing the
''' results to a folder named after the run. Excel is driven through COM and the thread culture is
''' switched to en-US for the whole run, and the Finally block undoes both.
''' </summary>
Module dlc51_iec_3

    ''' <summary>
    ''' Nothing is returned; the only results are the folders and files written under out_go, and an
    ''' exception from Excel or file I/O propagates after the Finally cleanup has run.
    ''' </summary>
    Public Sub process_dlc51_iec_3(pj_go As String, excel_go As String, wind_go As String, out_go As String)
        '''''''''"control (.pj) file;excel file locatin;wind data input file location; ouput locaion=control (.pj) save foler"
        ''''change language setting to en-us to avoid decimal error
        Dim prvCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers assigned to the String variable value below are formatted with the thread
        ' culture, so under en-US a cell value of 12 divided by 100 becomes "0.12" rather than
        ' "0,12".
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        ' Once the fixed settings are applied, pj and in1 hold the template texts, while pj0 and
        ' in0 are working copies that are overwritten for each row.
        Dim pj, pj0, in0, in1, in_go As String
        Dim row_start As Integer
        Dim Item_1, run_name, value, wind_model As String
        ' Excel is started by late-bound COM creation, so it has to be quit and released in the
        ' Finally block to keep the instance from outliving this call.
        Dim xlsapp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try

            xlsapp.Visible = False
            Dim wkbkreader As Microsoft.Office.Interop.Excel.Workbook
            wkbkreader = xlsapp.Workbooks.Open(excel_go)
            ' The workbook must contain a sheet named "DLC51", otherwise this lookup throws and no
            ' files are written.
            Dim sheset_dlc As Microsoft.Office.Interop.Excel.Worksheet = wkbkreader.Sheets("DLC51")

            pj = System.IO.File.ReadAllText(pj_go)
            pj0 = pj
            ' The .IN path is derived by dropping the last three characters of the project path,
            ' so "C:\a\base.$PJ" becomes "C:\a\base.IN".
            in_go = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in1 = System.IO.File.ReadAllText(in_go)
            in0 = in1

            '' PJ file change
            Item_1 = "CALCULATION"
            ' Both files get the same calculation type, under CALCULATION in the PJ text and CALCN
            ' in the IN text, each searched from position 1.
            value = "10"
            process_replace_para(pj0, Item_1, value, 1)
            process_calculation_type(pj0, value)
            '' IN file change
            Item_1 = "CALCN"
            value = "10"
            process_replace_para(in0, Item_1, value, 1)
            process_calculation_type(in0, value)


            '' wind model
            '' PJ file
            wind_model = 3 ''3 for extreme wind model
            ' The wind model is set to 3 and the wave model to 0 in both texts; the PJ and IN
            ' helpers are paired so the two files stay consistent.
            process_wind_model(pj0, wind_model)
            process_wave_model(pj0, 0)
            process_current_model(pj0)
            process_tide_model(pj0)
            '' IN file
            process_wind_model_in(in0, wind_model)
            process_wave_model_in(in0, 0)
            process_current_model_in(in0)
            process_tide_model_in(in0)
            '' Loop all dlc
            pj = pj0
            ' The texts with the fixed settings become the templates that every row starts from.
            in1 = in0
            row_start = 15
            run_name = "run_name"
            ' The loop stops at the first row whose column 3 is empty, so any rows after a gap are
            ' never read.
            While run_name <> ""
                run_name = wkbkreader.Sheets("DLC51").cells(row_start, 3).value
                ' Resetting from the templates keeps one row's substitutions from leaking into the
                ' next run's files.
                pj0 = pj
                in0 = in1
                process_run_name(pj0, run_name)
                process_run_name(in0, run_name)
                If run_name <> "" Then
                    Item_1 = "UBAR"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 4).value
                    ' The fourth argument is the position of the section marker in the current
                    ' text; IndexOf gives -1 if that marker text is absent.
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WINDSEL"))
                    Item_1 = "TI"
                    ' Columns 6 to 8 are read as percentages and divided by 100, so 12 becomes
                    ' 0.12.
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 6).value / 100
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WINDSEL"))
                    Item_1 = "TI_V"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 7).value / 100
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WINDSEL"))
                    Item_1 = "TI_W"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 8).value / 100
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WINDSEL"))
                    Item_1 = "FLINC"
                    ' FLINC, WDIR, MUW, MUCW and MUCN all multiply their cell value by this same
                    ' constant before it is written.
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 9).value * 0.01745327777777778
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WINDSEL"))
                    Item_1 = "WINDF"
                    ' With wind_go "D:\wind", column 4 "25" and column 10 "s1", WINDF becomes
                    ' "D:\wind\DLC16(21_22_24_51)\25\s1.wnd".
                    value = wind_go + "\DLC16(21_22_24_51)\" & wkbkreader.Sheets("DLC51").cells(row_start, 4).value & "\" & wkbkreader.Sheets("DLC51").cells(row_start, 10).value & ".wnd"
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WINDSEL"))
                    Item_1 = "WSHEAR"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 11).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WINDV"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WINDV"))
                    Item_1 = "IDUM"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 12).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WAVE"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WAVE"))
                    Item_1 = "HS"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 13).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WAVE"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WAVE"))
                    Item_1 = "TP"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 14).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WAVE"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WAVE"))
                    Item_1 = "GAMMA"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 15).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WAVE"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WAVE"))
                    Item_1 = "ICURRW"
                    value = "1"
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART CURRENT"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART CURRENT"))
                    Item_1 = "NSVEL"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 16).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART CURRENT"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART CURRENT"))
                    Item_1 = "NSDEPTH"
                    ' NSDEPTH always comes from the fixed cell at row 10, column 13, so every run
                    ' gets the same value.
                    value = wkbkreader.Sheets("DLC51").cells(10, 13).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART CURRENT"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART CURRENT"))
                    Item_1 = "ICURRN"
                    value = "1"
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART CURRENT"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART CURRENT"))
                    Item_1 = "NSCURRN"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 17).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART CURRENT"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART CURRENT"))
                    Item_1 = "TIDE"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 18).value
                    ' Tide values go through their own PJ and IN helpers rather than
                    ' process_replace_para.
                    process_tide_update(pj0, Item_1, value)
                    process_tide_update_in(in0, Item_1, value)
                    Item_1 = "WDIR"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 20).value * 0.01745327777777778
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WINDSEL"))
                    Item_1 = "MUW"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 21).value * 0.01745327777777778
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART WAVE"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART WAVE"))
                    Item_1 = "MUCW"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 22).value * 0.01745327777777778
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART CURRENT"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART CURRENT"))
                    Item_1 = "MUCN"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 23).value * 0.01745327777777778
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART CURRENT"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART CURRENT"))
                    Item_1 = "OUTSTR"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 24).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART SIMCON"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART SIMCON"))
                    Item_1 = "ENDT"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 26).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART SIMCON"))
                    process_replace_para(in0, Item_1, value, in0.IndexOf("MSTART SIMCON"))
                    ' TIMEON and TIMEVAL are written only to the PJ text; the IN text gets the
                    ' TIMEVAL cell through process_estop_in.
                    Item_1 = "TIMEON"
                    value = "-1"
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART SAFETYSYSTEM"))
                    Item_1 = "TIMEVAL"
                    value = wkbkreader.Sheets("DLC51").cells(row_start, 25).value
                    process_replace_para(pj0, Item_1, value, pj0.IndexOf("MSTART SAFETYSYSTEM"))
                    process_estop_in(in0, value)
                    ' PATH and RUNNAME exist only in the IN text and point it at the run folder
                    ' created below, searched from position 1.
                    process_replace_para(in0, "PATH", out_go & "\run\DLC51\" & run_name, 1)
                    process_replace_para(in0, "RUNNAME", run_name, 1)
                    ' CreateDirectory does not fail if the folder already exists, and WriteAllText
                    ' overwrites existing files, so rerunning replaces earlier output.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC51\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC51\" & run_name & "\" & run_name & ".$PJ", pj0)
                    System.IO.File.WriteAllText(out_go & "\run\DLC51\" & run_name + "\dtbladed.IN", in0)

                End If
                ' The row also advances after the empty row that ends the loop, so the last
                ' increment is never used.
                row_start = row_start + 1
            End While
        Finally
            '''''release excel object
            xlsapp.DisplayAlerts = False
            xlsapp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlsapp)
            ' Forcing a collection lets the remaining COM wrappers, such as the workbook and sheet
            ' references, be finalized so Excel can exit.
            GC.Collect()

            '' change language setting back
            System.Threading.Thread.CurrentThread.CurrentCulture = prvCulture
        End Try
    End Sub
End Module
