''' <summary>
''' Builds one pair of simulation input files for each run listed on the "DLC71b" sheet of an Excel
''' workbook. A project text and its companion ".IN" text are read once and given shared settings:
''' the calculation code 15 and wind model 3. Each sheet row from row 11 down then supplies the
''' wind, turbulence, shear and simulation-control values for one run. These are written into fresh
''' copies of both texts by process_replace_para. Each pair is saved in its own folder under
''' out_go\run\DLC71b. Excel is driven through COM, and the thread culture is switched for the whole
''' run and restored at the end.
''' </summary>
Module DLC71b_iec_1
    Sub process_dlc71b_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim pj_lines As String
        Dim pj_lines_in As String
        Dim pj_in_go As String
        
        ' The current culture is saved and replaced with en-US so the implicit Double-to-String
        ' conversions below write "." as the decimal separator; the Finally block puts the saved
        ' culture back.
        Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim my_app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            Dim my_book As Microsoft.Office.Interop.Excel.Workbook
            Dim my_sheet As Microsoft.Office.Interop.Excel.Worksheet
            my_app.Visible = False
            my_book = my_app.Workbooks.Open(excel_go)
            my_sheet = my_book.Sheets("DLC71b")
            pj_lines = IO.File.ReadAllText(pj_go)
            Dim out_pj As String = pj_lines
            ' The companion path drops the last three characters and appends "IN", so
            ' "C:\p\run.$PJ" becomes "C:\p\run.IN".
            pj_in_go = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            pj_lines_in = IO.File.ReadAllText(pj_in_go)
            Dim out_pj_in As String = pj_lines_in
            Dim cell_string As String
            Dim cell_name As String
            Dim new_para_s As String
            cell_name = "CALCULATION"
            new_para_s = "15"
            ' The last argument passes a text position: 1 here for the whole text, and below the
            ' index of a section header ("MSTART WINDSEL", "MSTART WINDV" or "MSTART SIMCON").
            call process_replace_para(out_pj, cell_name, new_para_s, 1)
            cell_name = "CALCN"
            new_para_s = "15"
            call process_replace_para(out_pj_in, cell_name, new_para_s, 1)

            ' The integer 3 is stored as the string "3".
            Dim dlc_wind_model As String = 3
            call process_wind_model (out_pj, dlc_wind_model)
            call process_wind_model_in (out_pj_in, dlc_wind_model)

            ' The edited texts become the per-run template, and each row restarts from it at the
            ' top of the loop, so one row's values never carry into the next.
            pj_lines = out_pj
            pj_lines_in = out_pj_in
            Dim rownumber As Integer = 11
            cell_string = "run_name"

            ' The seed "run_name" only lets the loop start; the loop stops at the first empty
            ' column-3 cell, because a blank cell's Nothing compares equal to "".
            Do While cell_string <> ""
            cell_string = my_book.Sheets("DLC71b").cells(rownumber, 3).value

            out_pj = pj_lines
            out_pj_in = pj_lines_in

            If cell_string <> "" Then
                cell_name = "UBAR"
                new_para_s = my_book.Sheets("DLC71b").cells(rownumber, 4).value
                call process_replace_para(out_pj, cell_name, new_para_s,  out_pj.IndexOf("MSTART WINDSEL"))
                call process_replace_para(out_pj_in, cell_name, new_para_s,  out_pj_in.IndexOf("MSTART WINDSEL"))
                cell_name = "TI"
                ' Columns 6 to 8 are divided by 100, so a sheet value of 16 is written as 0.16.
                new_para_s = my_book.Sheets("DLC71b").cells(rownumber, 6).value / 100
                call process_replace_para(out_pj, cell_name, new_para_s,  out_pj.IndexOf("MSTART WINDSEL"))
                call process_replace_para(out_pj_in, cell_name, new_para_s,  out_pj_in.IndexOf("MSTART WINDSEL"))
                cell_name = "TI_V"
                new_para_s = my_book.Sheets("DLC71b").cells(rownumber, 7).value / 100
                call process_replace_para(out_pj, cell_name, new_para_s,  out_pj.IndexOf("MSTART WINDSEL"))
                call process_replace_para(out_pj_in, cell_name, new_para_s,  out_pj_in.IndexOf("MSTART WINDSEL"))
                cell_name = "TI_W"
                new_para_s = my_book.Sheets("DLC71b").cells(rownumber, 8).value / 100
                call process_replace_para(out_pj, cell_name, new_para_s,  out_pj.IndexOf("MSTART WINDSEL"))
                call process_replace_para(out_pj_in, cell_name, new_para_s,  out_pj_in.IndexOf("MSTART WINDSEL"))
                cell_name = "FLINC"
                ' Columns 9 and 10 are multiplied by the same fixed factor before being written to
                ' FLINC and WDIR.
                new_para_s = my_book.Sheets("DLC71b").cells(rownumber, 9).value * 0.01745327777777778
                call process_replace_para(out_pj, cell_name, new_para_s,  out_pj.IndexOf("MSTART WINDSEL"))
                call process_replace_para(out_pj_in, cell_name, new_para_s,  out_pj_in.IndexOf("MSTART WINDSEL"))
                cell_name = "WDIR"
                new_para_s = my_book.Sheets("DLC71b").cells(rownumber, 10).value * 0.01745327777777778
                call process_replace_para(out_pj, cell_name, new_para_s,  out_pj.IndexOf("MSTART WINDSEL"))
                call process_replace_para(out_pj_in, cell_name, new_para_s,  out_pj_in.IndexOf("MSTART WINDSEL"))
                cell_name = "WINDF"
                ' The wind file path combines wind_go, column 4 (also used for UBAR) and column
                ' 11, so "D:\w", 25 and "s1" give "D:\w\DLC63(71_82)\25\s1.wnd".
                new_para_s = wind_go & "\DLC63(71_82)\" & my_book.Sheets("DLC71b").cells(rownumber, 4).value & "\" & my_book.Sheets("DLC71b").cells(rownumber, 11).value & ".wnd"
                call process_replace_para(out_pj, cell_name, new_para_s,  out_pj.IndexOf("MSTART WINDSEL"))
                call process_replace_para(out_pj_in, cell_name, new_para_s,  out_pj_in.IndexOf("MSTART WINDSEL"))
                cell_name = "WSHEAR"
                new_para_s = my_book.Sheets("DLC71b").cells(rownumber, 12).value
                call process_replace_para(out_pj, cell_name, new_para_s, out_pj.IndexOf("MSTART WINDV"))
                call process_replace_para(out_pj_in, cell_name, new_para_s, out_pj_in.IndexOf("MSTART WINDV"))
  
                cell_name = "OUTSTR"
                new_para_s = my_book.Sheets("DLC71b").cells(rownumber, 14).value
                call process_replace_para(out_pj, cell_name, new_para_s,  out_pj.IndexOf("MSTART SIMCON"))
                call process_replace_para(out_pj_in, cell_name, new_para_s,  out_pj_in.IndexOf("MSTART SIMCON"))
                cell_name = "ENDT"
                new_para_s = my_book.Sheets("DLC71b").cells(rownumber, 15).value
                call process_replace_para(out_pj, cell_name, new_para_s,  out_pj.IndexOf("MSTART SIMCON"))
                call process_replace_para(out_pj_in, cell_name, new_para_s,  out_pj_in.IndexOf("MSTART SIMCON"))

                ' Only the .IN text gets PATH and RUNNAME, pointing it at the run's own output
                ' folder named after column 3.
                call process_replace_para(out_pj_in, "PATH", out_go + "\run\DLC71b" + "\" +  cell_string, 1)
                call process_replace_para(out_pj_in, "RUNNAME", cell_string, 1)

                ' CreateDirectory does nothing if the folder already exists, so files from a rerun
                ' overwrite earlier ones.
                System.IO.Directory.CreateDirectory(out_go + "\run" + "\DLC71b" + "\" + cell_string)
                System.IO.File.WriteAllText(out_go + "\run" + "\DLC71b" + "\" + cell_string + "\" + cell_string + ".$PJ", out_pj)
                System.IO.File.WriteAllText(out_go + "\run" + "\DLC71b" + "\" + cell_string + "\" + "dtbladed.IN", out_pj_in)

            End If

            rownumber = rownumber + 1
            Loop

        Finally
            ' Alerts are turned off so Quit does not stop on a prompt for the still-open workbook.
            ' The COM object is then released and a collection forced so the Excel process can
            ' exit.
            my_app.DisplayAlerts = False
            my_app.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(my_app)
            System.GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = ci
        End Try
    End Sub

End Module
