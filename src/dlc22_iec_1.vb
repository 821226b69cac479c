Imports System.Threading

Module dlc22_iec_1
    Public Sub process_dlc22_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        ' Switch to en-US so numbers written into the project file use '.' as the decimal
        ' separator. The caller's culture is restored at the end.
        Dim before = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim pj_input As String
        Dim run_name As String
        Dim pj_output As String
        Dim keyword, para As String
        Dim wind_model As String
        Dim row As Integer

        ' Excel runs hidden and is only read. Nothing in the workbook is saved.
        Dim xlApp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            Dim xlBook = xlApp.Workbooks.Open(excel_go)
            Dim sd_dlc22 As Microsoft.Office.Interop.Excel.Worksheet = xlBook.Sheets("DLC22")
            pj_input = System.IO.File.ReadAllText(pj_go)

            pj_output = pj_input
            keyword = "CALCULATION"
            para = "10"
            ' The CALCULATION change goes into the shared template, so every case gets it.
            process_replace_para(pj_output, keyword, para, 1) 'revise tmax of every case to 10 s

            '*-----------------------------------------------------------
            '* Wind Model control and other settings follow by
            wind_model = 3 'SET Wind Model control option to 3
            process_wind_model(pj_output, wind_model)
            '*-----------------------------------------------------------

            row = 11
            run_name = "run_name"
            ' The template with the global edits is kept here. Each row starts again from it, so fault
            ' settings from one case never carry into the next.
            pj_input = pj_output
            ' Cases start at sheet row 11. The first empty name in column 3 ends the loop, so a blank
            ' row hides every row below it.
            Do While run_name <> ""
                run_name = xlBook.Sheets("DLC22").cells(row, 3).value 'write the value in column 3 of DLC22 to run_name
                pj_output = pj_input

                If run_name <> "" Then

                    keyword = "UBAR" 'UBAR = mean wind speed at hub height
                    para = xlBook.Sheets("DLC22").cells(row, 4).value
                    ' Each search starts at its section header. A keyword name that appears in another
                    ' section is then not the one replaced.
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART WINDSEL")) 'replace the UBAR value in that row

                    keyword = "TI"
                    ' The sheet gives percent. For example, 16 becomes 0.16.
                    para = xlBook.Sheets("DLC22").cells(row, 6).value / 100
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART WINDSEL")) 'replace the TI value in that row

                    keyword = "TI_V"
                    para = xlBook.Sheets("DLC22").cells(row, 7).value / 100
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART WINDSEL")) 'replace the TI vertical value in that row

                    keyword = "TI_W"
                    para = xlBook.Sheets("DLC22").cells(row, 8).value / 100
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART WINDSEL")) 'replace the TI cross value in that row

                    keyword = "FLINC"
                    ' Converts sheet degrees to radians. For example, 8 gives about 0.1396.
                    para = xlBook.Sheets("DLC22").cells(row, 9).value * 0.01745327777777778
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART WINDSEL")) 'replace the Flow inclination value in that row

                    keyword = "WDIR"
                    para = xlBook.Sheets("DLC22").cells(row, 10).value * 0.01745327777777778
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART WINDSEL")) 'replace the Wind direction value in that row

                    keyword = "WINDF"
                    ' The path is <wind_go>\DLC13(21_22_24_51)\<column 4 value>\<column 11 value>.wnd.
                    ' The folder must match the wind-speed text exactly as the cell shows it.
                    para = wind_go & "\DLC13(21_22_24_51)\" & xlBook.Sheets("DLC22").cells(row, 4).value & "\" & xlBook.Sheets("DLC22").cells(row, 11).value & ".wnd"
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART WINDSEL"))

                    keyword = "WSHEAR" 'input value type : text
                    para = xlBook.Sheets("DLC22").cells(row, 12).value
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART WINDV")) 'replace the wind_shear value in that row

                    keyword = "OUTSTR" 'output standard faults
                    para = xlBook.Sheets("DLC22").cells(row, 13).value
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART SIMCON"))

                    keyword = "ENDT" 'cut-off-time (end time of GH Bladed simulation)
                    para = xlBook.Sheets("DLC22").cells(row, 15).value
                    process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART SIMCON"))

                    ' Column 16 picks the fault type. Any other value, including blank, writes only
                    ' the common settings.
                    If xlBook.Sheets("DLC22").cells(row, 16).value = "a" Then 'output controller fault condition

                        keyword = "FAULTENABLED"
                        para = "True"
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART CONTROLFAIL"))

                        keyword = "FAULTTIME" 'Standard trubine controller fault
                        para = xlBook.Sheets("DLC22").cells(row, 14).value
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART CONTROLFAIL"))

                        keyword = "FAULTVAL"
                        para = "8"
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART CONTROLFAIL"))

                    ElseIf xlBook.Sheets("DLC22").cells(row, 16).value = "b" Then '1 blade-pitch seizure

                        ' Called before FAILTIME, which is searched from the MSTART PITCHFAIL section.
                        process_pitch_spseizure(pj_output)

                        keyword = "FAILTIME"
                        para = xlBook.Sheets("DLC22").cells(row, 14).value
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART PITCHFAIL"))


                    ElseIf xlBook.Sheets("DLC22").cells(row, 16).value = "c" Then 'yaw miss-alignment

                        keyword = "DIRRATE"
                        para = xlBook.Sheets("DLC22").cells(row, 17).value * 0.01745327777777778
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART WINDSEL")) 'replace the wind direction rate value in that row

                    ElseIf xlBook.Sheets("DLC22").cells(row, 16).value = "d" Then 'grid loss consider breakers not available
                        'condition 1
                        keyword = "SLIPCLUTCH" 'Clutch slip torque spring stiffness. setting to 1 (YES), under DTRAIN
                        para = "1"
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART DTRAIN"))

                        keyword = "SLIPCLUTCHFRICTION"
                        ' Rows 3 to 8 of column 20 are fixed cells shared by every case "d" row. They
                        ' are not read per case.
                        para = xlBook.Sheets("DLC22").cells(3, 20).value
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART DTRAIN"))

                        keyword = "SLIPCLUTCHSTICTION"
                        para = xlBook.Sheets("DLC22").cells(4, 20).value
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART DTRAIN"))
                        '------------there is only one path line for the first time series----------------
                        keyword = "OPSTP" 'Choose the .opt file. Stored in the first line of GH Bladed INPUT 1 window.
                        para = xlBook.Sheets("DLC22").cells(5, 20).value
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART SIMCON"))
                        '-----------------------------------------------------------------------------------

                        'condition 2----------------------------------------------------------------------
                        keyword = "TLOGBUF" 'file path of the .$tb file, under "MSTART SIMCON" in the 5th row
                        para = xlBook.Sheets("DLC22").cells(6, 20).value
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART SIMCON"))

                        keyword = "MINSTP"
                        para = xlBook.Sheets("DLC22").cells(7, 20).value
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART SIMCON"))

                        keyword = "MAXSTP"
                        para = xlBook.Sheets("DLC22").cells(8, 20).value
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART SIMCON"))
                        '-----------------------------------------------------------------------------------

                        'condition 3
                        keyword = "SHORTCIRC" 'grid loss (GENFAIL) consider short circuit (value is 1)
                        para = "1"
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART GENFAIL"))

                        keyword = "SCFAILTIME" 'time of shortcircuit (GH Bladed does not allow two values for short circuit here)
                        para = xlBook.Sheets("DLC22").cells(row, 14).value
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART GENFAIL"))

                        keyword = "GENSCFILE"
                        ' The file name is written inside single quotes.
                        para = "'" & xlBook.Sheets("DLC22").cells(row, 17).value & "'"
                        process_replace_para(pj_output, keyword, para, pj_output.IndexOf("MSTART GENFAIL"))

                        para = xlBook.Sheets("DLC22").cells(row, 13).value 'supervisor enabled?
                        ' Column 13 is the same cell already written to OUTSTR above.
                        process_supervisor_on(pj_output, para)
                    End If


                    ' CreateDirectory does nothing if the folder exists. A repeated run name
                    ' overwrites the earlier case's file.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC22\" + run_name)

                    System.IO.File.WriteAllText(out_go + "\run\DLC22\" + run_name + "\" + run_name + ".$PJ", pj_output)
                End If
                row = row + 1

            Loop


        Finally
            ' Stops Excel prompting on Quit, so the unsaved workbook closes without a dialog.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            ' Releasing the COM reference and collecting lets the Excel process exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            GC.Collect()

            Thread.CurrentThread.CurrentCulture = before
        End Try
    End Sub

End Module
