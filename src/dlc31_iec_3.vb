''' <summary>
''' Generates one simulation setup per row of the "DLC31" worksheet, starting from a project file
''' and its companion .IN file. Both texts first get the same shared edits through the dlc_p
''' helpers: calculation type 13, wind type 1, wave model 0, current, tide and startup settings. The
''' edited texts are then kept as templates. Each non-empty row from row 15 down copies the
''' templates, writes that row's values into the matching sections and saves the pair into its own
''' folder. Excel is opened hidden, and the thread culture is switched to en-US; both are undone in
''' the Finally block whatever happens.
''' </summary>
Module dlc31_iec_3

    Public Sub process_dlc31_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)

        Dim old_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US culture, numbers converted to strings for the text files, such as the scaled
        ' column values, use a period as the decimal separator whatever the machine's settings
        ' are.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim pj, pj_p, in_text As String
        Dim in_go As String
        '//////////////////////excel processing////////////////////
        Dim ex_app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            ex_app.Visible = False
            Dim ex_book As Microsoft.Office.Interop.Excel.Workbook = ex_app.Workbooks.Open(excel_go)
            Dim dlc_sheet As Microsoft.Office.Interop.Excel.Worksheet = ex_book.Sheets("DLC31")

            pj = System.IO.File.ReadAllText(pj_go)
            pj_p = pj
            ' The last three characters of pj_go are replaced with "IN", so "model.$PJ" becomes
            ' "model.IN". This assumes the project path ends in a three-character suffix.
            in_go = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            in_text = System.IO.File.ReadAllText(in_go)
            Dim in_run As String = in_text

            Dim para, para_value As String
            para = "CALCULATION" : para_value = "13"
            ' The project file and the .IN file name the calculation setting differently
            ' (CALCULATION and CALCN), but both are given the value 13. Both edits start their
            ' search at position 1.
            dlc_p.process_replace_para(pj_p, para, para_value, 1)
            dlc_p.process_calculation_type(pj_p, para_value)
            para = "CALCN" : para_value = "13"
            dlc_p.process_replace_para(in_run, para, para_value, 1)
            dlc_p.process_calculation_type(in_run, para_value)
            'since the wind model for dlc31 is the same, 
            'set the wind type here
            Dim wind_type As String = 1
            dlc_p.process_wind_model(pj_p, wind_type)
            dlc_p.process_wind_model_in(in_run, wind_type)

            dlc_p.process_wave_model(pj_p, 0)
            dlc_p.process_wave_model_in(in_run, 0)
            dlc_p.process_current_model(pj_p)
            dlc_p.process_current_model_in(in_run)
            dlc_p.process_tide_model(pj_p)
            dlc_p.process_tide_model_in(in_run)

            ' Cells (3,15) and (4,15) are read once and apply to every run. The second value is
            ' multiplied by the same factor used on the angle columns below.
            dlc_p.process_startup_model(pj_p, ex_book.Sheets("DLC31").cells(3, 15).value, ex_book.Sheets("DLC31").cells(4, 15).value * 0.01745327777777778)
            dlc_p.process_startup_model_in(in_run, ex_book.Sheets("DLC31").cells(3, 15).value, ex_book.Sheets("DLC31").cells(4, 15).value * 0.01745327777777778)


            ' The edited texts become the base templates. Each row starts from a fresh copy of
            ' them, so one row's values never carry over into the next row.
            pj = pj_p
            in_text = in_run
            Dim i As Integer
            Dim run_name As String
            i = 15
            run_name = "run_name"
            ' The placeholder "run_name" is not empty, so the loop always runs at least once. The
            ' loop ends at the first row whose column 3 is empty.
            Do While run_name <> ""

                ' An empty cell gives Nothing, and VB treats Nothing as equal to "". That ends the
                ' loop after the current pass, and the If below skips writing any files for that
                ' pass.
                run_name = ex_book.Sheets("DLC31").cells(i, 3).value
                pj_p = pj
                in_run = in_text
                dlc_p.process_run_name(pj_p, run_name)
                dlc_p.process_run_name(in_run, run_name)
                If run_name <> "" Then
                    para = "USPD"
                    para_value = ex_book.Sheets("DLC31").cells(i, 4).value
                    ' The fourth argument is the offset of the section marker in the current copy.
                    ' Wind-speed values are tied to the MSTART WINDSEL block, while the header
                    ' edits above pass 1.
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para = "FLINC"
                    ' Columns 5, 13 and 14 are scaled by this factor before they are written; the
                    ' other columns are written as read.
                    para_value = ex_book.Sheets("DLC31").cells(i, 5).value * 0.01745327777777778
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para = "WSHEAR"
                    para_value = ex_book.Sheets("DLC31").cells(i, 6).value
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART WINDV"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART WINDV"))

                    para = "IDUM"
                    para_value = ex_book.Sheets("DLC31").cells(i, 7).value
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART WAVE"))

                    para = "HS"
                    para_value = ex_book.Sheets("DLC31").cells(i, 8).value
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART WAVE"))

                    para = "TP"
                    para_value = ex_book.Sheets("DLC31").cells(i, 9).value
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART WAVE"))

                    para = "GAMMA"
                    para_value = ex_book.Sheets("DLC31").cells(i, 10).value
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART WAVE"))

                    '//////////////////////////////////////////////////////////
                    para = "TIDE"
                    para_value = ex_book.Sheets("DLC31").cells(i, 11).value
                    ' Tide uses its own update routines instead of process_replace_para. Column 12
                    ' is not read for any row.
                    dlc_p.process_tide_update(pj_p, para, para_value)
                    dlc_p.process_tide_update_in(in_run, para, para_value)

                    para = "WDIR"
                    para_value = ex_book.Sheets("DLC31").cells(i, 13).value * 0.01745327777777778
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para = "MUW"
                    para_value = ex_book.Sheets("DLC31").cells(i, 14).value * 0.01745327777777778
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART WAVE"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART WAVE"))

                    '/////////////////////simulation setting///////////////////////////////////////?
                    para = "OUTSTR"
                    para_value = ex_book.Sheets("DLC31").cells(i, 15).value
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART SIMCON"))

                    ' The column 16 value goes straight to process_supervisor_on with no parameter
                    ' name. The same value is applied to both texts.
                    para_value = ex_book.Sheets("DLC31").cells(i, 16).value
                    dlc_p.process_supervisor_on(pj_p, para_value)
                    dlc_p.process_supervisor_on(in_run, para_value)

                    '//////////////////////////////////////////////////////
                    para = "ENDT"
                    para_value = ex_book.Sheets("DLC31").cells(i, 17).value
                    dlc_p.process_replace_para(pj_p, para, para_value, pj_p.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(in_run, para, para_value, in_run.IndexOf("MSTART SIMCON"))
                    '............................................................

                    dlc_p.process_replace_para(in_run, "PATH", out_go & "\run\DLC31\" & run_name, 1)
                    dlc_p.process_replace_para(in_run, "RUNNAME", run_name, 1)

                    ' CreateDirectory does nothing if the folder already exists. WriteAllText
                    ' overwrites any earlier files with the same run name.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC31\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC31\" & run_name & "\" & run_name & ".$PJ", pj_p)
                    System.IO.File.WriteAllText(out_go & "\run\DLC31\" & run_name & "\dtbladed.IN", in_run)

                End If
                i = i + 1
            Loop

        Finally
            ' Alerts are turned off so that Quit does not stop on a prompt about the workbook that
            ' is still open.
            ex_app.DisplayAlerts = False
            ex_app.Quit()
            ' The COM reference is released and a collection is forced so the hidden Excel process
            ' can exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(ex_app)
            GC.Collect()

            ' The caller's culture is restored even if a file or worksheet step threw an
            ' exception.
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub

End Module
