' Builds one simulation run folder per row of the "DLC71a" worksheet in an Excel workbook. It
' starts from a template project file and its companion .IN file. Both template texts get fixed
' calculation and wind-model settings once, and each row then starts again from those edited
' templates. Row values for wind, shear, simulation control and pitch are written into both texts
' through the shared helper routines, and the pair is saved in a folder named after the row's run
' name. Excel is quit and the thread culture restored in the Finally block, even when a step
' fails.
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports Microsoft.Office.Interop.Excel

Module DLC71a_iec_1

    Public Sub process_dlc71a_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        Dim oldCI As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Numbers become strings when assigned to para_value, so the en-US culture keeps a "."
        ' decimal separator in the written files; the previous culture is put back at the end.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Dim pj_run As String
        Dim in_run As String
        Dim Proj_models As String
        Dim Proj_models_in As String
        Dim run_name As String
        Dim para_value As String
        Dim para_name As String

        Dim row_in_excel As Integer

        ' Excel is started late-bound before the Try, so a failure here skips the cleanup. Any
        ' failure after this point still reaches the Finally block, which quits Excel.
        Dim xlapp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            xlapp.Visible = False
            Dim xlwb As Microsoft.Office.Interop.Excel.Workbook = xlapp.Workbooks.Open(excel_go)
            Dim xlwssheet As Worksheet = CType(xlwb.Sheets("DLC71a"), Microsoft.Office.Interop.Excel.Worksheet)

            Proj_models = System.IO.File.ReadAllText(pj_go)
            pj_run = Proj_models
            Dim in_path As String
            ' Swaps the last three characters of the project path for "IN". For example,
            ' "C:\jobs\case.$PJ" becomes "C:\jobs\case.IN". This assumes a three-character
            ' extension.
            in_path = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            Proj_models_in = System.IO.File.ReadAllText(in_path)
            in_run = Proj_models_in

            para_name = "CALCULATION"

            para_value = "14"

            ' These setup calls pass 1 as the position argument. The per-row calls instead pass
            ' the IndexOf result for an "MSTART" header. IndexOf returns -1 when that header is
            ' missing.
            process_replace_para(pj_run, para_name, para_value, 1)

            ' The .IN file uses CALCN as the name for the setting called CALCULATION in the
            ' project file.
            para_name = "CALCN"

            para_value = "14"

            process_replace_para(in_run, para_name, para_value, 1)

            ' Assigning the number 3 to a String gives the text "3".
            Dim wind_model As String = 3

            process_wind_model(pj_run, wind_model)


            process_wind_model_in(in_run, wind_model)
            ' Storing the edited texts back makes the calculation and wind-model changes part of
            ' the template that every row starts from.
            Proj_models = pj_run
            Proj_models_in = in_run

            row_in_excel = 11
            run_name = "run_name"

            ' run_name starts non-empty so the loop is entered. Rows are read from row 11 and stop at
            ' the first empty run name in column 3, so rows after a gap are skipped.
            Do While run_name <> ""

                ' An empty cell returns Nothing. VB compares Nothing as equal to "", so an empty
                ' cell both skips the If block and ends the loop.
                run_name = xlwb.Sheets("DLC71a").cells(row_in_excel, 3).value


                ' Each row restarts from the template texts, so a value set for one row cannot
                ' carry into the next.
                pj_run = Proj_models
                in_run = Proj_models_in
                If run_name <> "" Then

                    para_name = "UBAR"

                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 4).value


                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI"

                    ' Columns 6 to 8 are percentages turned into fractions; 16 becomes 0.16,
                    ' written with a "." because of the en-US culture.
                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 6).value / 100


                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"

                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 7).value / 100


                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"

                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 8).value / 100


                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"

                    ' Degrees are converted to radians with 3.14159/180; 8 degrees gives about
                    ' 0.139626.
                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 9).value * (3.14159 / 180)


                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"

                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 10).value * (3.14159 / 180)


                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "WINDF"

                    ' The wind file path uses column 4 (the value also written as UBAR) as a
                    ' subfolder and column 11 as the file name. Examples:
                    ' wind_go\DLC63(71_82)\<col4>\<col11>.wnd.
                    para_value = wind_go & "\DLC63(71_82)\" & xlwb.Sheets("DLC71a").cells(row_in_excel, 4).value & "\" & xlwb.Sheets("DLC71a").cells(row_in_excel, 11).value & ".wnd"


                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"

                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 12).value


                    ' Shear is placed relative to the WINDV section rather than WINDSEL.
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDV"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDV"))


                    para_name = "OUTSTR"

                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 14).value


                    ' OUTSTR and ENDT are tied to the SIMCON section.
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"

                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 15).value


                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART SIMCON"))

                    ' Column 13 in radians followed by two zeros. For example, 90 degrees gives
                    ' "1.570795, 0, 0".
                    para_value = xlwb.Sheets("DLC71a").cells(row_in_excel, 13).value * (3.14159 / 180) & ", 0, 0"

                    process_pitch_seizure(pj_run, para_value)
                    process_pitch_seizure_in(in_run, para_value)

                    ' PATH and RUNNAME are set only in the .IN text, so the .IN file points at
                    ' this row's own output folder.
                    process_replace_para(in_run, "PATH", out_go & "\run\DLC71a\" & run_name, 1)
                    process_replace_para(in_run, "RUNNAME", run_name, 1)

                    ' CreateDirectory also makes missing parent folders and does nothing if the
                    ' folder exists. WriteAllText then overwrites any earlier files from a rerun.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC71a\" & run_name)

                    System.IO.File.WriteAllText(out_go & "\run\DLC71a\" & run_name & "\" & run_name & ".$PJ", pj_run)
                    System.IO.File.WriteAllText(out_go & "\run\DLC71a\" & run_name & "\" & "dtbladed.IN", in_run)

                End If

                row_in_excel = row_in_excel + 1

            Loop

        Finally
            ' Turning alerts off keeps Quit from stopping at a prompt, such as one about the open
            ' workbook.
            xlapp.DisplayAlerts = False
            xlapp.Quit()

            ' Releasing the COM reference and then collecting lets the runtime let go of Excel
            ' rather than waiting for a later collection.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)

            GC.Collect()

            ' The culture is restored even when an exception leaves the loop early.
            Thread.CurrentThread.CurrentCulture = oldCI
        End Try
    End Sub

End Module
