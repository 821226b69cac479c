''' <summary>
''' Builds one simulation run per row of the "DLC21c" worksheet by filling values into copies of a
''' template project file and its matching .IN file. Both templates are read once and given shared
''' settings (calculation code 10 and wind model 3). The edited texts then become the base that
''' every row starts from. For each row, the process_* helpers are given the working text, a
''' parameter name, a value and a search start, usually the index of an "MSTART" section marker.
''' Each run's two files are written to its own folder under out_go\run\DLC21c.
''' </summary>
Module DLC21c_iec_1
    Sub process_dlc21c_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim pj_string, in_string, pj_run, in_run, in_file_string As String
        Dim oldCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Doubles are turned into text when assigned to para_value, so en-US is forced to get "."
        ' as the decimal mark. It is put back at the end, also when the run fails.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim run_name, para_name, para_value, wind_model As String

        Dim Ex As Microsoft.Office.Interop.Excel.Application
        ' Excel is started late-bound and hidden, and the Finally block quits and releases it even
        ' when reading a row or writing a file throws.
        Ex = CreateObject("Excel.Application")
        Try
            Ex.Visible = False
            Dim Wb As Microsoft.Office.Interop.Excel.Workbook
            Dim Sh As Microsoft.Office.Interop.Excel.Worksheet
            Wb = Ex.Workbooks.Open(excel_go)
            Sh = CType(Wb.Sheets("DLC21c"), Microsoft.Office.Interop.Excel.Worksheet)

            pj_string = System.IO.File.ReadAllText(pj_go) : pj_run = pj_string
            ' The .IN path comes from the template path with its last three characters replaced by
            ' "IN". For example, "base.$PJ" becomes "base.IN".
            in_file_string = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_string = System.IO.File.ReadAllText(in_file_string) : in_run = in_string

            ' These settings are applied before the loop, so they end up in every run. They are
            ' searched from index 1, not from a section marker.
            para_name = "CALCULATION" : para_value = "10"
            process_replace_para(pj_run, para_name, para_value, 1)
            para_name = "CALCN" : para_value = "10"
            process_replace_para(in_run, para_name, para_value, 1)

            wind_model = 3
            process_wind_model(pj_run, wind_model)
            process_wind_model_in(in_run, wind_model)

            Dim i As Integer = 11
            ' The commonly edited texts become the per-row templates. run_name is seeded with a
            ' non-empty value only so the loop body runs at least once.
            run_name = "run_name" : pj_string = pj_run : in_string = in_run
            While run_name <> ""
                ' Rows are read from row 11 down, with the run name in column C. The first row
                ' with an empty name ends the loop, so no row after a gap is processed.
                run_name = Wb.Sheets("DLC21c").cells(i, 3).value
                ' Each row is reset to the templates so that no value from the previous row
                ' carries over.
                pj_run = pj_string : in_run = in_string
                If run_name <> "" Then
                    para_name = "UBAR"
                    para_value = Wb.Sheets("DLC21c").cells(i, 4).value
                    ' Starting the search at "MSTART WINDSEL" keeps the name match inside that
                    ' section of the file rather than at an earlier occurrence.
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI"
                    ' Columns F, G and H are read as percentages and divided by 100. For example,
                    ' 16 becomes "0.16" under the culture that was forced above.
                    para_value = Wb.Sheets("DLC21c").cells(i, 6).value / 100
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = Wb.Sheets("DLC21c").cells(i, 7).value / 100
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = Wb.Sheets("DLC21c").cells(i, 8).value / 100
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    para_value = Wb.Sheets("DLC21c").cells(i, 9).value * 0.01745327777777778
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = Wb.Sheets("DLC21c").cells(i, 10).value * 0.01745327777777778
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "WINDF"
                    ' For example, with wind_go "W", column D equal to 12 and column K equal to
                    ' "s1", the value is "W\DLC13(21_22_24_51)\12\s1.wnd". Column D is the same
                    ' cell that supplies UBAR.
                    para_value = wind_go + "\DLC13(21_22_24_51)\" & Wb.Sheets("DLC21c").cells(i, 4).value & "\" & Wb.Sheets("DLC21c").cells(i, 11).value & ".wnd"
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = Wb.Sheets("DLC21c").cells(i, 12).value
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDV"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDV"))


                    ' The column M value goes to the azimuth helpers instead of to
                    ' process_replace_para.
                    para_value = Wb.Sheets("DLC21c").cells(i, 13).value * 0.01745327777777778
                    process_azimuth_initial(pj_run, para_value)
                    process_azimuth_initial_in(in_run, para_value)

                    para_name = "OUTSTR"
                    para_value = Wb.Sheets("DLC21c").cells(i, 14).value
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = Wb.Sheets("DLC21c").cells(i, 16).value
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART SIMCON"))

                    para_value = Wb.Sheets("DLC21c").cells(i, 17).value * 0.01745327777777778
                    ' The single column Q value is repeated three times, separated by commas, for
                    ' the pitch helpers.
                    process_pitch_srunaway(pj_run, para_value + ", " + para_value + ", " + para_value)
                    process_pitch_srunaway_in(in_run, para_value + ", " + para_value + ", " + para_value)

                    para_name = "FAILTIME"
                    para_value = Wb.Sheets("DLC21c").cells(i, 15).value
                    process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART PITCHFAIL"))
                    ' FAILTIME uses a different section marker in each file: "MSTART PITCHFAIL" in
                    ' the project text and "MSTART RTOL" in the .IN text.
                    process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART RTOL"))

                    ' PATH and RUNNAME are set only in the .IN text. Both point at the run's
                    ' output folder.
                    process_replace_para(in_run, "PATH", out_go + "\run\DLC21c\" + run_name, 1)
                    process_replace_para(in_run, "RUNNAME", run_name, 1)

                    ' CreateDirectory succeeds when the folder already exists, and WriteAllText
                    ' replaces any earlier files, so rerunning a row overwrites that run's output.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC21c\" + run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLC21c\" + run_name + "\" + run_name + ".$PJ", pj_run)
                    System.IO.File.WriteAllText(out_go + "\run\DLC21c\" + run_name + "\dtbladed.IN", in_run)
                End If
                i = i + 1
            End While


        Finally
            ' Turning alerts off stops Quit from prompting about the opened workbook.
            ' ReleaseComObject and GC.Collect drop the remaining COM references so the hidden
            ' Excel process can end.
            Ex.DisplayAlerts = False
            Ex.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Ex)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = oldCI
        End Try
    End Sub
End Module
