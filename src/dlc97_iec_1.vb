''' <summary>
''' Builds one simulation run per row of the "DLC97" sheet in an Excel workbook, starting from a
''' template project file and its companion ".IN" file. Both texts are first given fixed
''' calculation, wind model and seismic settings through the dlc_p helpers. Each non-blank row then
''' overwrites wind, seismic and simulation-control parameters, located by searching from the
''' matching "MSTART" section marker. The result is written to its own folder under
''' out_go\run\DLC97. The same two strings are reused for every row, so each row's values replace
''' the previous row's.
''' </summary>
Module dlc97_iec_1
    Sub process_dlc97_iec_1(pj_go As String, excel_go As String, eqk_go As String, out_go As String)

        ' The caller's culture is saved here and restored in the Finally block, so the switch to
        ' en-US below is scoped to this call.
        Dim culture_0 As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, numbers converted to parameter text use "." as the decimal separator.
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        ' Excel is started through COM and must be quit and released in the Finally block, or the
        ' process can stay running.
        Dim excelapp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            excelapp.Visible = False
            Dim excel_init As Microsoft.Office.Interop.Excel.Workbook = excelapp.Workbooks.Open(excel_go)
            Dim excel_ws As Microsoft.Office.Interop.Excel.Worksheet = excel_init.Sheets("DLC97")

            Dim writefile_pj As String = System.IO.File.ReadAllText(pj_go)
            ' The ".IN" path swaps the last three characters for "IN", e.g. "case.$PJ" becomes
            ' "case.IN".
            Dim IN_go As String = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            Dim writefile_IN As String = System.IO.File.ReadAllText(IN_go)
            Dim paraname As String
            Dim paravalue As String
            paraname = "CALCULATION" : paravalue = "14"
            dlc_p.process_replace_para(writefile_pj, paraname, paravalue, 1)
            paraname = "CALCN" : paravalue = "14"
            dlc_p.process_replace_para(writefile_IN, paraname, paravalue, 1)

            Dim wind_model As String = 1
            dlc_p.process_wind_model(writefile_pj, wind_model)
            dlc_p.process_wind_model_in(writefile_IN, wind_model)

            dlc_p.process_seismic(writefile_pj)
            dlc_p.process_seismic_in(writefile_IN)

            Dim run_name As String
            ' Data rows start at row 11; column 3 holds the run name, and the first blank name
            ' ends the loop.
            Dim v_index As Integer = 11
            run_name = "run_name"
            ' Seeded with a non-empty value so the first row is always read.
            While run_name <> ""
                run_name = excel_init.Sheets("DLC97").cells(v_index, 3).value
                If run_name <> "" Then
                    paraname = "USPD" : paravalue = excel_init.Sheets("DLC97").cells(v_index, 4).value
                    ' The start index is where "MSTART WINDSEL" is found, so the search begins at
                    ' that section rather than at an earlier parameter with the same name.
                    dlc_p.process_replace_para(writefile_pj, paraname, paravalue, writefile_pj.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(writefile_IN, paraname, paravalue, writefile_IN.IndexOf("MSTART WINDSEL"))
                    ' Sheet angles are in degrees and are converted to radians, e.g. 90 gives
                    ' about 1.5708.
                    paraname = "FLINC" : paravalue = excel_init.Sheets("DLC97").cells(v_index, 5).value * (2 * 3.14159 / 360)
                    dlc_p.process_replace_para(writefile_pj, paraname, paravalue, writefile_pj.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(writefile_IN, paraname, paravalue, writefile_IN.IndexOf("MSTART WINDSEL"))
                    paraname = "WDIR" : paravalue = excel_init.Sheets("DLC97").cells(v_index, 7).value * (2 * 3.14159 / 360)
                    dlc_p.process_replace_para(writefile_pj, paraname, paravalue, writefile_pj.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(writefile_IN, paraname, paravalue, writefile_IN.IndexOf("MSTART WINDSEL"))
                    paraname = "WSHEAR" : paravalue = excel_init.Sheets("DLC97").cells(v_index, 6).value
                    dlc_p.process_replace_para(writefile_pj, paraname, paravalue, writefile_pj.IndexOf("MSTART WINDV"))
                    dlc_p.process_replace_para(writefile_IN, paraname, paravalue, writefile_IN.IndexOf("MSTART WINDV"))
                    ' The seismic file is built from eqk_go, the name in column 8 and ".qke", e.g.
                    ' "quake1" gives eqk_go\quake1.qke.
                    paraname = "FNAME" : paravalue = eqk_go + "\" & excel_init.Sheets("DLC97").cells(v_index, 8).value & ".qke"
                    dlc_p.process_replace_para(writefile_pj, paraname, paravalue, writefile_pj.IndexOf("MSTART SEISMIC"))
                    dlc_p.process_replace_para(writefile_IN, paraname, paravalue, writefile_IN.IndexOf("MSTART SEISMIC"))
                    paraname = "SDIR" : paravalue = excel_init.Sheets("DLC97").cells(v_index, 9).value * (2 * 3.14159 / 360)
                    dlc_p.process_replace_para(writefile_pj, paraname, paravalue, writefile_pj.IndexOf("MSTART SEISMIC"))
                    dlc_p.process_replace_para(writefile_IN, paraname, paravalue, writefile_IN.IndexOf("MSTART SEISMIC"))
                    paraname = "STTIME" : paravalue = excel_init.Sheets("DLC97").cells(v_index, 10).value
                    dlc_p.process_replace_para(writefile_pj, paraname, paravalue, writefile_pj.IndexOf("MSTART SEISMIC"))
                    dlc_p.process_replace_para(writefile_IN, paraname, paravalue, writefile_IN.IndexOf("MSTART SEISMIC"))
                    paraname = "OUTSTR" : paravalue = excel_init.Sheets("DLC97").cells(v_index, 11).value
                    dlc_p.process_replace_para(writefile_pj, paraname, paravalue, writefile_pj.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(writefile_IN, paraname, paravalue, writefile_IN.IndexOf("MSTART SIMCON"))
                    paraname = "ENDT" : paravalue = excel_init.Sheets("DLC97").cells(v_index, 12).value
                    dlc_p.process_replace_para(writefile_pj, paraname, paravalue, writefile_pj.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(writefile_IN, paraname, paravalue, writefile_IN.IndexOf("MSTART SIMCON"))
                    ' PATH and RUNNAME are set only in the ".IN" text and point it at this row's
                    ' output folder.
                    dlc_p.process_replace_para(writefile_IN, "PATH", out_go + "\run\DLC97\" + run_name, 1)
                    dlc_p.process_replace_para(writefile_IN, "RUNNAME", run_name, 1)

                    ' CreateDirectory does not fail if the folder already exists, so rerunning
                    ' overwrites the files inside it.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC97\" + run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLC97\" + run_name + "\" + run_name + ".$PJ", writefile_pj)
                    System.IO.File.WriteAllText(out_go + "\run\DLC97\" + run_name + "\" + "dtbladed.IN", writefile_IN)

                End If
                ' Blank-name rows are skipped by the If above, but the loop still advances and
                ' then stops.
                v_index = v_index + 1
            End While

        Finally
            ' Disabling alerts lets Quit close the unsaved workbook without a save prompt.
            excelapp.DisplayAlerts = False
            excelapp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excelapp)
            ' Forcing a collection clears remaining COM references so Excel can exit.
            System.GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = culture_0
        End Try
    End Sub

End Module
