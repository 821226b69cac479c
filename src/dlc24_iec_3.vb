Module dlc24_iec_3
    Public Sub process_dlc24_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        Dim file_fullname_IN As String
        ' Doubles computed below are turned into strings using the thread culture. Forcing en-US
        ' keeps a dot as the decimal separator, e.g. 0.12 rather than 0,12. The old culture is put
        ' back at the end.
        Dim old_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim pj_template_content, pj_content, IN_template_content, IN_content, run_name, name_chg, value_chg, wind As String
        Dim line As Integer

        '--------open execl, get the input para
        Dim xlapp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            xlapp.Visible = False
            Dim xlbook As Microsoft.Office.Interop.Excel.Workbook = xlapp.Workbooks.Open(excel_go)
            Dim xlsheet As Microsoft.Office.Interop.Excel.Worksheet = xlbook.Sheets("DLC24")
            '---------open excel end

            '-------open the pj and in template file
            pj_template_content = System.IO.File.ReadAllText(pj_go)
            pj_content = pj_template_content

            ' Drops the last three characters of the project path and appends "IN", e.g. "D:\base.$PJ"
            ' becomes "D:\base.IN". The IN template is expected beside the project template with the
            ' same base name.
            file_fullname_IN = pj_go.Substring(0, Len(pj_go) - 3) & "IN"

            IN_template_content = System.IO.File.ReadAllText(file_fullname_IN)
            IN_content = IN_template_content
            '-------open  end


            '-------------change calculation type
            name_chg = "CALCULATION"
            value_chg = "10"
            process_replace_para(pj_content, name_chg, value_chg, 1)
            process_calculation_type(pj_content, value_chg)

            name_chg = "CALCN"
            value_chg = "10"
            process_replace_para(IN_content, name_chg, value_chg, 1)
            process_calculation_type(IN_content, value_chg)
            '------------change calculation type end

            '-----------change wind model in pj and in
            wind = 3
            process_wind_model(pj_content, wind)
            process_wind_model_in(IN_content, wind)
            '-----------change wind model in pj and in end

            '-----------change wave model in pj and in
            process_wave_model(pj_content, 0)
            process_wave_model_in(IN_content, 0)
            '-----------change wave model in pj and in end

            '---------turn off current model
            process_current_model(pj_content)
            process_current_model_in(IN_content)
            '---------turn off current model end


            '---------turn off tide model
            process_tide_model(pj_content)
            process_tide_model_in(IN_content)
            '---------turn off tide model end

            '-----find the load case period, in DLC24, from 15th line to the last  
            line = 15
            run_name = "run_name"


            '-----the modified contents become the templates, loop end when it meets null 
            pj_template_content = pj_content
            IN_template_content = IN_content

            ' The loop stops at the first row whose column 3 is empty. An empty cell yields Nothing,
            ' which VB compares as equal to "".
            While run_name <> ""
                run_name = xlbook.Sheets("DLC24").cells(line, 3).value
                pj_content = pj_template_content
                IN_content = IN_template_content
                process_run_name(pj_content, run_name)
                process_run_name(IN_content, run_name)

                If run_name <> "" Then


                    ' -------change ubar in pj and IN
                    name_chg = "UBAR"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 4).value

                    '从'MSTART WINDSEL'后才查找UBAR
                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WINDSEL"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WINDSEL"))
                    ' -------change ubar in pj and IN end

                    ' ------change ti in pj and in; 
                    name_chg = "TI"
                    ' The sheet gives turbulence in percent. Dividing by 100 gives a fraction, e.g. 12
                    ' becomes 0.12.
                    value_chg = xlbook.Sheets("DLC24").cells(line, 6).value / 100
                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WINDSEL"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WINDSEL"))
                    ' -------change ti in pj and in end



                    ' ------change ti_V in pj and in; 
                    name_chg = "TI_V"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 7).value / 100
                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WINDSEL"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WINDSEL"))
                    ' -------change ti_V in pj and in end


                    ' ------change ti_W in pj and in; 
                    name_chg = "TI_W"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 8).value / 100
                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WINDSEL"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WINDSEL"))
                    ' -------change ti_W in pj and in end


                    ' ------change flinc in pj and in; 
                    name_chg = "FLINC"
                    ' Converts degrees to radians using 3.14159, e.g. 8 becomes about 0.13963.
                    value_chg = xlbook.Sheets("DLC24").cells(line, 9).value * (3.14159 / 180)
                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WINDSEL"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WINDSEL"))
                    ' -------change flinc in pj and in end


                    ' ------change windf in pj and in; 
                    name_chg = "WINDF"
                    ' Column 4 (the UBAR value) is reused as the folder name, so the wind file always
                    ' matches the mean speed. For example, wind speed 12 and column 10 "s1" give
                    ' wind_go\DLC16(21_22_24_51)\12\s1.wnd.
                    value_chg = wind_go & "\DLC16(21_22_24_51)\" & xlbook.Sheets("DLC24").cells(line, 4).value & "\" & xlbook.Sheets("DLC24").cells(line, 10).value & ".wnd"
                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WINDSEL"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WINDSEL"))
                    ' -------change windf in pj and in end


                    ' ------change wshear in pj and in; 
                    name_chg = "WSHEAR"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 11).value

                    ' Wind shear is searched from the WINDV section marker, not WINDSEL like the other
                    ' wind values.
                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WINDV"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WINDV"))
                    ' -------change wshear in pj and in end


                    ' ------change idum in pj and in; 
                    name_chg = "IDUM"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 12).value

                    ' Wave values are searched only from the WAVE section marker onward.
                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WAVE"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WAVE"))
                    ' -------change idum in pj and in end


                    ' ------change hs in pj and in; 
                    name_chg = "HS"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 13).value

                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WAVE"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WAVE"))
                    ' -------change hs in pj and in end


                    ' ------change tp in pj and in; 
                    name_chg = "TP"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 14).value

                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WAVE"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WAVE"))
                    ' -------change tp in pj and in end


                    ' ------change gamma in pj and in; 
                    name_chg = "GAMMA"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 15).value

                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WAVE"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WAVE"))
                    ' -------change gamma in pj and in end


                    ' ----------change tide in pj and in
                    name_chg = "TIDE"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 16).value
                    process_tide_update(pj_content, name_chg, value_chg)
                    process_tide_update_in(IN_content, name_chg, value_chg)
                    ' ----------change tide in pj and in end


                    ' ------change wdir in pj and in; 
                    name_chg = "WDIR"
                    ' Wind direction goes from degrees to radians in the same way as FLINC.
                    value_chg = xlbook.Sheets("DLC24").cells(line, 18).value * (3.14159 / 180)

                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WINDSEL"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WINDSEL"))
                    ' -------change wdir in pj and in end


                    '-------change muw in pj and in   
                    name_chg = "MUW"
                    ' Wave direction goes from degrees to radians in the same way.
                    value_chg = xlbook.Sheets("DLC24").cells(line, 19).value * (3.14159 / 180)

                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART WAVE"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART WAVE"))
                    '-------change muw in pj and in end

                    ' ------change outstr in pj and in; 
                    name_chg = "OUTSTR"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 20).value

                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART SIMCON"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART SIMCON"))
                    ' -------change outstr in pj and in end

                    ' ------change endt in pj and in; 
                    name_chg = "ENDT"
                    value_chg = xlbook.Sheets("DLC24").cells(line, 22).value

                    process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART SIMCON"))
                    process_replace_para(IN_content, name_chg, value_chg, IN_content.IndexOf("MSTART SIMCON"))
                    ' -------change endt in pj and in end

                    ' -------change ControlFail  in pj and in
                    If xlbook.Sheets("DLC24").cells(line, 23).value = "a" Then

                        name_chg = "FAULTENABLED"
                        value_chg = "True"
                        process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART CONTROLFAIL"))
                        name_chg = "FAULTTIME"
                        value_chg = xlbook.Sheets("DLC24").cells(line, 21).value
                        process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART CONTROLFAIL"))
                        ' value_chg still holds the fault time from column 21 at this point, so the IN
                        ' file gets the time, not the FAULTVAL "7". This call must stay before
                        ' value_chg is reset on the next line.
                        process_overspeed_in(IN_content, value_chg, "7")
                        name_chg = "FAULTVAL"
                        value_chg = "7"
                        process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART CONTROLFAIL"))
                        ' -------change ControlFail  in pj and in end
                    Else
                        ' -------change SafetySystem in pj and in
                        If xlbook.Sheets("DLC24").cells(line, 23).value = "b" Then
                            name_chg = "TIMEON"
                            value_chg = "-1"
                            process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART SAFETYSYSTEM"))
                            name_chg = "TIMEVAL"
                            value_chg = xlbook.Sheets("DLC24").cells(line, 21).value
                            process_replace_para(pj_content, name_chg, value_chg, pj_content.IndexOf("MSTART SAFETYSYSTEM"))
                            process_estop_in(IN_content, value_chg)
                        Else
                            ' -------change StateMachineTime  in pj and in 
                            If xlbook.Sheets("DLC24").cells(line, 23).value = "c" Then
                                process_statemachinetime(pj_content)
                                process_statemachinetime(IN_content)

                            End If
                        End If
                    End If
                    ' PATH and RUNNAME are set only in the IN file. The output folder and run name
                    ' both come from the column 3 value.
                    process_replace_para(IN_content, "PATH", out_go & "\run\DLC24\" & run_name, 1)
                    process_replace_para(IN_content, "RUNNAME", run_name, 1)
                    ' CreateDirectory does not fail if the folder exists. WriteAllText overwrites
                    ' files left by an earlier run with the same name.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC24\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC24\" & run_name & "\" & run_name & ".$PJ", pj_content)
                    System.IO.File.WriteAllText(out_go & "\run\DLC24\" & run_name & "\dtbladed.IN", IN_content)

                End If
                line += 1
            End While
        Finally
            xlapp.DisplayAlerts = False
            xlapp.Quit()
            ' Releasing the COM object and then collecting lets the hidden Excel process exit once
            ' this method returns.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
            GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub
End Module
