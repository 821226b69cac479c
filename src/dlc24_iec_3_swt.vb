' Generates one simulation project file per row of the "DLC24" sheet of an Excel workbook. The
' template project text is read once and given settings shared by all runs (calculation type, wind
' model 3, wave, current and tide models); then each sheet row, starting at row 15, overwrites
' wind, wave, tide, output and timer parameters in a fresh copy of that text. The copy is written
' to its own run folder under the output path. Excel is always quit and released, and the thread
' culture is always restored, in the Finally block.
Imports Microsoft.Office.Interop

Module dlc24_iec_3_swt
    Public Sub process_dlc24_iec_3_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim new_pj_IN, old_pj_IN, new_pj_lines, old_pj_lines As String
        ' The culture is switched to en-US so that numbers turned into text use a dot as the
        ' decimal separator. The original is saved here and put back in the Finally block.
        Dim originalCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim run_name, replace_str, replace_num As String
        Dim line_num As Integer
        Dim wind_model As String
        Dim excelApp As Excel.Application = CreateObject("Excel.Application")
        Dim excelBook As Excel.Workbook
        Dim excelSheet As Excel.Worksheet
        Try
            excelApp.Visible = False
            excelBook = excelApp.Workbooks.Open(excel_go)
            excelSheet = excelBook.Sheets("DLC24")

            old_pj_lines = IO.File.ReadAllText(pj_go)
            new_pj_lines = old_pj_lines
            ' Drops the last three characters of the project path and appends "IN", so
            ' "C:\a\run.$PJ" becomes "C:\a\run.IN". That companion file must exist, or ReadAllText
            ' throws.
            new_pj_IN = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            old_pj_IN = IO.File.ReadAllText(new_pj_IN)
            new_pj_IN = old_pj_IN

            replace_str = "CALCULATION"
            replace_num = "10"
            process_replace_para(new_pj_lines, replace_str, replace_num, 1)
            replace_str = "CALCN"
            replace_num = "10"
            process_replace_para(new_pj_IN, replace_str, replace_num, 1)
            ' The integer 3 is stored into a String variable, so the wind model helper receives
            ' "3".
            wind_model = 3
            process_wind_model(new_pj_lines, wind_model)
            process_wave_model(new_pj_lines, 0)
            process_current_model(new_pj_lines)
            process_tide_model(new_pj_lines)
            ' Data rows start at sheet row 15, and column 3 holds the run name.
            line_num = 15
            run_name = "run_name"
            old_pj_lines = new_pj_lines
            ' run_name is seeded with non-empty text so the loop is entered. The loop ends at the
            ' first row whose name cell is empty, so rows after a gap are ignored.
            While run_name <> ""
                run_name = excelBook.Sheets("DLC24").cells(line_num, 3).value
                new_pj_lines = old_pj_lines
                If run_name <> "" Then
                    replace_str = "UBAR"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 4).value
                    ' Each parameter search is given the position of its section header, such as
                    ' "MSTART WINDSEL", as its starting point. That position is taken again after
                    ' every edit.
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WINDSEL"))
                    replace_str = "TI"
                    ' The sheet stores turbulence as a percentage, so 12 becomes 0.12. TI_V and
                    ' TI_W are scaled the same way.
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 6).value / 100
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WINDSEL"))
                    replace_str = "TI_V"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 7).value / 100
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WINDSEL"))
                    replace_str = "TI_W"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 8).value / 100
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WINDSEL"))
                    replace_str = "FLINC"
                    ' The cell value is multiplied by 0.01745327777777778, so 10 becomes
                    ' 0.1745327777777778. WDIR and MUW use the same factor.
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 9).value * 0.01745327777777778
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WINDSEL"))
                    replace_str = "WINDF"
                    ' The wind file path is built from wind_go, a fixed subfolder, the column 4
                    ' value (also written as UBAR) and the column 10 name. For example, "D:\w", 8
                    ' and "s1" give "D:\w\DLC16(21_22_24_51)\8\s1.wnd".
                    replace_num = wind_go + "\DLC16(21_22_24_51)\" & excelBook.Sheets("DLC24").cells(line_num, 4).value & "\" & excelBook.Sheets("DLC24").cells(line_num, 10).value & ".wnd"
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WINDSEL"))
                    replace_str = "WSHEAR"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 11).value
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WINDV"))
                    replace_str = "IDUM"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 12).value
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WAVE"))
                    replace_str = "HS"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 13).value
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WAVE"))
                    replace_str = "TP"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 14).value
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WAVE"))
                    replace_str = "GAMMA"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 15).value
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WAVE"))
                    replace_str = "TIDE"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 16).value
                    ' The tide value goes through its own helper rather than a search from a
                    ' section header.
                    process_tide_update(new_pj_lines, replace_str, replace_num)
                    replace_str = "WDIR"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 18).value * 0.01745327777777778
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WINDSEL"))
                    replace_str = "MUW"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 19).value * 0.01745327777777778
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART WAVE"))
                    replace_str = "OUTSTR"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 20).value
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART SIMCON"))
                    replace_str = "ENDT"
                    replace_num = excelBook.Sheets("DLC24").cells(line_num, 22).value
                    process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("MSTART SIMCON"))
                    ' Column 23 chooses the timer setup. With "a" or "b", the column 21 threshold
                    ' is written along with StopCommand=60 or StopCommand=1. With "c" or any other
                    ' value, the template's timer settings stay as they are.
                    If excelBook.Sheets("DLC24").cells(line_num, 23).value = "a" Then
                        replace_str = "TIMER1::Threshold"
                        replace_num = excelBook.Sheets("DLC24").cells(line_num, 21).value
                        process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("Subcomponent parameters"))
                        replace_str = "TIMER1::Output"
                        replace_num = "StopCommand=60"
                        process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("Subcomponent parameters"))
                    ElseIf excelBook.Sheets("DLC24").cells(line_num, 23).value = "b" Then
                        replace_str = "TIMER1::Threshold"
                        replace_num = excelBook.Sheets("DLC24").cells(line_num, 21).value
                        process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("Subcomponent parameters"))
                        replace_str = "TIMER1::Output"
                        replace_num = "StopCommand=1"
                        process_replace_para(new_pj_lines, replace_str, replace_num, new_pj_lines.IndexOf("Subcomponent parameters"))
                    ElseIf excelBook.Sheets("DLC24").cells(line_num, 23).value = "c" Then
                        'do nothing
                    End If

                    ' CreateDirectory does nothing if the folder already exists. WriteAllText
                    ' replaces an earlier file of the same name, so a repeated run name keeps only
                    ' the last row's file.
                    IO.Directory.CreateDirectory(out_go + "\run\DLC24\" + run_name)
                    IO.File.WriteAllText(out_go + "\run\DLC24\" + run_name + "\" + run_name + ".$PJ", new_pj_lines)
                End If
                line_num = line_num + 1
            End While

        Finally
            ' Alerts are turned off so that Quit does not stop to ask about the opened workbook,
            ' which was never saved.
            excelApp.DisplayAlerts = False
            excelApp.Quit()
            ' The COM object is released and the references are cleared before GC.Collect, so the
            ' hidden Excel process can exit.
            Runtime.InteropServices.Marshal.ReleaseComObject(excelApp)
            excelApp = Nothing
            excelBook = Nothing
            excelSheet = Nothing
            GC.Collect()
            ' Restoring the culture in Finally means the caller's culture comes back even if a
            ' cell read or a file write throws.
            System.Threading.Thread.CurrentThread.CurrentCulture = originalCulture
        End Try
    End Sub


End Module
