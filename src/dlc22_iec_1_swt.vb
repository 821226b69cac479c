''' <summary>
''' Reads rows of the "DLC22" worksheet of an Excel workbook and, for each row with a run name in
''' column 3, writes an edited copy of a text project template into its own folder under the output
''' location. A base text is built once by setting the calculation parameter and wind model through
''' dlc_p. Each row then restarts from that base and overwrites named parameters with
''' dlc_p.process_replace_para, each search starting at the index of a section marker in the current
''' text. Column 16 picks one of four variants ("a" to "d"), and each variant edits a different set
''' of parameters. The thread culture is forced to en-US for the whole run, then restored in the
''' Finally block, where Excel is also shut down.
''' </summary>
Module dlc22_iec_1_swt
    Public Sub process_dlc22_iec_1_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        'input para: .$pj template file location
        '           : Excel load template file
        '			: wind file
        '           : windfarm project file
        '			: output file location

        Dim backup_culture As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, numbers turned into strings, such as 0.16 or a radian value, use a period as
        ' the decimal separator whatever the machine locale is.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim run_name, Para_value, pj_text, pj_run, para_name, wind_model As String
        Dim n As Integer

        'Open excel, and open create .$pj file
        Dim objApp As Microsoft.Office.Interop.Excel.Application
        ' The Excel instance is created before the Try, so the Finally cleanup only covers
        ' failures that happen after this line.
        objApp = CreateObject("Excel.Application")
        Dim objBook As Microsoft.Office.Interop.Excel.Workbook
        Dim objSheet As Microsoft.Office.Interop.Excel.Worksheet
        Try
            objApp.Visible = False
            objBook = objApp.Workbooks.Open(excel_go)
            ' Opening fails if the workbook has no sheet named "DLC22". The loop below reads the
            ' sheet by name each time.
            objSheet = objBook.Sheets("DLC22")

            ' pj_text keeps the template. pj_run is the working copy, which the dlc_p calls are
            ' expected to update in place.
            pj_text = IO.File.ReadAllText(pj_go)
            pj_run = pj_text
            para_name = "CALCULATION"
            Para_value = "10"
            'Call function 1: Replace $pj global parameter
            Call dlc_p.process_replace_para(pj_run, para_name, Para_value, 1)
            ' wind_model is a String, so 3 is stored as "3" by implicit conversion.
            wind_model = 3
            Call dlc_p.process_wind_model(pj_run, wind_model)
            ' The first data row is 11.
            n = 11
            run_name = "run_name"
            ' The base now includes the global edits, so every row inherits them.
            pj_text = pj_run

            ' The seed value only lets the loop start. Looping stops at the first row whose column
            ' 3 is empty, so rows after a gap are never read.
            While run_name <> ""
                run_name = objBook.Sheets("DLC22").cells(n, 3).value
                ' Resetting to the base keeps one row's edits from carrying into the next row.
                pj_run = pj_text
                'output excel cell value
                If run_name <> "" Then
                    'call function 1: simulation time value
                    para_name = "UBAR"
                    Para_value = objBook.Sheets("DLC22").cells(n, 4).value
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    'call function 1: turbulence level value
                    para_name = "TI"
                    ' Columns 6 to 8 hold percentages, for example 16 becomes 0.16.
                    Para_value = objBook.Sheets("DLC22").cells(n, 6).value / 100
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    Para_value = objBook.Sheets("DLC22").cells(n, 7).value / 100
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    Para_value = objBook.Sheets("DLC22").cells(n, 8).value / 100
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    'call function 1: avg. inclination angle value and yaw error
                    para_name = "FLINC"
                    ' Degrees are converted to radians with 3.14159/180, for example 8 degrees
                    ' gives about 0.13963.
                    Para_value = objBook.Sheets("DLC22").cells(n, 9).value * (3.14159 / 180)
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    Para_value = objBook.Sheets("DLC22").cells(n, 10).value * (3.14159 / 180)
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    'call function 1: wind file created name
                    para_name = "WINDF"
                    ' The path is built from wind_go, a fixed subfolder, column 4 as a folder name
                    ' and column 11 as the file name. For example, 12 and "s1" give
                    ' wind_go\DLC13(21_22_24_51)\12\s1.wnd.
                    Para_value = wind_go & "\DLC13(21_22_24_51)\" & objBook.Sheets("DLC22").cells(n, 4).value & "\" & objBook.Sheets("DLC22").cells(n, 11).value & ".wnd"
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART WINDSEL"))

                    'call function 1: shear type
                    para_name = "WSHEAR"
                    Para_value = objBook.Sheets("DLC22").cells(n, 12).value
                    ' Shear is searched from the WINDV section marker, not from WINDSEL.
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART WINDV"))

                    'TIMER1 output
                    para_name = "OUTSTR"
                    ' Column 13 is also passed to process_supervisor_on in variant "d".
                    Para_value = objBook.Sheets("DLC22").cells(n, 13).value
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    Para_value = objBook.Sheets("DLC22").cells(n, 15).value
                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART SIMCON"))

                    ' Column 16 selects the variant. Variants "a", "b" and "d" read their time
                    ' value from column 14.
                    If objBook.Sheets("DLC22").cells(n, 16).value = "a" Then
                        para_name = "TIMER1::Threshold"
                        Para_value = objBook.Sheets("DLC22").cells(n, 14).value
                        Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("Subcomponent parameters"))

                        ' In variant "a" the timer issues StopCommand=60, and the overspeed trip
                        ' at 1920 issues StopCommand=10.
                        para_name = "TIMER1::Output"
                        Para_value = "StopCommand=60"
                        Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("Subcomponent parameters"))

                        para_name = "GEN_OVRSPD::Threshold"
                        Para_value = "1920"
                        Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("Subcomponent parameters"))

                        para_name = "GEN_OVRSPD::Output"
                        Para_value = "StopCommand=10"
                        Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("Subcomponent parameters"))

                    Else
                        If objBook.Sheets("DLC22").cells(n, 16).value = "b" Then
                            ' The seizure edit runs first. The PITCHFAIL index below is then taken
                            ' from the text as that call left it.
                            Call dlc_p.process_pitch_spseizure(pj_run)
                            para_name = "FAILTIME"
                            Para_value = objBook.Sheets("DLC22").cells(n, 14).value
                            Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART PITCHFAIL"))

                            para_name = "TIMER1::Threshold"
                            ' The timer fires half a second after the failure time, for example 30
                            ' gives 30.5.
                            Para_value = objBook.Sheets("DLC22").cells(n, 14).value + 0.5
                            Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("Subcomponent parameters"))

                            para_name = "TIMER1::Output"
                            Para_value = "StopCommand=10"
                            Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("Subcomponent parameters"))
                        Else
                            If objBook.Sheets("DLC22").cells(n, 16).value = "c" Then
                                'call function 1: DIRPATE value
                                para_name = "DIRRATE"
                                ' Column 17 in degrees is converted to radians, as for the angles
                                ' above.
                                Para_value = objBook.Sheets("DLC22").cells(n, 17).value * (3.14159 / 180)
                                Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART WINDSEL"))
                            Else
                                'call function 1: Clutch slip
                                If objBook.Sheets("DLC22").cells(n, 16).value = "d" Then
                                    para_name = "SLIPCLUTCH"
                                    Para_value = "1"
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART DTRAIN"))

                                    para_name = "SLIPCLUTCHFRICTION"
                                    ' Variant "d" reads fixed cells, rows 3 to 8 of column 20, so
                                    ' every "d" row gets the same clutch and step settings.
                                    Para_value = objBook.Sheets("DLC22").cells(3, 20).value
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART DTRAIN"))

                                    para_name = "SLIPCLUTCHSTICTION"
                                    Para_value = objBook.Sheets("DLC22").cells(4, 20).value
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART DTRAIN"))

                                    para_name = "OPSTP"
                                    Para_value = objBook.Sheets("DLC22").cells(5, 20).value
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART SIMCON"))

                                    para_name = "TLOGBUF"
                                    Para_value = objBook.Sheets("DLC22").cells(6, 20).value
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART SIMCON"))

                                    para_name = "MINSTP"
                                    Para_value = objBook.Sheets("DLC22").cells(7, 20).value
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART SIMCON"))

                                    para_name = "MAXSTP"
                                    Para_value = objBook.Sheets("DLC22").cells(8, 20).value
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART SIMCON"))

                                    'call function 1: gen_short
                                    para_name = "SHORTCIRC"
                                    Para_value = "1"
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART GENFAIL"))

                                    para_name = "SCFAILTIME"
                                    Para_value = objBook.Sheets("DLC22").cells(n, 14).value
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART GENFAIL"))

                                    para_name = "GENSCFILE"
                                    ' The file name from column 17 is wrapped in single quotes.
                                    Para_value = "'" & objBook.Sheets("DLC22").cells(n, 17).value & "'"
                                    Call dlc_p.process_replace_para(pj_run, para_name, Para_value, pj_run.IndexOf("MSTART GENFAIL"))

                                    'call function 1: supervisor turn off 
                                    Para_value = objBook.Sheets("DLC22").cells(n, 13).value
                                    Call dlc_p.process_supervisor_on(pj_run, Para_value)
                                End If
                            End If
                        End If
                    End If
                    ' CreateDirectory does nothing if the folder already exists. WriteAllText
                    ' overwrites, so a repeated run name keeps only the last row's text.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC22\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC22\" & run_name & "\" & run_name & ".$PJ", pj_run)
                End If
                n = n + 1
            End While


        Finally
            ' Turning alerts off lets Quit close without a save prompt. The workbook is never
            ' saved, so the Excel file is left unchanged.
            objApp.DisplayAlerts = False
            objApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp)
            objApp = Nothing
            objBook = Nothing
            objSheet = Nothing
            ' Forcing a collection releases the remaining COM wrappers so the Excel process can
            ' exit.
            System.GC.Collect()

            ' Restoring the saved culture also happens when an exception is thrown inside the Try.
            System.Threading.Thread.CurrentThread.CurrentCulture = backup_culture
        End Try
    End Sub
End Module
