' Builds one pair of simulation input texts for each run listed on the "DLC96" worksheet. A
' project file and its sibling ".IN" file are read, then given shared edits (calculation type,
' wind model, seismic setup) through the process_* helpers. For each worksheet row, the loop
' starts again from those edited baselines, sets the row's values inside named MSTART sections,
' and writes both texts into a folder named after the run. Excel runs hidden over COM and is quit
' and released in the Finally block, which also restores the thread culture.
Imports Excel = Microsoft.Office.Interop.Excel

Module dlc96_iec_1
    Public Sub process_dlc96_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal eqk_go As String, ByVal out_go As String)
        Dim PJ_IEC, PJ_IN_IEC As String, IN_iec_PATH As String
        Dim PJ_IEC_base, PJ_IN_IEC_base As String
        ' change to US culture
        Dim cur_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers read from cells are turned into strings when assigned to modi_value, so en-US
        ' keeps a dot decimal separator whatever the machine's culture is.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim run_name, modi_para, modi_value, wind_model As String
        Dim irow As Integer
        Dim oApp As Excel.Application
        Dim oWb As Excel.Workbook
        Dim ows As Excel.Worksheet

        oApp = CreateObject("Excel.Application")
        Try
            oApp.Visible = False
            oWb = oApp.Workbooks.Open(excel_go)
            ows = oWb.Sheets("DLC96")

            PJ_IEC_base = System.IO.File.ReadAllText(pj_go)
            PJ_IEC = PJ_IEC_base
            ' Swaps the last three characters of the project path for "IN", so "C:\a\b.$PJ"
            ' becomes "C:\a\b.IN".
            IN_iec_PATH = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            PJ_IN_IEC_base = System.IO.File.ReadAllText(IN_iec_PATH)
            PJ_IN_IEC = PJ_IN_IEC_base
            '===============================================================================================================
            '            change classic run name
            modi_para = "CALCULATION"
            modi_value = "10"
            process_replace_para(PJ_IEC, modi_para, modi_value, 1)
            modi_para = "CALCN"
            modi_value = "10"
            process_replace_para(PJ_IN_IEC, modi_para, modi_value, 1)

            ' wind_model is a String, so the 1 is implicitly converted to "1".
            wind_model = 1
            process_wind_model(PJ_IEC, wind_model)
            process_wind_model_in(PJ_IN_IEC, wind_model)
            '            change ground motion model
            process_seismic(PJ_IEC)
            process_seismic_in(PJ_IN_IEC)
            '            change run condition
            irow = 11
            run_name = "run_name"
            PJ_IEC_base = PJ_IEC
            PJ_IN_IEC_base = PJ_IN_IEC
            ' The non-empty placeholder lets the loop start; it ends at the first row from 11
            ' downward whose column 3 is empty (an empty cell's Nothing compares equal to ""), and
            ' that last pass writes nothing.
            Do While Not run_name = ""
                ' Columns used: 3 run name, 4 USPD, 5 FLINC, 6 WSHEAR, 7 WDIR, 8 earthquake file
                ' name, 9 SDIR, 10 STTIME, 11 TIMEVAL, 12 OUTSTR, 13 ENDT.
                run_name = oWb.Sheets("DLC96").cells(irow, 3).value
                PJ_IEC = PJ_IEC_base
                PJ_IN_IEC = PJ_IN_IEC_base
                If Not run_name = "" Then
                    '            change USPD
                    modi_para = "USPD"
                    modi_value = oWb.Sheets("DLC96").cells(irow, 4).value
                    ' The fourth argument is the marker's character position, which IndexOf gives
                    ' as -1 if the marker is absent; the whole-file edits pass 1 instead.
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART WINDSEL"))
                    process_replace_para(PJ_IN_IEC, modi_para, modi_value, PJ_IN_IEC.IndexOf("MSTART WINDSEL"))
                    '            change wind incidence
                    modi_para = "FLINC"
                    ' Converts degrees to radians with a truncated pi; 30 degrees gives 30 *
                    ' 0.0174532778 ≈ 0.5235983.
                    modi_value = oWb.Sheets("DLC96").cells(irow, 5).value * (3.14159 / 180)
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART WINDSEL"))
                    process_replace_para(PJ_IN_IEC, modi_para, modi_value, PJ_IN_IEC.IndexOf("MSTART WINDSEL"))
                    '            change wdir
                    modi_para = "WDIR"
                    modi_value = oWb.Sheets("DLC96").cells(irow, 7).value * (3.14159 / 180)
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART WINDSEL"))
                    process_replace_para(PJ_IN_IEC, modi_para, modi_value, PJ_IN_IEC.IndexOf("MSTART WINDSEL"))
                    '            change WSHEAR
                    modi_para = "WSHEAR"
                    modi_value = oWb.Sheets("DLC96").cells(irow, 6).value
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART WINDV"))
                    process_replace_para(PJ_IN_IEC, modi_para, modi_value, PJ_IN_IEC.IndexOf("MSTART WINDV"))

                    '            change FNAME
                    modi_para = "FNAME"
                    ' Builds the earthquake file path from the folder and the row's name, e.g.
                    ' "D:\eq" and "E01" give "D:\eq\E01.qke".
                    modi_value = eqk_go & "\" & oWb.Sheets("DLC96").cells(irow, 8).value & ".qke"
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART SEISMIC"))
                    process_replace_para(PJ_IN_IEC, modi_para, modi_value, PJ_IN_IEC.IndexOf("MSTART SEISMIC"))
                    '            change SDIR
                    modi_para = "SDIR"
                    modi_value = oWb.Sheets("DLC96").cells(irow, 9).value * (3.14159 / 180)
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART SEISMIC"))
                    process_replace_para(PJ_IN_IEC, modi_para, modi_value, PJ_IN_IEC.IndexOf("MSTART SEISMIC"))
                    '            change STTIME
                    modi_para = "STTIME"
                    modi_value = oWb.Sheets("DLC96").cells(irow, 10).value
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART SEISMIC"))
                    process_replace_para(PJ_IN_IEC, modi_para, modi_value, PJ_IN_IEC.IndexOf("MSTART SEISMIC"))
                    '            change TIMEON
                    modi_para = "TIMEON"
                    modi_value = "-1"
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART SAFETYSYSTEM"))
                    '            change TIMEVAL
                    modi_para = "TIMEVAL"
                    modi_value = oWb.Sheets("DLC96").cells(irow, 11).value
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART SAFETYSYSTEM"))
                    process_estop_in(PJ_IN_IEC, modi_value)

                    '            change OUTSTR
                    modi_para = "OUTSTR"
                    modi_value = oWb.Sheets("DLC96").cells(irow, 12).value
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART SIMCON"))
                    process_replace_para(PJ_IN_IEC, modi_para, modi_value, PJ_IN_IEC.IndexOf("MSTART SIMCON"))

                    '            change end time
                    modi_para = "ENDT"
                    modi_value = oWb.Sheets("DLC96").cells(irow, 13).value
                    process_replace_para(PJ_IEC, modi_para, modi_value, PJ_IEC.IndexOf("MSTART SIMCON"))
                    process_replace_para(PJ_IN_IEC, modi_para, modi_value, PJ_IN_IEC.IndexOf("MSTART SIMCON"))
                    ' PATH and RUNNAME exist only in the .IN text and point at the same folder
                    ' created below.
                    process_replace_para(PJ_IN_IEC, "PATH", out_go & "\run" & "\" & "DLC96" & "\" & run_name, 1)
                    process_replace_para(PJ_IN_IEC, "RUNNAME", run_name, 1)

                    ' CreateDirectory does nothing if the folder exists, and WriteAllText
                    ' overwrites, so rerunning replaces earlier output for the same run name.
                    System.IO.Directory.CreateDirectory(out_go & "\run" & "\" & "DLC96" & "\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run" & "\" & "DLC96" & "\" & run_name & "\" & run_name & ".$PJ", PJ_IEC)
                    System.IO.File.WriteAllText(out_go & "\run" & "\" & "DLC96" & "\" & run_name & "\" & "dtbladed.IN", PJ_IN_IEC)
                End If
                irow = irow + 1
            Loop

        Finally
            ' The workbook is opened but never saved; turning off alerts lets Quit close without a
            ' save prompt.
            oApp.DisplayAlerts = False
            oApp.Quit()
            ' Releasing the COM reference and collecting lets the hidden Excel process exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oApp)
            System.GC.Collect()
            ' change back to default culture
            System.Threading.Thread.CurrentThread.CurrentCulture = cur_culture
        End Try
    End Sub
End Module
