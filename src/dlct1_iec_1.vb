''' <summary>
''' Turns one project template into a separate model file for each filled row of the DLCT1 sheet in
''' an Excel workbook, reading the template once and opening the workbook through Excel automation.
''' Two global edits are applied first: a value of 10 after CALCULATION, and the wind model. Then,
''' from row 11 down to the first empty run name in column C, cell values are written over keywords
''' in the WINDSEL, WINDV, SAFETYSYSTEM and SIMCON sections by the shared replace routines. The text
''' is saved under out_go\run\DLCT1\&lt;run name&gt;. Excel is shut down and the thread culture is
''' restored in the Finally block.
''' </summary>
Module dlct1_iec_1
    Public Sub process_dlct1_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        Dim old_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers from cells, including the products below, become strings through implicit
        ' conversion, which follows the thread culture; en-US gives a period as the decimal
        ' separator whatever the machine's regional settings are.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim content_pj As String
        Dim run_name As String
        Dim str_repl As String
        Dim str_para As String
        Dim str_model As String
        Dim row_no As Integer

        ' Excel is started before the Try, so if CreateObject fails, the Finally cleanup never
        ' runs.
        Dim app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim workbook As Microsoft.Office.Interop.Excel.Workbook
        Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet
        Try
            app.Visible = False
            workbook = app.Workbooks.Open(excel_go)
            ' Sheets throws if the workbook has no DLCT1 sheet. Such a failure still reaches the
            ' Finally block and shuts Excel down.
            worksheet = workbook.Sheets("DLCT1")

            ' The template is read once into content_pj and never reloaded, so each row edits the
            ' text left by the previous row.
            content_pj = System.IO.File.ReadAllText(pj_go)

            'replace the DLC code
            str_repl = "CALCULATION"
            str_para = "10"
            ' Unlike the per-row calls, this passes a fixed position of 1 rather than the offset
            ' of a section marker.
            process_replace_para(content_pj, str_repl, str_para, 1)

            'replace the wind model
            str_model = 4
            process_wind_model(content_pj, str_model)

            row_no = 11
            ' The placeholder only lets the loop be entered the first time; the real value is read
            ' at the top of each pass.
            run_name = "run_name"
            While run_name <> ""
                'initial the loop
                run_name = workbook.Sheets("DLCT1").cells(row_no, 3).value
                If run_name <> "" Then

                    'replace the wind field start time
                    str_repl = "WSSTRT"
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 4).value
                    ' The marker offset is looked up again on every call, because earlier edits
                    ' can shift it. IndexOf returns -1 if the marker is missing.
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART WINDSEL"))

                    'replace the wind field amplification
                    str_repl = "WSAMP"
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 8).value
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART WINDSEL"))

                    'replace the wind type
                    str_repl = "WSTYPE"
                    str_para = "X"
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART WINDSEL"))

                    'replace the wind inhomogeneity profile
                    str_repl = "WSTIMEP"
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 10).value
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART WINDSEL"))

                    'replace the wind time
                    str_repl = "WSSTIME"
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 11).value
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART WINDSEL"))

                    'replace the initial inflow angle
                    str_repl = "FLINC"
                    ' The product is a Double, so its string form depends on the en-US culture set
                    ' above.
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 12).value * 0.01745327777777778
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART WINDSEL"))

                    'replace the direction of vertical shear
                    str_repl = "DIRSTRT"
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 13).value * 0.01745327777777778
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART WINDSEL"))

                    'replace the wind shear exponent
                    str_repl = "WSHEAR"
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 14).value
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART WINDV"))

                    'replace the wind direction
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 15).value * 0.01745327777777778
                    ' No keyword is set here; the converted angle goes to process_azimuth_initial
                    ' instead.
                    process_azimuth_initial(content_pj, str_para)

                    'replace the activate safety system
                    str_repl = "TIMEON"
                    str_para = "-1"
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART SAFETYSYSTEM"))

                    'replace the time for activation of safety disarm
                    str_repl = "TIMEVAL"
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 16).value
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART SAFETYSYSTEM"))

                    'replace the output string
                    str_repl = "OUTSTR"
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 17).value
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART SIMCON"))

                    'replace the end time
                    str_repl = "ENDT"
                    str_para = workbook.Sheets("DLCT1").cells(row_no, 18).value
                    process_replace_para(content_pj, str_repl, str_para, content_pj.IndexOf("MSTART SIMCON"))

                    ' write out the model file
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLCT1\" + run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLCT1\" + run_name + "\" + run_name + ".$PJ", content_pj)
                End If

                ' Empty rows also advance the counter, but the loop condition then ends the scan.
                row_no += 1
            End While
        Finally
            ' With alerts off, Quit closes the unsaved workbook without prompting.
            app.DisplayAlerts = False
            app.Quit()
            Runtime.InteropServices.Marshal.ReleaseComObject(app)
            app = Nothing
            workbook = Nothing
            worksheet = Nothing
            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' exit.
            GC.Collect()

            ' This runs even after an exception, so callers get their original culture back.
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
        Exit Sub
    End Sub
End Module
