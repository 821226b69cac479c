Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports Microsoft.Office.Interop.Excel

Module DLC71a_iec_1

    Public Sub process_dlc71a_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        Dim oldCI As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Numbers become strings when assigned to read_in_line, so the en-US culture keeps a "."
        ' decimal separator in the written files; the previous culture is put back at the end.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Dim old_name As String
        Dim old_name_in As String
        Dim Proj_models As String
        Dim Proj_models_in As String
        Dim read_line As String
        Dim read_in_line As String
        Dim line_proj_in As String

        Dim row_in_excel As Integer

        Dim xlapp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            xlapp.Visible = False
            Dim xlwb As Microsoft.Office.Interop.Excel.Workbook = xlapp.Workbooks.Open(excel_go)
            Dim xlwssheet As Worksheet = CType(xlwb.Sheets("DLC71a"), Microsoft.Office.Interop.Excel.Worksheet)

            Proj_models = System.IO.File.ReadAllText(pj_go)
            old_name = Proj_models
            Dim in_path As String
            ' The input file path swaps the last three characters of the project path for "IN", so
            ' "base.$PJ" becomes "base.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            Proj_models_in = System.IO.File.ReadAllText(in_path)
            old_name_in = Proj_models_in

            line_proj_in = "CALCULATION"

            read_in_line = "14"

            process_replace_para(old_name, line_proj_in, read_in_line, 1)

            line_proj_in = "CALCN"

            read_in_line = "14"

            process_replace_para(old_name_in, line_proj_in, read_in_line, 1)

            Dim wind_model As String = 3

            process_wind_model(old_name, wind_model)


            process_wind_model_in(old_name_in, wind_model)
            ' These copies, with the calculation type and wind model already set, are the template
            ' that each row starts again from.
            Proj_models = old_name
            Proj_models_in = old_name_in

            row_in_excel = 11
            read_line = "run_name"

            ' read_line starts non-empty so the loop is entered. Rows are read from row 11 and stop at
            ' the first empty run name in column 3, so rows after a gap are skipped.
            Do While read_line <> ""

                read_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 3).value


                old_name = Proj_models
                old_name_in = Proj_models_in
                If read_line <> "" Then

                    line_proj_in = "UBAR"

                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 4).value


                    ' The search starts at the WINDSEL block so the key found is the one inside that
                    ' block.
                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART WINDSEL"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART WINDSEL"))

                    line_proj_in = "TI"

                    ' Turbulence is entered as a percentage, so 12 becomes 0.12.
                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 6).value / 100


                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART WINDSEL"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART WINDSEL"))

                    line_proj_in = "TI_V"

                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 7).value / 100


                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART WINDSEL"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART WINDSEL"))

                    line_proj_in = "TI_W"

                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 8).value / 100


                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART WINDSEL"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART WINDSEL"))

                    line_proj_in = "FLINC"

                    ' Degrees become radians, so 8 becomes 8 * 3.14159 / 180 = 0.13963.
                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 9).value * (3.14159 / 180)


                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART WINDSEL"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART WINDSEL"))

                    line_proj_in = "WDIR"

                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 10).value * (3.14159 / 180)


                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART WINDSEL"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART WINDSEL"))

                    line_proj_in = "WINDF"

                    ' Column 4 is both the mean wind speed and the folder name, giving
                    ' wind_go\DLC63(71_82)\<speed>\<column 11>.wnd.
                    read_in_line = wind_go & "\DLC63(71_82)\" & xlwb.Sheets("DLC71a").cells(row_in_excel, 4).value & "\" & xlwb.Sheets("DLC71a").cells(row_in_excel, 11).value & ".wnd"


                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART WINDSEL"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART WINDSEL"))

                    line_proj_in = "WSHEAR"

                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 12).value


                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART WINDV"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART WINDV"))


                    line_proj_in = "OUTSTR"

                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 14).value


                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART SIMCON"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART SIMCON"))

                    line_proj_in = "ENDT"

                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 15).value


                    process_replace_para(old_name, line_proj_in, read_in_line, old_name.IndexOf("MSTART SIMCON"))
                    process_replace_para(old_name_in, line_proj_in, read_in_line, old_name_in.IndexOf("MSTART SIMCON"))

                    ' The seized pitch angle in column 13 is converted to radians, and ", 0, 0" is
                    ' appended after it.
                    read_in_line = xlwb.Sheets("DLC71a").cells(row_in_excel, 13).value * (3.14159 / 180) & ", 0, 0"

                    process_pitch_seizure(old_name, read_in_line)
                    process_pitch_seizure_in(old_name_in, read_in_line)

                    ' Only the .IN file receives the output path and run name.
                    process_replace_para(old_name_in, "PATH", out_go & "\run\DLC71a\" & read_line, 1)
                    process_replace_para(old_name_in, "RUNNAME", read_line, 1)

                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC71a\" & read_line)

                    System.IO.File.WriteAllText(out_go & "\run\DLC71a\" & read_line & "\" & read_line & ".$PJ", old_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC71a\" & read_line & "\" & "dtbladed.IN", old_name_in)

                End If

                row_in_excel = row_in_excel + 1

            Loop

        Finally
            ' Alerts are turned off so Quit does not prompt about the workbook.
            xlapp.DisplayAlerts = False
            xlapp.Quit()

            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)

            GC.Collect()

            Thread.CurrentThread.CurrentCulture = oldCI
        End Try
    End Sub

End Module
