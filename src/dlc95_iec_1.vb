' Creates one simulation run folder per filled row of the "DLC95" sheet in an Excel workbook. It
' loads a project text file and its matching .IN text once, and first sets the calculation, wind
' model and seismic entries in both texts. Then, for each sheet row, it overwrites keyed values in
' both texts with that row's cells and writes the results under out_go\run\DLC95\<run name>. The
' same two strings are edited again on every row, so each run inherits any key that the row does
' not overwrite.
Imports System.threading
Module dlc95_iec_1

    Public Sub process_dlc95_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal eqk_go As String, ByVal out_go As String)
        Dim SaveCult As System.Globalization.CultureInfo
        ' Saves the caller's culture and switches to en-US so that numbers converted to strings
        ' below use "." as the decimal separator. The Finally block restores the saved culture.
        SaveCult = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim pj As String
        Dim in_path As String
        Dim name, old_str, new_str As String
        Dim e_row As Integer

        ' Starts a hidden Excel instance over COM. The Finally block quits and releases it even if
        ' reading or writing fails.
        Dim objExcel As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            objExcel.Visible = False
            Dim objWorkBook As Microsoft.Office.Interop.Excel.Workbook 'excel workbook
            objWorkBook = objExcel.Workbooks.Open(excel_go)
            Dim objWorkSheet As Microsoft.Office.Interop.Excel.Worksheet 'excel worksheet
            objWorkSheet = objWorkBook.Sheets("DLC95")

            pj = System.IO.File.ReadAllText(pj_go)
            ' Builds the .IN path by dropping the last three characters of pj_go and appending
            ' "IN". For example, "C:\a\run.$PJ" becomes "C:\a\run.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            Dim in_str As String = IO.File.ReadAllText(in_path)

            old_str = "CALCULATION"
            new_str = "10"
            Call process_replace_para(pj, old_str, new_str, 1)
            old_str = "CALCN"
            new_str = "10"
            Call process_replace_para(in_str, old_str, new_str, 1)
            ' Assigning the integer 3 to a String gives "3" by implicit conversion.
            Dim wind_model As String = 3
            Call process_wind_model(pj, wind_model)
            Call process_wind_model_in(in_str, wind_model)
            Call process_seismic(pj)
            Call process_seismic_in(in_str)
            ' Data rows start at row 11. name is seeded non-empty so the loop body runs at least
            ' once, and the loop ends after the first row whose column 3 is empty.
            e_row = 11
            name = "run_name"
            While name <> ""
                ' An empty cell yields Nothing, which Visual Basic compares as equal to "", so
                ' that row is skipped and ends the loop.
                name = objWorkBook.Sheets("DLC95").cells(e_row, 3).value
                If name <> "" Then
                    old_str = "UBAR"
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 4).value
                    ' Each key is passed with the index of its section header, for example "MSTART
                    ' WINDSEL", so the lookup is tied to that block. The same key is applied to
                    ' both the project text and the .IN text.
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART WINDSEL"))
                    old_str = "TI"
                    ' Turbulence columns hold percentages and are divided by 100. For example, 12
                    ' becomes 0.12, written as "0.12" under en-US.
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 6).value / 100
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART WINDSEL"))
                    old_str = "TI_V"
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 7).value / 100
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART WINDSEL"))
                    old_str = "TI_W"
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 8).value / 100
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART WINDSEL"))
                    old_str = "FLINC"
                    ' Angle columns (9, 10 and 14) are multiplied by the same fixed factor before
                    ' being written.
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 9).value * 0.01745327777777778
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART WINDSEL"))
                    old_str = "WDIR"
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 10).value * 0.01745327777777778
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART WINDSEL"))
                    old_str = "WSHEAR"
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 11).value
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART WINDV"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART WINDV"))
                    old_str = "WINDF"
                    ' Builds the wind file path from column 4 and column 12. For example, wind_go
                    ' "D:\w", column 4 = 10 and column 12 = "s1" give
                    ' "D:\w\DLC12(91_95)\10\s1.wnd".
                    new_str = wind_go + "\DLC12(91_95)\" & objWorkBook.Sheets("DLC95").cells(e_row, 4).value & "\" & objWorkBook.Sheets("DLC95").cells(e_row, 12).value & ".wnd"
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART WINDSEL"))
                    old_str = "FNAME"
                    new_str = eqk_go + "\" & objWorkBook.Sheets("DLC95").cells(e_row, 13).value & ".qke"
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART SEISMIC"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART SEISMIC"))
                    old_str = "SDIR"
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 14).value * 0.01745327777777778
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART SEISMIC"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART SEISMIC"))
                    old_str = "STTIME"
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 15).value
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART SEISMIC"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART SEISMIC"))
                    old_str = "OUTSTR"
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 16).value
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART SIMCON"))
                    old_str = "ENDT"
                    new_str = objWorkBook.Sheets("DLC95").cells(e_row, 17).value
                    Call process_replace_para(pj, old_str, new_str, pj.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_str, old_str, new_str, in_str.IndexOf("MSTART SIMCON"))
                    ' PATH and RUNNAME are set only in the .IN text. Both point at the run's own
                    ' output folder.
                    Call process_replace_para(in_str, "PATH", out_go + "\run\DLC95\" + name, 1)
                    Call process_replace_para(in_str, "RUNNAME", name, 1)
                    ' The folder must exist before the two files are written into it. Existing
                    ' files with the same names are overwritten.
                    IO.Directory.CreateDirectory(out_go + "\run\DLC95\" + name)
                    IO.File.WriteAllText(out_go + "\run\DLC95\" + name + "\" + name + ".$PJ", pj)
                    IO.File.WriteAllText(out_go + "\run\DLC95\" + name + "\dtbladed.IN", in_str)
                End If
                e_row = e_row + 1
            End While

        Finally
            ' Alerts are turned off so Quit does not stop on a prompt about the workbook, which is
            ' never saved.
            objExcel.DisplayAlerts = False
            objExcel.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = SaveCult
        End Try
    End Sub
End Module
