' Generates one simulation run folder per row of the "DLC32" sheet in an Excel workbook. It starts
' from a project text and its companion IN text, applies edits common to every run, and keeps the
' result as a template. Each row then restarts from that template and fills in wind, supervisor
' and simulation values from its cells. Both texts are written into a folder named after the row's
' run name. The thread culture is switched to en-US for the whole routine and restored in Finally.
Imports Microsoft.Office.Interop

Module dlc32_iec_1
    Public Sub process_dlc32_iec_1(ByVal pj_go As String, ByVal excel_go As String, _
                                ByVal wind_go As String, ByVal out_go As String)
        Dim path_in, text_in As String
        Dim myCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, decimals turned into strings below, such as 0.16 or row scaling results, use
        ' a period whatever the machine's regional settings are.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim text, runname, pj_run, in_run, parameter, para_value, wind_model As String
        Dim count As Integer

        Dim app As Excel.Application = CreateObject("Excel.Application")
        Try
            app.Visible = False
            Dim workbook As Excel.Workbook = app.Workbooks.Open(excel_go)
            Dim xlsheet As Excel.Worksheet
            xlsheet = workbook.Sheets("DLC32")

            text = System.IO.File.ReadAllText(pj_go)
            pj_run = text

            ' Swaps the last three characters of the project path for "IN", so "case.$PJ" becomes
            ' "case.IN" in the same folder.
            path_in = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            text_in = System.IO.File.ReadAllText(path_in)
            in_run = text_in

            parameter = "CALCULATION"
            para_value = "13"
            process_replace_para(pj_run, parameter, para_value, 1)

            parameter = "CALCN"
            para_value = "13"
            process_replace_para(in_run, parameter, para_value, 1)

            wind_model = 3
            process_wind_model(pj_run, wind_model)
            process_wind_model_in(in_run, wind_model)

            ' Both startup values come from column 16, and the row 4 value is scaled by the same
            ' factor used for FLINC and WDIR.
            process_startup_model(pj_run, workbook.Sheets("DLC32").cells(3, 16).value, workbook.Sheets("DLC32").cells(4, 16).value * 0.01745327777777778)
            process_startup_model_in(in_run, workbook.Sheets("DLC32").cells(3, 16).value, workbook.Sheets("DLC32").cells(4, 16).value * 0.01745327777777778)

            ' Keeps the commonly edited texts as a template; each row copies from here so one
            ' row's replacements never carry into the next.
            text = pj_run
            text_in = in_run

            ' Data rows start at row 11. The seed "run_name" only lets the loop run once; it stops
            ' after the first row whose column 3 is empty, and that row writes nothing.
            count = 11
            runname = "run_name"
            Do While runname <> ""
                runname = workbook.Sheets("DLC32").cells(count, 3).value
                pj_run = text
                in_run = text_in
                If runname <> "" Then
                    parameter = "UBAR"
                    para_value = workbook.Sheets("DLC32").cells(count, 4).value
                    ' The position argument is each text's offset of the "MSTART WINDSEL" marker,
                    ' found fresh because earlier replacements can move it.
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    parameter = "TI"
                    ' Columns 6 to 8 hold percentages, so 16 becomes 0.16.
                    para_value = workbook.Sheets("DLC32").cells(count, 6).value / 100
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    parameter = "TI_V"
                    para_value = workbook.Sheets("DLC32").cells(count, 7).value / 100
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    parameter = "TI_W"
                    para_value = workbook.Sheets("DLC32").cells(count, 8).value / 100
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    parameter = "FLINC"
                    ' Columns 9 and 10 are multiplied by a fixed factor, so 8 becomes about
                    ' 0.1396.
                    para_value = workbook.Sheets("DLC32").cells(count, 9).value * 0.01745327777777778
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    parameter = "WDIR"
                    para_value = workbook.Sheets("DLC32").cells(count, 10).value * 0.01745327777777778
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    parameter = "WINDF"
                    ' The wind file path reuses column 4, the same value written as UBAR, as a
                    ' subfolder, and takes the file name from column 11 with ".wnd" added.
                    para_value = wind_go & "\DLC13(21_22_24_51)\" & workbook.Sheets("DLC32").cells(count, 4).value & "\" & workbook.Sheets("DLC32").cells(count, 11).value & ".wnd"
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    parameter = "WSHEAR"
                    para_value = workbook.Sheets("DLC32").cells(count, 12).value
                    ' WSHEAR is looked up from the "MSTART WINDV" marker, not WINDSEL.
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART WINDV"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART WINDV"))

                    ' Column 13 feeds process_supervisor_on for both texts instead of a named
                    ' parameter replacement.
                    para_value = workbook.Sheets("DLC32").cells(count, 13).value

                    process_supervisor_on(pj_run, para_value)

                    process_supervisor_on(in_run, para_value)

                    parameter = "OUTSTR"
                    para_value = workbook.Sheets("DLC32").cells(count, 14).value
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART SIMCON"))

                    parameter = "ENDT"
                    para_value = workbook.Sheets("DLC32").cells(count, 15).value
                    process_replace_para(pj_run, parameter, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_run, parameter, para_value, in_run.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are written only into the IN text and point it at this
                    ' row's own output folder.
                    process_replace_para(in_run, "PATH", out_go + "\run\DLC32\" + runname, 1)
                    process_replace_para(in_run, "RUNNAME", runname, 1)
                    ' CreateDirectory also makes any missing parent folders and does nothing if
                    ' the folder exists. The two WriteAllText calls then overwrite files left by
                    ' an earlier run with the same name.
                    IO.Directory.CreateDirectory(out_go + "\run\DLC32\" + runname)
                    IO.File.WriteAllText(out_go + "\run\DLC32\" + runname + "\" + runname + ".$PJ", pj_run)
                    IO.File.WriteAllText(out_go + "\run\DLC32\" + runname + "\" + "dtbladed.IN", in_run)

                End If

                count = count + 1
            Loop

        Finally
            ' Turning alerts off before Quit stops Excel from showing a prompt about the workbook,
            ' which would block the hidden instance.
            app.DisplayAlerts = False
            app.Quit()
            ' Releasing the COM reference and forcing a collection frees the runtime's hold on
            ' Excel so its process can exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(app)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = myCulture
        End Try

    End Sub


End Module
