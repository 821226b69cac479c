' Builds one Bladed run per spreadsheet row for load case DLC81a by editing a $PJ project text and
' its matching IN text, then writing both into a per-run folder. Common settings are applied once
' to both texts, and the results become templates. Each row of sheet DLC81a then fills a fresh
' copy of those templates from its cells. The loop stops at the first blank run name, and Excel is
' shut down in the Finally block.
Imports Microsoft.Office.Interop
'Op tuong tu ham dlc81a_iec nhung bo qua buoc laydata cua file IN
Module dlc81a_iec_1
    Public Sub process_dlc81a_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        'Dinh dang dau thap phan == dau '.'
        Dim current_culture As System.Globalization.CultureInfo
        current_culture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Number-to-string conversions below use the thread culture, so en-US makes decimals print
        ' with '.'; the original culture is restored in Finally.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim excel As Excel.Application = CreateObject("Excel.Application")
        Try
            excel.Visible = False
            Dim workBD As Excel.Workbook = excel.Workbooks.Open(excel_go)
            Dim sheet As Excel.Worksheet = workBD.Sheets("DLC81a")

            Dim pj_in As String, in_in As String
            Dim i As Integer
            pj_in = IO.File.ReadAllText(pj_go)
            Dim pj_out As String = pj_in
            ' Drops the last three characters of the project path and appends "IN", e.g.
            ' "case.$PJ" becomes "case.IN".
            Dim in_path As String = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            in_in = IO.File.ReadAllText(in_path)
            Dim in_out As String = in_in

            process_replace_para(pj_out, "CALCULATION", "15", 1)
            process_replace_para(in_out, "CALCN", "15", 1)

            Dim wind_model As String
            ' The integer 3 is stored as the string "3" by implicit conversion.
            wind_model = 3
            process_wind_model(pj_out, wind_model)
            process_wind_model_in(in_out, wind_model)

            process_maxbrake(pj_out)
            process_maxbrake(in_out)

            ' The edited texts become templates, so settings applied above are shared by every
            ' run.
            pj_in = pj_out
            in_in = in_out
            i = 11
            Dim run_name As String
            run_name = "run_name"
            ' Rows are read from row 11 downward; column 3 holds the run name, and the first empty
            ' cell ends the loop without writing a run.
            While run_name <> ""
                run_name = workBD.Sheets("DLC81a").cells(i, 3).value
                ' Each row restarts from the templates, so one row's edits never carry into the
                ' next.
                pj_out = pj_in
                in_out = in_in
                If run_name <> "" Then
                    Dim value As String
                    value = workBD.Sheets("DLC81a").cells(i, 4).value
                    ' The search start is the index of the section header, so the parameter is
                    ' matched after that header.
                    process_replace_para(pj_out, "UBAR", value, pj_out.IndexOf("MSTART WINDSEL")) 'chi can 1 phep tim thay dau tien
                    process_replace_para(in_out, "UBAR", value, in_out.IndexOf("MSTART WINDSEL"))

                    ' Turbulence intensities in columns 6 to 8 are percentages, e.g. 16 becomes
                    ' 0.16; the Double result is turned back into a String using en-US.
                    value = workBD.Sheets("DLC81a").cells(i, 6).value / 100
                    process_replace_para(pj_out, "TI", value, pj_out.IndexOf("MSTART WINDSEL")) 'chi can 1 phep tim thay dau tien
                    process_replace_para(in_out, "TI", value, in_out.IndexOf("MSTART WINDSEL"))

                    value = workBD.Sheets("DLC81a").cells(i, 7).value / 100
                    process_replace_para(pj_out, "TI_V", value, pj_out.IndexOf("MSTART WINDSEL")) 'chi can 1 phep tim thay dau tien
                    process_replace_para(in_out, "TI_V", value, in_out.IndexOf("MSTART WINDSEL"))

                    value = workBD.Sheets("DLC81a").cells(i, 8).value / 100
                    process_replace_para(pj_out, "TI_W", value, pj_out.IndexOf("MSTART WINDSEL")) 'chi can 1 phep tim thay dau tien
                    process_replace_para(in_out, "TI_W", value, in_out.IndexOf("MSTART WINDSEL"))

                    ' Angles in degrees are converted to radians with pi truncated to 3.14159,
                    ' e.g. 90 gives 1.5707955.
                    value = workBD.Sheets("DLC81a").cells(i, 9).value * (3.14159 / 180)
                    process_replace_para(pj_out, "FLINC", value, pj_out.IndexOf("MSTART WINDSEL")) 'chi can 1 phep tim thay dau tien
                    process_replace_para(in_out, "FLINC", value, in_out.IndexOf("MSTART WINDSEL"))

                    value = workBD.Sheets("DLC81a").cells(i, 10).value * (3.14159 / 180)
                    process_replace_para(pj_out, "WDIR", value, pj_out.IndexOf("MSTART WINDSEL")) 'chi can 1 phep tim thay dau tien
                    process_replace_para(in_out, "WDIR", value, in_out.IndexOf("MSTART WINDSEL"))

                    ' Wind file path is wind_go\DLC81\<column 4, the same mean wind speed used for
                    ' UBAR>\<column 11>.wnd.
                    value = wind_go & "\DLC81\" & workBD.Sheets("DLC81a").cells(i, 4).value & "\" & workBD.Sheets("DLC81a").cells(i, 11).value & ".wnd"
                    process_replace_para(pj_out, "WINDF", value, pj_out.IndexOf("MSTART WINDSEL")) 'chi can 1 phep tim thay dau tien
                    process_replace_para(in_out, "WINDF", value, in_out.IndexOf("MSTART WINDSEL"))

                    value = workBD.Sheets("DLC81a").cells(i, 12).value
                    process_replace_para(pj_out, "WSHEAR", value, pj_out.IndexOf("MSTART WINDV"))
                    process_replace_para(in_out, "WSHEAR", value, in_out.IndexOf("MSTART WINDV"))

                    value = workBD.Sheets("DLC81a").cells(i, 14).value
                    process_replace_para(pj_out, "OUTSTR", value, pj_out.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_out, "OUTSTR", value, in_out.IndexOf("MSTART SIMCON"))

                    value = workBD.Sheets("DLC81a").cells(i, 15).value
                    process_replace_para(pj_out, "ENDT", value, pj_out.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_out, "ENDT", value, in_out.IndexOf("MSTART SIMCON"))

                    value = workBD.Sheets("DLC81a").cells(i, 13).value * (3.14159 / 180)
                    process_replace_para(pj_out, "PARKAZIM", value, pj_out.IndexOf("MSTART PLOAD")) 'chi can 1 phep tim thay dau tien
                    process_replace_para(in_out, "PARKAZIM", value, in_out.IndexOf("MSTART PLOAD"))

                    ' PATH and RUNNAME are set only in the IN text, pointing it at this run's
                    ' output folder.
                    process_replace_para(in_out, "PATH", out_go & "\run\DLC81a\" & run_name, 1)
                    process_replace_para(in_out, "RUNNAME", run_name, 1)

                    ' The folder is created before writing; if it already exists, existing files
                    ' with these names are overwritten.
                    IO.Directory.CreateDirectory(out_go & "\run\DLC81a\" & run_name)
                    IO.File.WriteAllText(out_go & "\run\DLC81a\" & run_name & "\" & run_name & ".$PJ", pj_out)
                    IO.File.WriteAllText(out_go & "\run\DLC81a\" & run_name & "\dtbladed.IN", in_out)
                End If
                i = i + 1
            End While

        Finally
            'Release COM
            excel.DisplayAlerts = False
            excel.Quit()
            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excel)
            GC.Collect()
            'Tra lai dau thap phan ban dau
            System.Threading.Thread.CurrentThread.CurrentCulture = current_culture
        End Try
    End Sub
End Module
