' Builds one pair of simulation input files for each filled row of the "DLC33" worksheet, starting
' from a template project file and its companion ".IN" file. The single routine reads both
' templates and applies the calculation, wind model and startup settings once to both. It then
' walks the worksheet rows from row 11, restarting each run from those shared templates and
' writing per-run values from fixed columns into them. Each run's pair of files goes into its own
' output folder. Excel automation is shut down and the thread culture is restored in a Finally
' block.
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel


Module dlc33_iec_1
    Sub process_dlc33_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)

        'cancel regional setting
        Dim lastCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Forcing en-US means numbers turned into strings, such as the radian values below, use a
        ' dot as the decimal separator whatever the machine's regional settings are. The previous
        ' culture is put back in Finally.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim excelobj As Excel.Application
        Dim excelworkbook As Excel.Workbook
        Dim excelworksheet As Excel.Worksheet
        Dim wind_model, content As String
        Dim new_p, new_p_in As String
        Dim new_row As Integer
        Dim content_in, new_para, in_path, run_name As String

        Dim para_value As String

        'create excel application and worksheet object
        excelobj = CreateObject("Excel.Application")
        Try
            excelobj.Visible = False
            excelworkbook = excelobj.Workbooks.Open(excel_go)
            excelworksheet = excelworkbook.Sheets("DLC33")

            content = File.ReadAllText(pj_go)
            new_p = content

            ' The companion path replaces the last three characters of the project path with "IN",
            ' so "C:\a\base.$PJ" becomes "C:\a\base.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            content_in = File.ReadAllText(in_path)
            new_p_in = content_in

            'add calculation informaiton
            new_para = "CALCULATION"
            para_value = "13"
            ' The same calculation code 13 goes under different keys in the two files: CALCULATION
            ' in the project text and CALCN in the IN text.
            process_replace_para(new_p, new_para, para_value, 1)
            new_para = "CALCN"
            para_value = "13"
            process_replace_para(new_p_in, new_para, para_value, 1)

            'add wind model information
            If 1 = 1 Then
                ' wind_model is declared String, so the integer 4 is implicitly converted to "4".
                wind_model = 4
                process_wind_model(new_p, wind_model)
                process_wind_model_in(new_p_in, wind_model)
            End If

            'add startup model information
            process_startup_model(new_p, excelworkbook.Sheets("DLC33").cells(4, 20).value, excelworkbook.Sheets("DLC33").cells(5, 20).value * 0.01745327777777778)
            process_startup_model_in(new_p_in, excelworkbook.Sheets("DLC33").cells(4, 20).value, excelworkbook.Sheets("DLC33").cells(5, 20).value * 0.01745327777777778)


            ' The shared edits become the base templates, and every row resets new_p and new_p_in
            ' from them so one run's values never carry into the next.
            content = new_p
            content_in = new_p_in
            new_row = 11
            ' The non-empty seed lets Do Until enter the loop. Processing stops at the first row
            ' with an empty column 3, so any rows after a blank one are ignored.
            run_name = "run_name"
            'new dlc
            Do Until run_name = ""
                run_name = excelworkbook.Sheets("DLC33").cells(new_row, 3).value
                new_p = content
                new_p_in = content_in
                If run_name <> "" Then

                    'add wind speed
                    new_para = "WSSTRT"
                    para_value = excelworkbook.Sheets("DLC33").cells(new_row, 4).value
                    ' The section header's position is looked up separately in each text and
                    ' passed as the position argument, because the two templates need not share a
                    ' layout.
                    process_replace_para(new_p, new_para, para_value, new_p.IndexOf("MSTART WINDSEL"))
                    process_replace_para(new_p_in, new_para, para_value, new_p_in.IndexOf("MSTART WINDSEL"))

                    'add azimu
                    new_para = "DIRAMP"
                    ' Columns 7 and 11 are entered in degrees and stored in radians.
                    para_value = excelworkbook.Sheets("DLC33").cells(new_row, 7).value * 0.01745327777777778
                    process_replace_para(new_p, new_para, para_value, new_p.IndexOf("MSTART WINDSEL"))
                    process_replace_para(new_p_in, new_para, para_value, new_p_in.IndexOf("MSTART WINDSEL"))

                    new_para = "DIRTYPE"
                    para_value = "H"
                    process_replace_para(new_p, new_para, para_value, new_p.IndexOf("MSTART WINDSEL"))
                    process_replace_para(new_p_in, new_para, para_value, new_p_in.IndexOf("MSTART WINDSEL"))

                    new_para = "DIRTIMEP"
                    para_value = excelworkbook.Sheets("DLC33").cells(new_row, 9).value
                    process_replace_para(new_p, new_para, para_value, new_p.IndexOf("MSTART WINDSEL"))
                    process_replace_para(new_p_in, new_para, para_value, new_p_in.IndexOf("MSTART WINDSEL"))

                    new_para = "DIRSTIME"
                    para_value = excelworkbook.Sheets("DLC33").cells(new_row, 10).value
                    process_replace_para(new_p, new_para, para_value, new_p.IndexOf("MSTART WINDSEL"))
                    process_replace_para(new_p_in, new_para, para_value, new_p_in.IndexOf("MSTART WINDSEL"))

                    new_para = "FLINC"
                    para_value = excelworkbook.Sheets("DLC33").cells(new_row, 11).value * 0.01745327777777778
                    process_replace_para(new_p, new_para, para_value, new_p.IndexOf("MSTART WINDSEL"))
                    process_replace_para(new_p_in, new_para, para_value, new_p_in.IndexOf("MSTART WINDSEL"))

                    new_para = "WSHEAR"
                    para_value = excelworkbook.Sheets("DLC33").cells(new_row, 13).value
                    ' Wind shear is placed relative to the MSTART WINDV header instead of WINDSEL.
                    process_replace_para(new_p, new_para, para_value, new_p.IndexOf("MSTART WINDV"))
                    process_replace_para(new_p_in, new_para, para_value, new_p_in.IndexOf("MSTART WINDV"))

                    para_value = excelworkbook.Sheets("DLC33").cells(new_row, 14).value
                    process_supervisor_on(new_p, para_value)
                    process_supervisor_on(new_p_in, para_value)

                    new_para = "OUTSTR"
                    para_value = excelworkbook.Sheets("DLC33").cells(new_row, 15).value
                    process_replace_para(new_p, new_para, para_value, new_p.IndexOf("MSTART SIMCON"))
                    process_replace_para(new_p_in, new_para, para_value, new_p_in.IndexOf("MSTART SIMCON"))

                    new_para = "ENDT"
                    para_value = excelworkbook.Sheets("DLC33").cells(new_row, 16).value
                    process_replace_para(new_p, new_para, para_value, new_p.IndexOf("MSTART SIMCON"))
                    process_replace_para(new_p_in, new_para, para_value, new_p_in.IndexOf("MSTART SIMCON"))

                    ' Only the IN text gets PATH and RUNNAME, both pointing at the per-run output
                    ' folder.
                    process_replace_para(new_p_in, "PATH", out_go & "\run\DLC33\" & run_name, 1)
                    process_replace_para(new_p_in, "RUNNAME", run_name, 1)

                    'Output to text
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC33\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC33\" & run_name & "\" & run_name & ".$PJ", new_p)
                    System.IO.File.WriteAllText(out_go & "\run\DLC33\" & run_name & "\dtbladed.IN", new_p_in)
                End If
                new_row = new_row + 1
            Loop
        Finally
            ' With alerts off, Quit does not prompt about the workbook, which is only read and
            ' never saved. Releasing the COM object and collecting garbage lets the hidden Excel
            ' process exit even after an exception.
            excelobj.DisplayAlerts = False
            excelobj.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excelobj)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = lastCulture
        End Try

    End Sub

End Module
