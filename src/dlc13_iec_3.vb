Module dlc13_iec_3
    ''' <summary>
    ''' Builds one .$PJ file and one dtbladed.IN file per row of the DLC13 sheet, starting at row
    ''' 15. Settings shared by all runs are applied once to both templates, then each run gets its
    ''' own copy with the row's values filled in.
    ''' </summary>
    Public Sub process_dlc13_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim oldCultureInfo As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Number-to-string conversions below follow the current culture, so it is set to en-US to
        ' get "." as the decimal separator in the written files. The previous culture is put back
        ' at the end.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        '************Read excel()
        Dim excel As Microsoft.Office.Interop.Excel.Application
        Dim workbook As Microsoft.Office.Interop.Excel.Workbook
        Dim worksheet0 As Microsoft.Office.Interop.Excel.Worksheet

        excel = CreateObject("Excel.Application")
        Try
            excel.Visible = False
            workbook = excel.Workbooks.Open(excel_go)

            'DLC13************************************************************************************
            worksheet0 = workbook.Sheets("DLC13")

            'Read PJ template
            Dim in_path As String
            Dim pj_text As String = IO.File.ReadAllText(pj_go)
            Dim tmp_pj_string_out As String = pj_text
            ' The .IN template sits next to the project file with the same name, so the last three
            ' characters of the path are swapped for "IN". For example, "C:\m\case.$PJ" becomes
            ' "C:\m\case.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            Dim in_text As String = IO.File.ReadAllText(in_path)
            Dim tmp_in_string_ws As String = in_text

            '*************Replacement starts
            '*************Simulating part replacement
            Dim my_para As String = "CALCULATION"
            Dim my_value As String = "10"
            process_replace_para(tmp_pj_string_out, my_para, my_value, 1)
            process_calculation_type(tmp_pj_string_out, my_value)
            my_para = "CALCN"
            my_value = "10"
            process_replace_para(tmp_in_string_ws, my_para, my_value, 1)
            process_calculation_type(tmp_in_string_ws, my_value)


            '*************Replace wind pattern type in WS
            Dim mark_wind_model As String = 3
            process_wind_model(tmp_pj_string_out, mark_wind_model)
            process_wind_model_in(tmp_in_string_ws, mark_wind_model)
            '*************Replace wave pattern type in WS
            process_wave_model(tmp_pj_string_out, 0)
            process_wave_model_in(tmp_in_string_ws, 0)
            '*************Replace flow pattern type in WS
            process_current_model(tmp_pj_string_out)
            process_current_model_in(tmp_in_string_ws)
            '*************Replace tidal type in WS
            process_tide_model(tmp_pj_string_out)
            process_tide_model_in(tmp_in_string_ws)
            '*************Replace state change time
            process_statemachinetime(tmp_pj_string_out)
            process_statemachinetime(tmp_in_string_ws)
            '*************Replace shift time in WS
            process_n4_off(tmp_pj_string_out)
            process_n4_off_in(tmp_in_string_ws)
            '*************Replacement ends

            pj_text = tmp_pj_string_out
            in_text = tmp_in_string_ws


            '*************Simulate file generation#####################################
            Dim simu_i = 15
            '*************Simulating part replacement
            Dim run_name_value As String = "run_name"
            ' The seed value only gets the loop started. The loop ends at the first row whose column 3
            ' is empty, and that row writes nothing.
            Do While run_name_value <> ""
                'Replace run_name
                run_name_value = workbook.Sheets("DLC13").cells(simu_i, 3).value
                '***************PJ file replacement

                tmp_pj_string_out = pj_text
                ' Each run restarts from the shared templates, so no value from the previous run
                ' carries over into this one.
                tmp_in_string_ws = in_text
                process_run_name(tmp_pj_string_out, run_name_value)
                process_run_name(tmp_in_string_ws, run_name_value)
                If run_name_value <> "" Then
                    '***************PJ file replacement
                    '*************Replace in different columns in WS
                    my_para = "UBAR"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 4).value
                    'This part of parameter is only replaced between WINDSEL above
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WINDSEL"))
                    '*************Replace in different columns in WS
                    my_para = "TI"
                    ' The sheet holds percentages. A cell value of 12 is written as 0.12.
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 6).value / 100
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WINDSEL"))
                    '*************Replace in different columns in WS
                    my_para = "TI_V"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 7).value / 100
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WINDSEL"))
                    '*************Replace in different columns in WS
                    my_para = "TI_W"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 8).value / 100
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WINDSEL"))
                    '*************Replace in different columns in WS
                    my_para = "FLINC"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 9).value * 0.01745327777777778
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WINDSEL"))


                    '*************Replace in different columns in WS
                    my_para = "WINDF"
                    ' Column 4 picks the subfolder and column 10 the file name. For example, 12 and
                    ' "s1" give wind_go\DLC12(13_72)\12\s1.wnd.
                    my_value = wind_go & "\DLC12(13_72)\" & workbook.Sheets("DLC13").cells(simu_i, 4).value & "\" & workbook.Sheets("DLC13").cells(simu_i, 10).value & ".wnd"
                    'This part of parameter is only replaced between WINDSEL above
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WINDSEL"))

                    '*************Replace in different columns in WS
                    my_para = "WSHEAR"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 11).value
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WINDV"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WINDV"))
                    '*************Replace in different columns in WS
                    my_para = "IDUM"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 12).value
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WAVE"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WAVE"))
                    '*************Replace in different columns in WS
                    my_para = "HS"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 13).value
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WAVE"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WAVE"))
                    '*************Replace in different columns in WS
                    my_para = "TP"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 14).value
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WAVE"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WAVE"))
                    '*************Replace in different columns in WS
                    my_para = "GAMMA"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 15).value
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WAVE"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WAVE"))

                    '*************Replace in columns under WS
                    my_para = "ICURRW"
                    my_value = "1"
                    'This part of the parameter only replaces the strings between CURRENT above
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART CURRENT"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART CURRENT"))
                    '*************Replace in columns under WS
                    my_para = "NSVEL"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 16).value
                    'This part of the parameter only replaces the strings between CURRENT above
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART CURRENT"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART CURRENT"))

                    my_para = "NSDEPTH"
                    ' Depth is read from the fixed cell M10, not from the run's row, so every run gets
                    ' the same value.
                    my_value = workbook.Sheets("DLC13").cells(10, 13).value
                    'This part of the parameter only replaces the strings between CURRENT above
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART CURRENT"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART CURRENT"))
                    my_para = "ICURRN"
                    my_value = "1"
                    'This part of the parameter only replaces the strings between CURRENT above
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART CURRENT"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART CURRENT"))
                    '*************Replace in columns under WS
                    my_para = "NSCURRN"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 17).value
                    'This part of the parameter only replaces the strings between CURRENT above
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART CURRENT"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART CURRENT"))
                    '*************Replace in columns under WS
                    my_para = "TIDE"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 18).value
                    ' TIDE goes through its own update routine rather than a section-bounded replace.
                    process_tide_update(tmp_pj_string_out, my_para, my_value)
                    process_tide_update_in(tmp_in_string_ws, my_para, my_value)

                    '*************Replace in columns under WS
                    my_para = "WDIR"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 20).value * 0.01745327777777778
                    'This part of parameter is only replaced between WINDSEL above
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WINDSEL"))
                    '*************Replace in columns under WS
                    my_para = "MUW"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 21).value * 0.01745327777777778
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART WAVE"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART WAVE"))
                    '*************Replace in columns under WS
                    my_para = "MUCW"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 22).value * 0.01745327777777778
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART CURRENT"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART CURRENT"))
                    '*************Replace in columns under WS
                    my_para = "MUCN"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 23).value * 0.01745327777777778
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART CURRENT"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART CURRENT"))
                    'Replace together SIMCON \ENDT
                    '*************Replace in columns under WS
                    my_para = "OUTSTR"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 24).value
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART SIMCON"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART SIMCON"))
                    '*************Replace in columns under WS
                    my_para = "ENDT"
                    my_value = workbook.Sheets("DLC13").cells(simu_i, 25).value
                    process_replace_para(tmp_pj_string_out, my_para, my_value, tmp_pj_string_out.IndexOf("MSTART SIMCON"))
                    process_replace_para(tmp_in_string_ws, my_para, my_value, tmp_in_string_ws.IndexOf("MSTART SIMCON"))
                    ' PATH and RUNNAME are set only in the .IN file. The .$PJ file is left unchanged
                    ' for these two keys.
                    process_replace_para(tmp_in_string_ws, "PATH", out_go & "\run\DLC13_" & workbook.Sheets("DLC13").cells(9, 13).value & "\" & run_name_value, 1)
                    process_replace_para(tmp_in_string_ws, "RUNNAME", run_name_value, 1)
                    ' The folder name uses the fixed cell M9 plus the run name. CreateDirectory also
                    ' creates any missing parent folders and does nothing if the folder already
                    ' exists.
                    IO.Directory.CreateDirectory(out_go & "\run\DLC13_" & workbook.Sheets("DLC13").cells(9, 13).value & "\" & run_name_value)
                    'Output .pj file
                    IO.File.WriteAllText(out_go & "\run\DLC13_" & workbook.Sheets("DLC13").cells(9, 13).value & "\" & run_name_value & "\" & run_name_value & ".$PJ", tmp_pj_string_out)
                    'Output the final .IN file
                    IO.File.WriteAllText(out_go & "\run\DLC13_" & workbook.Sheets("DLC13").cells(9, 13).value & "\" & run_name_value & "\" & "dtbladed.IN", tmp_in_string_ws)

                End If

                '******************file replacement
                simu_i = simu_i + 1
            Loop
        Finally
            ' With alerts turned off, Quit closes the workbook without waiting on a dialog. Otherwise
            ' the hidden Excel instance could block at that point.
            excel.DisplayAlerts = False
            excel.Quit()
            ' Releasing the COM reference and then forcing a collection lets the Excel process started
            ' by CreateObject exit instead of staying in the background.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excel)
            GC.Collect()
            Threading.Thread.CurrentThread.CurrentCulture = oldCultureInfo
        End Try
    End Sub
End Module
