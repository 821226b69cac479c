''' <summary>
''' Builds one simulation project file for each data row of the "DLC22" worksheet, starting from a
''' template project text read from pj_go. A few fixed settings are applied to the template once,
''' and then each row gets its own copy with wind, turbulence, timing and fault values written next
''' to section markers such as "MSTART WINDSEL". Column 16 of a row picks one of four fault variants
''' (a to d), each with extra edits. Each copy is written to its own folder under out_go. Excel
''' shutdown and the restoring of the thread culture both happen in the Finally block.
''' </summary>
Module dlc22_iec_1_v48_swt
    Public Sub process_dlc22_iec_1_v48_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim curculture As Globalization.CultureInfo
        curculture = Threading.Thread.CurrentThread.CurrentCulture
        ' para_value is a String, so numeric results are turned into text by implicit conversion
        ' in the current culture. Using en-US makes decimals come out as "0.16" and not "0,16",
        ' whatever the machine's locale is.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        Dim run_name, pj_run, pj, dlc_para, para_value, wind_model As String
        Dim a As Integer
        Dim oXL As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim oWB As Microsoft.Office.Interop.Excel.Workbook
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet
        Try
            oXL.Visible = False
            oWB = oXL.Workbooks.Open(excel_go)
            oSheet = oWB.Sheets("DLC22")
            pj = System.IO.File.ReadAllText(pj_go)
            pj_run = pj
            dlc_para = "CALCULATION"
            para_value = "10"
            ' These one-off edits go into the template before the loop, with the search starting
            ' at position 1, so every run inherits them.
            process_replace_para(pj_run, dlc_para, para_value, 1)
            ' wind_model is a String, so the integer 3 is stored as "3".
            wind_model = 3
            process_wind_model(pj_run, wind_model)
            ' Data rows start at row 11. run_name is seeded with a non-empty value so that the
            ' loop condition passes on the first check.
            a = 11
            run_name = "run_name"
            pj = pj_run
            Do While run_name <> ""
                ' An empty cell yields Nothing, which VB compares equal to "". The first blank row
                ' in column 3 therefore skips the body and ends the loop.
                run_name = oWB.Sheets("DLC22").cells(a, 3).value
                pj_run = pj
                If run_name <> "" Then
                    dlc_para = "UBAR"
                    para_value = oWB.Sheets("DLC22").cells(a, 4).value
                    ' Each key is searched for from the position of its section marker. IndexOf
                    ' returns -1 when the marker is absent from the text.
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_para = "TI"
                    ' Columns 6 to 8 hold percentages, so a cell value of 16 becomes 0.16.
                    para_value = oWB.Sheets("DLC22").cells(a, 6).value / 100
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_para = "TI_V"
                    para_value = oWB.Sheets("DLC22").cells(a, 7).value / 100
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_para = "TI_W"
                    para_value = oWB.Sheets("DLC22").cells(a, 8).value / 100
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_para = "FLINC"
                    ' The values in columns 9 and 10 are multiplied by a fixed factor before they
                    ' are written, and DIRRATE in variant c gets the same treatment.
                    para_value = oWB.Sheets("DLC22").cells(a, 9).value * 0.01745327777777778
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_para = "WDIR"
                    para_value = oWB.Sheets("DLC22").cells(a, 10).value * 0.01745327777777778
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_para = "WINDF"
                    ' With wind_go "D:\w", column 4 holding "12" and column 11 holding "s1", this
                    ' gives "D:\w\DLC13(21_22_24_51)\12\s1.wnd".
                    para_value = wind_go & "\DLC13(21_22_24_51)\" & oWB.Sheets("DLC22").cells(a, 4).value & "\" & oWB.Sheets("DLC22").cells(a, 11).value & ".wnd"
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_para = "WSHEAR"
                    para_value = oWB.Sheets("DLC22").cells(a, 12).value
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART WINDV"))
                    dlc_para = "OUTSTR"
                    para_value = oWB.Sheets("DLC22").cells(a, 13).value
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    dlc_para = "ENDT"
                    para_value = oWB.Sheets("DLC22").cells(a, 15).value
                    process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    ' Column 16 selects the fault variant. Any other value, blank included, gets
                    ' only the common edits above.
                    If oWB.Sheets("DLC22").cells(a, 16).value = "a" Then
                        dlc_para = "TIMER1::Threshold"
                        para_value = oWB.Sheets("DLC22").cells(a, 14).value
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("Subcomponent parameters"))
                        dlc_para = "TIMER1::Output"
                        para_value = "StopCommand=60"
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("Subcomponent parameters"))
                        dlc_para = "GEN_OVRSPD::Threshold"
                        para_value = "1920"
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("Subcomponent parameters"))
                        dlc_para = "GEN_OVRSPD::Output"
                        para_value = "StopCommand=10"
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("Subcomponent parameters"))
                    ElseIf oWB.Sheets("DLC22").cells(a, 16).value = "b" Then
                        process_pitch_spseizure(pj_run)
                        dlc_para = "FAILTIME"
                        para_value = oWB.Sheets("DLC22").cells(a, 14).value
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART PITCHFAIL"))
                        dlc_para = "TIMER1::Threshold"
                        ' The timer threshold is set half a unit after the failure time in column
                        ' 14, so a value of 30 gives 30.5.
                        para_value = oWB.Sheets("DLC22").cells(a, 14).value + 0.5
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("Subcomponent parameters"))
                        dlc_para = "TIMER1::Output"
                        para_value = "StopCommand=10"
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("Subcomponent parameters"))
                    ElseIf oWB.Sheets("DLC22").cells(a, 16).value = "c" Then
                        dlc_para = "DIRRATE"
                        para_value = oWB.Sheets("DLC22").cells(a, 17).value * 0.01745327777777778
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    ElseIf oWB.Sheets("DLC22").cells(a, 16).value = "d" Then
                        dlc_para = "SLIPCLUTCH"
                        para_value = "1"
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART DTRAIN"))
                        dlc_para = "SLIPCLUTCHFRICTION"
                        ' Variant d reads rows 3 to 6 of column 20 rather than row a, so every
                        ' variant-d run gets the same clutch and logging values.
                        para_value = oWB.Sheets("DLC22").cells(3, 20).value
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART DTRAIN"))
                        dlc_para = "SLIPCLUTCHSTICTION"
                        para_value = oWB.Sheets("DLC22").cells(4, 20).value
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART DTRAIN"))
                        dlc_para = "OPSTP"
                        para_value = oWB.Sheets("DLC22").cells(5, 20).value
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART SIMCON"))
                        dlc_para = "TLOGBUF"
                        para_value = oWB.Sheets("DLC22").cells(6, 20).value
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART SIMCON"))
                        dlc_para = "SHORTCIRC"
                        para_value = "1"
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART GENFAIL"))
                        dlc_para = "SCFAILTIME"
                        para_value = oWB.Sheets("DLC22").cells(a, 14).value
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART GENFAIL"))
                        dlc_para = "GENSCFILE"
                        para_value = "'" & oWB.Sheets("DLC22").cells(a, 17).value & "'"
                        process_replace_para(pj_run, dlc_para, para_value, pj_run.IndexOf("MSTART GENFAIL"))
                        process_supervisor_on(pj_run, oWB.Sheets("DLC22").cells(a, 13).value)
                    End If
                    ' CreateDirectory succeeds when the folder already exists, and WriteAllText
                    ' replaces an existing file. Rerunning therefore overwrites earlier output
                    ' that has the same run name.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC22\" + run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLC22\" & run_name & "\" & run_name & ".$PJ", pj_run)
                End If
                a = a + 1
            Loop
        Finally
            ' This block also runs after an exception. Turning alerts off keeps Quit from stopping
            ' on a save prompt for the open workbook.
            oXL.DisplayAlerts = False
            oXL.Quit()
            Runtime.InteropServices.Marshal.ReleaseComObject(oXL)
            oXL = Nothing
            oWB = Nothing
            oSheet = Nothing
            GC.Collect()
            ' The caller's culture is put back here, so a failure part-way through the rows does
            ' not leave the thread set to en-US.
            Threading.Thread.CurrentThread.CurrentCulture = curculture
        End Try
    End Sub
End Module
