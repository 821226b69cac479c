''' <summary>
''' Turns one template project file and its companion IN file into a set of per-case simulation
''' inputs, driven by rows of the "DLC23" worksheet. The single procedure first fixes the
''' calculation type and the wind, wave, current and tide models in both texts, and keeps that
''' result as the baseline. For each row from 15 down to the first empty run name, it copies the
''' baseline, writes that row's values into named parameters of both texts, and saves them in a
''' folder named after the run. Excel is driven through COM, and the Finally block shuts it down and
''' restores the thread culture.
''' </summary>
Module dlc23_iec_3
    ''' <summary>
    ''' pj_go is the template project path and must end in a three-character extension, excel_go is
    ''' the workbook, and out_go is the root under which every case lands in
    ''' out_go\run\DLC23\&lt;run name&gt;.
    ''' </summary>
    Public Sub process_dlc23_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)

        Dim in_p As String
        Dim in_org As String

        'set dot as digital seperator
        Dim old_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Sheet values are multiplied and then turned into strings implicitly, so under en-US a
        ' result such as 0.5 is written with a dot and not a comma. The switch must precede every
        ' such conversion and is undone in Finally.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim pj As String
        Dim run_name As String
        Dim pj_new As String
        Dim in_new As String

        'prepare values
        Dim para As String
        Dim value As String
        Dim para_value As String
        Dim wind_model As String
        Dim i As Integer

        'read and process data from excel
        Dim xlapp As Microsoft.Office.Interop.Excel.Application
        Dim xlbook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlsheet As Microsoft.Office.Interop.Excel.Worksheet

        ' CreateObject starts a hidden, late-bound Excel instance. The Try begins right after it,
        ' so Finally quits that instance whether the loop succeeds or throws.
        xlapp = CreateObject("Excel.Application")
        Try
            xlapp.Visible = False
            xlbook = xlapp.Workbooks.Open(excel_go)
            xlsheet = xlbook.Sheets("DLC23")

            'read tempalte pj-file
            pj = System.IO.File.ReadAllText(pj_go)
            ' pj keeps the untouched template while pj_new is the text being edited; in_org and
            ' in_new below follow the same pattern.
            pj_new = pj

            'read tempalte IN-file
            in_p = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_org = System.IO.File.ReadAllText(in_p)
            in_new = in_org

            'set wind model of dlc23 as iec61400-3 ed.2
            para = "CALCULATION"
            value = "10"
            ' Here the start argument is 1, whereas the per-row calls below pass the position of a
            ' section header.
            process_replace_para(pj_new, para, value, 1)
            process_calculation_type(pj_new, value)
            ' The IN text uses the key CALCN instead of CALCULATION for the same value 10, so both
            ' files get a matching calculation type under their own names.
            para = "CALCN"
            value = "10"
            process_replace_para(in_new, para, value, 1)
            process_calculation_type(in_new, value)
            wind_model = 4
            ' Each model helper is called in a pair, once for the project text and once for the IN
            ' text, which keeps the two files consistent.
            process_wind_model(pj_new, wind_model)
            process_wind_model_in(in_new, wind_model)
            process_wave_model(pj_new, 0)
            process_wave_model_in(in_new, 0)
            process_current_model(pj_new)
            process_current_model_in(in_new)
            process_tide_model(pj_new)
            process_tide_model_in(in_new)

            ' The model settings become the new baseline, so every row starts from them instead of
            ' from the raw template.
            pj = pj_new
            in_org = in_new

            'process one case per row until cell "runname" is empty
            i = 15
            run_name = "run_name"
            Do While run_name <> ""
                ' An empty cell yields Nothing, which VB compares as equal to "". The loop
                ' therefore stops after processing that row.
                run_name = xlbook.Sheets("DLC23").cells(i, 3).value
                ' Both texts are reset from the baseline on every row, so no value from the
                ' previous case carries over.
                pj_new = pj
                in_new = in_org
                ' The run name is applied before the emptiness check. For the final empty row, the
                ' edited copies are simply discarded.
                process_run_name(pj_new, run_name)
                process_run_name(in_new, run_name)

                If run_name <> "" Then
                    'wind speed at start wind speed event
                    para = "WSSTRT"
                    para_value = xlbook.Sheets("DLC23").cells(i, 4).value
                    ' The marker index is recomputed for every call because earlier replacements
                    ' can change the text length and shift positions. If a marker is absent,
                    ' IndexOf returns -1 and that is what gets passed.
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WINDSEL"))

                    'wind samples
                    para = "WSAMP"
                    para_value = xlbook.Sheets("DLC23").cells(i, 8).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WINDSEL"))

                    'wind speed - control variable,
                    para = "WSTYPE"
                    ' WSTYPE is fixed to "X" and not read from the sheet.
                    para_value = "X"
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WINDSEL"))

                    'wind speed - point on a cycle,
                    para = "WSTIMEP"
                    para_value = xlbook.Sheets("DLC23").cells(i, 10).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WINDSEL"))

                    'wind speed - time of start wind speed event,
                    para = "WSSTIME"
                    para_value = xlbook.Sheets("DLC23").cells(i, 11).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WINDSEL"))

                    'wind flow inclination
                    para = "FLINC"
                    ' The cell is multiplied by a fixed factor before becoming text. For example,
                    ' a cell value of 10 becomes 0.1745327777777778, written with a dot because of
                    ' the culture set above. The same factor is applied to columns 14 and 23 to
                    ' 26.
                    para_value = xlbook.Sheets("DLC23").cells(i, 12).value * 0.01745327777777778
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WINDSEL"))

                    'wind shear coefficient
                    para = "WSHEAR"
                    para_value = xlbook.Sheets("DLC23").cells(i, 13).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WINDV"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WINDV"))

                    'initial turbine yaw angle
                    para_value = xlbook.Sheets("DLC23").cells(i, 14).value * 0.01745327777777778
                    ' The yaw angle goes through dedicated helpers instead of a keyed replacement.
                    process_azimuth_initial(pj_new, para_value)
                    process_azimuth_initial_in(in_new, para_value)

                    'number of turbulence intensity
                    para = "IDUM"
                    ' IDUM is located relative to the WAVE section header.
                    para_value = xlbook.Sheets("DLC23").cells(i, 15).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WAVE"))

                    'wave height
                    para = "HS"
                    para_value = xlbook.Sheets("DLC23").cells(i, 16).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WAVE"))

                    'wave peak period
                    para = "TP"
                    para_value = xlbook.Sheets("DLC23").cells(i, 17).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WAVE"))

                    'wave enhancement factor
                    para = "GAMMA"
                    para_value = xlbook.Sheets("DLC23").cells(i, 18).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WAVE"))

                    'current speed profile - control variable
                    para = "ICURRW"
                    ' ICURRW, like ICURRN below, is a constant 1 on every row.
                    para_value = "1"
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART CURRENT"))

                    'speed - number of points on a profile vertical plane
                    para = "NSVEL"
                    para_value = xlbook.Sheets("DLC23").cells(i, 19).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART CURRENT"))

                    'depth - number of points on a profile vertical plane
                    para = "NSDEPTH"
                    ' NSDEPTH is read from the fixed cell at row 10, column 13, not from row i, so
                    ' every case gets the same value.
                    para_value = xlbook.Sheets("DLC23").cells(10, 13).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART CURRENT"))

                    'current speed direction profile - control variable
                    para = "ICURRN"
                    para_value = "1"
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART CURRENT"))

                    'direction - number of points on a profile vertical plane
                    para = "NSCURRN"
                    para_value = xlbook.Sheets("DLC23").cells(i, 20).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART CURRENT"))

                    'tide speed setting
                    para = "TIDE"
                    para_value = xlbook.Sheets("DLC23").cells(i, 21).value
                    ' TIDE uses its own update helpers instead of process_replace_para.
                    process_tide_update(pj_new, para, para_value)
                    process_tide_update_in(in_new, para, para_value)

                    'direction of start wind speed event
                    para = "DIRSTRT"
                    para_value = xlbook.Sheets("DLC23").cells(i, 23).value * 0.01745327777777778
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WINDSEL"))

                    'wave direction, wind direction relative to wind direction
                    para = "MUW"
                    para_value = xlbook.Sheets("DLC23").cells(i, 24).value * 0.01745327777777778
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART WAVE"))

                    'current direction, wind direction relative to wind direction
                    para = "MUCW"
                    para_value = xlbook.Sheets("DLC23").cells(i, 25).value * 0.01745327777777778
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART CURRENT"))

                    'current direction, wind direction relative to wind direction
                    para = "MUCN"
                    para_value = xlbook.Sheets("DLC23").cells(i, 26).value * 0.01745327777777778
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART CURRENT"))

                    'save case result
                    para = "OUTSTR"
                    ' The simulation-control columns are read out of order: 27 is OUTSTR, 29 is
                    ' ENDT, and 28 is TIMEVAL further down.
                    para_value = xlbook.Sheets("DLC23").cells(i, 27).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART SIMCON"))

                    'simulation manger parameters
                    para = "ENDT"
                    para_value = xlbook.Sheets("DLC23").cells(i, 29).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_new, para, para_value, in_new.IndexOf("MSTART SIMCON"))

                    'safety system parameters
                    para = "TIMEON"
                    ' TIMEON and TIMEVAL are replaced only in the project text. The IN text
                    ' receives the TIMEVAL cell through process_estop_in instead.
                    para_value = "-1"
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART SAFETYSYSTEM"))
                    para = "TIMEVAL"
                    para_value = xlbook.Sheets("DLC23").cells(i, 28).value
                    process_replace_para(pj_new, para, para_value, pj_new.IndexOf("MSTART SAFETYSYSTEM"))
                    process_estop_in(in_new, para_value)

                    ''change path and name at in-file
                    process_replace_para(in_new, "PATH", out_go + "\" + "run" + "\" + "DLC23" + "\" + run_name, 1)
                    process_replace_para(in_new, "RUNNAME", run_name, 1)

                    'create case folder
                    System.IO.Directory.CreateDirectory(out_go + "\" + "run" + "\" + "DLC23" + "\" + run_name)

                    'write new pj, IN files to case folder
                    System.IO.File.WriteAllText(out_go + "\" + "run\DLC23\" + run_name + "\" + run_name + ".$PJ", pj_new)
                    System.IO.File.WriteAllText(out_go + "\" + "run\DLC23\" + run_name + "\" + "dtbladed.IN", in_new)
                End If
                i = i + 1
            Loop

        Finally
            ' Alerts are turned off so Quit does not stop on a prompt about the still-open
            ' workbook. This path runs after success and after an exception alike.
            xlapp.DisplayAlerts = False
            xlapp.Quit()
            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' exit instead of lingering after the procedure returns.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
            GC.Collect()

            'put back the old culture
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try

    End Sub

End Module
