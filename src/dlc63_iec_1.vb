' Generates one pair of simulation input files for each row of the DLC63 worksheet in an Excel
' workbook. The .$PJ text at pj_go and a companion .IN file are read once, given fixed calculation
' and wind-model settings, and kept as templates. Each row from 11 down to the first empty run
' name fills fresh copies of both templates through process_replace_para and writes them into a
' per-run folder under out_go. Excel is shut down and the thread culture restored even when a step
' fails.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Module dlc63_iec_1
    Sub process_dlc63_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim cultureinfo_initial As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Number-to-string conversions below, such as the divided TI values, follow the current
        ' culture, so en-US gives a period as decimal separator in the written files.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim Excel As Excel.Application = CreateObject("Excel.Application")
        Try
            Excel.Visible = False
            Dim Workbook As Excel.Workbook = Excel.Workbooks.Open(excel_go)
            Dim insheet As Excel.Worksheet = Workbook.Sheets("DLC63")
            Dim para_in, para_out, para_in_load, para_out_load, run_name, para_name, para_value As String
            Dim in_path As String
            Dim row As Integer
            para_in = IO.File.ReadAllText(pj_go)
            para_out = para_in
            ' Drops the last three characters and appends IN, so C:\a\x.$PJ becomes C:\a\x.IN; a
            ' three-character extension is assumed.
            in_path = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            para_in_load = IO.File.ReadAllText(in_path)
            para_out_load = para_in_load
            para_name = "CALCULATION"
            para_value = "14"
            ' Both templates receive the calculation setting, under a different keyword in each
            ' file, searched from position 1.
            process_replace_para(para_out, para_name, para_value, 1)
            para_name = "CALCN"
            para_value = "14"
            process_replace_para(para_out_load, para_name, para_value, 1)
            Dim wind_mod As String = 3
            process_wind_model(para_out, wind_mod)
            process_wind_model_in(para_out_load, wind_mod)
            ' Whatever the preceding calls left in the working strings becomes the template every
            ' row starts from.
            para_in = para_out
            para_in_load = para_out_load
            row = 11
            run_name = "run_name"
            ' run_name is preset to a non-empty value only so the loop is entered; it ends after
            ' reading the first empty cell in column 3, which writes nothing.
            While Not run_name = ""
                run_name = Workbook.Sheets("DLC63").cells(row, 3).value
                ' Resetting from the templates keeps one row's replacements from carrying into the
                ' next.
                para_out = para_in
                para_out_load = para_in_load
                If Not run_name = "" Then
                    'Ubar
                    para_name = "UBAR"
                    para_value = Workbook.Sheets("DLC63").cells(row, 4).value
                    ' Starting the search at the MSTART WINDSEL block aims the replacement at the
                    ' key inside that section rather than an earlier match of the same name.
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART WINDSEL"))
                    'TI
                    para_name = "TI"
                    ' Percent cells become fractions, for example 15 becomes 0.15.
                    para_value = Workbook.Sheets("DLC63").cells(row, 6).value / 100
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART WINDSEL"))
                    'TI_V
                    para_name = "TI_V"
                    para_value = Workbook.Sheets("DLC63").cells(row, 7).value / 100
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART WINDSEL"))
                    'TI_W
                    para_name = "TI_W"
                    para_value = Workbook.Sheets("DLC63").cells(row, 8).value / 100
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART WINDSEL"))
                    'FLINC
                    para_name = "FLINC"
                    para_value = Workbook.Sheets("DLC63").cells(row, 9).value * 0.01745327777777778
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART WINDSEL"))
                    'WDIR
                    para_name = "WDIR"
                    para_value = Workbook.Sheets("DLC63").cells(row, 10).value * 0.01745327777777778
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART WINDSEL"))
                    'WINDF
                    para_name = "WINDF"
                    ' With wind_go W, column 4 holding 10 and column 11 holding s1, this gives
                    ' W\DLC63(71_82)\10\s1.wnd, grouping wind files by the UBAR column value.
                    para_value = wind_go + "\DLC63(71_82)\" & Workbook.Sheets("DLC63").cells(row, 4).value & "\" & Workbook.Sheets("DLC63").cells(row, 11).value & ".wnd"
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART WINDSEL"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART WINDSEL"))
                    'WSHEAR
                    para_name = "WSHEAR"
                    para_value = Workbook.Sheets("DLC63").cells(row, 12).value
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART WINDV"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART WINDV"))
                    'OUTSTR
                    para_name = "OUTSTR"
                    para_value = Workbook.Sheets("DLC63").cells(row, 13).value
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART SIMCON"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART SIMCON"))
                    'ENDT
                    para_name = "ENDT"
                    para_value = Workbook.Sheets("DLC63").cells(row, 14).value
                    process_replace_para(para_out, para_name, para_value, para_out.IndexOf("MSTART SIMCON"))
                    process_replace_para(para_out_load, para_name, para_value, para_out_load.IndexOf("MSTART SIMCON"))
                    'Header
                    process_replace_para(para_out_load, "PATH", out_go + "\run\DLC63\" + run_name, 1)
                    process_replace_para(para_out_load, "RUNNAME", run_name, 1)
                    'output
                    IO.Directory.CreateDirectory(out_go + "\run\DLC63\" + run_name)
                    IO.File.WriteAllText(out_go + "\run\DLC63\" + run_name + "\" & run_name + ".$PJ", para_out)
                    IO.File.WriteAllText(out_go + "\run\DLC63\" + run_name + "\" & "dtbladed.IN", para_out_load)
                End If
                row = row + 1
            End While

        Finally
            ' Runs even if opening the workbook or reading a cell failed; suppressing alerts lets
            ' Quit proceed without a save prompt for the open workbook.
            Excel.DisplayAlerts = False
            Excel.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Excel)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = cultureinfo_initial
        End Try

    End Sub
End Module
