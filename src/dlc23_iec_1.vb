' Generates one pair of simulation input files for each spreadsheet row of load case DLC23. A
' project text and its matching .IN text are read once and given the edits common to all runs. For
' each row of the DLC23 sheet from row 11, both texts are copied afresh, patched with that row's
' values inside named sections, and written to a folder named after the run. The thread culture is
' forced to en-US for the whole call. Excel is shut down and the culture restored in the Finally
' block, even when a step fails.
Imports Microsoft.Office.Interop

Module dlc23_iec_1

Public Sub process_dlc23_iec_1(pj_go As String, excel_go As String, out_go As String)
    Dim pj As String, pj_run_t As String
    Dim in_text As String, in_path As String
    Dim txt_mes As String
    Dim run_name As String
    Dim para_repl As String, value_repl As String
    Dim row As Integer
    Dim wind_type As String

    'Change global CurrentCulture for the application in Visual Basic NET
    Dim myculture As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
    ' Numbers from the sheet become text by implicit conversion, so en-US keeps a period as the
    ' decimal separator in the written files, whatever the machine's locale.
    System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

    Dim xlApp As Excel.Application
    xlApp = CreateObject("Excel.Application")
    Try
        xlApp.Visible = False

        Dim xlWorkBook As Excel.Workbook
        xlWorkBook = xlApp.Workbooks.Open(excel_go)
        Dim xlWorkSheet As Excel.Worksheet
        xlWorkSheet = xlWorkBook.Sheets("DLC23")

        pj = IO.File.ReadAllText(pj_go)
        pj_run_t = pj
        ' Swaps the last three characters of the project path for IN, so C:\w\base.$PJ gives
        ' C:\w\base.IN. The .IN file must sit beside the project file under that name.
        in_path = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
        in_text = IO.File.ReadAllText(in_path)
        txt_mes = in_text

        para_repl = "CALCULATION"
        value_repl = "10"
        process_replace_para(pj_run_t, para_repl, value_repl, 1)

        para_repl = "CALCN"
        value_repl = "10"
        process_replace_para(txt_mes, para_repl, value_repl, 1)

        ' The integer 4 is implicitly converted to the string "4" and applied to both texts before
        ' the loop, so every run inherits the same wind model.
        wind_type = 4
        process_wind_model(pj_run_t, wind_type)
        process_wind_model_in(txt_mes, wind_type)

        'Read _EXCEL sheet_ row by row, starting at row 11
        row = 11
        ' Starts non-empty only so the loop body runs at least once. The loop ends after the first
        ' row whose column 3 is blank, and that blank row writes nothing because of the If below.
        run_name = "run_name"
        ' pj and in_text now hold the edits shared by all runs. Each run starts again from these copies,
        ' so one row's values never carry over into the next.
        pj = pj_run_t
        in_text = txt_mes
        Do While run_name <> ""
            ' Columns 3 to 18 of this row hold one run's values.
            run_name = xlWorkBook.Sheets("DLC23").cells(row, 3).value

            pj_run_t = pj
            txt_mes = in_text

            If run_name <> "" Then
                para_repl = "WSSTRT"
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 4).value
                ' Each parameter is looked up from the index of its section marker in the same
                ' text, so a name that also appears elsewhere is changed inside WINDSEL. The
                ' project and .IN texts are searched separately because their offsets differ.
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART WINDSEL"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART WINDSEL"))

                para_repl = "WSAMP"
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 8).value
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART WINDSEL"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART WINDSEL"))

                para_repl = "WSTYPE"
                value_repl = "X"
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART WINDSEL"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART WINDSEL"))

                para_repl = "WSTIMEP"
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 10).value
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART WINDSEL"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART WINDSEL"))

                para_repl = "WSSTIME"
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 11).value
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART WINDSEL"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART WINDSEL"))

                para_repl = "FLINC"
                ' Columns 12, 13 and 15 are multiplied by the same constant before being written,
                ' and the product is turned into text under the en-US culture.
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 12).value * 0.01745327777777778
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART WINDSEL"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART WINDSEL"))

                para_repl = "DIRSTRT"
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 13).value * 0.01745327777777778
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART WINDSEL"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART WINDSEL"))

                para_repl = "WSHEAR"
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 14).value
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART WINDV"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART WINDV"))

                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 15).value * 0.01745327777777778
                process_azimuth_initial(pj_run_t, value_repl)
                process_azimuth_initial_in(txt_mes, value_repl)

                para_repl = "TIMEON"
                value_repl = "-1"
                ' TIMEON and TIMEVAL are set only in the project's SAFETYSYSTEM section. The .IN
                ' text gets column 16 through process_estop_in instead.
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART SAFETYSYSTEM"))

                para_repl = "TIMEVAL"
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 16).value
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART SAFETYSYSTEM"))
                process_estop_in(txt_mes, value_repl)

                para_repl = "OUTSTR"
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 17).value
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART SIMCON"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART SIMCON"))

                para_repl = "ENDT"
                value_repl = xlWorkBook.Sheets("DLC23").cells(row, 18).value
                process_replace_para(pj_run_t, para_repl, value_repl, pj_run_t.IndexOf("MSTART SIMCON"))
                process_replace_para(txt_mes, para_repl, value_repl, txt_mes.IndexOf("MSTART SIMCON"))

                ' PATH and RUNNAME are set only in the .IN text, and they point it at this run's
                ' own output folder.
                process_replace_para(txt_mes, "PATH", out_go + "\run\DLC23\" + run_name, 1)
                process_replace_para(txt_mes, "RUNNAME", run_name, 1)

                ' CreateDirectory does nothing if the folder already exists, so a rerun overwrites
                ' both files. A run name repeated in the sheet also overwrites the earlier row's
                ' output.
                System.IO.Directory.CreateDirectory(out_go + "\run\DLC23\" + run_name)
                IO.File.WriteAllText(out_go & "\run\DLC23\" & run_name & "\" & run_name & ".$PJ", pj_run_t)
                IO.File.WriteAllText(out_go & "\run\DLC23\" & run_name & "\dtbladed.IN", txt_mes)

            End If
            row = row + 1

        Loop

    Finally
        ' Alerts are turned off so Quit does not stop at a prompt about the unsaved workbook.
        ' Releasing the COM object and then collecting lets the hidden Excel process end.
        xlApp.DisplayAlerts = False
        xlApp.Quit()
        System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
        System.GC.Collect()

        ' Restores the culture captured before Try, so the caller's thread gets its own locale
        ' back.
        System.Threading.Thread.CurrentThread.CurrentCulture = myculture
    End Try
End Sub

End Module
