''' <summary>
''' Generates one project file per run listed on the "DLCT4" sheet of an Excel workbook, starting
''' from a template read from pj_go. The template text is first passed through process_replace_para
''' for CALCULATION and through process_wind_model. Then each run row sends cell values, keyed by
''' parameter name and by the offset of a section marker, to process_replace_para or
''' process_azimuth_initial. The text as it stands after those calls is saved under out_go. Excel
''' runs through COM and is always shut down, and the thread culture restored, in the Finally block.
''' </summary>
Module dlct4_iec_1_swt
    Public Sub process_dlct4_iec_1_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        Dim old_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US culture, numbers turned into strings, such as the radian products below, use
        ' a period as the decimal separator whatever the machine's locale is.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim run_check As String
        Dim my_pj As String
        Dim cell_va As String
        Dim cell_value As String
        Dim wind_model As String
        Dim d_row As Integer
        Dim objExcel As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim objWorkBook As Microsoft.Office.Interop.Excel.Workbook
        Dim objWorkSheet_1 As Microsoft.Office.Interop.Excel.Worksheet
        Try
            objExcel.Visible = False
            objWorkBook = objExcel.Workbooks.Open(excel_go)
            objWorkSheet_1 = objWorkBook.Sheets("DLCT4")
            ' The template is read only once, so every row works on the same my_pj string carried
            ' over from the previous row rather than on a fresh copy.
            my_pj = System.IO.File.ReadAllText(pj_go)
            cell_va = "CALCULATION"
            cell_value = "10"
            process_replace_para(my_pj, cell_va, cell_value, 1)
            wind_model = 4
            process_wind_model(my_pj, wind_model)
            ' Run rows start at sheet row 11. Column 3 holds the run name, and the loop stops at
            ' the first row whose column 3 is blank, so a blank row 11 produces no output.
            d_row = 11
            run_check = "run_name"
            While run_check <> ""
                run_check = objWorkBook.Sheets("DLCT4").cells(d_row, 3).value
                If run_check <> "" Then
                    cell_va = "WSSTRT"
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 4).value
                    ' IndexOf gives the offset of the "MSTART WINDSEL" section as the start
                    ' position passed in, or -1 if that marker is absent.
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART WINDSEL"))
                    cell_va = "DIRAMP"
                    ' The sheet holds degrees, and this converts them to radians. For example, 90
                    ' gives 90 × 0.0174533 ≈ 1.5708.
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 8).value * (3.14159 / 180)
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART WINDSEL"))
                    cell_va = "DIRTYPE"
                    cell_value = "H"
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART WINDSEL"))
                    cell_va = "DIRTIMEP"
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 10).value
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART WINDSEL"))
                    cell_va = "DIRSTIME"
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 11).value
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART WINDSEL"))
                    cell_va = "FLINC"
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 12).value * (3.14159 / 180)
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART WINDSEL"))
                    cell_va = "DIRSTRT"
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 13).value * (3.14159 / 180)
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART WINDSEL"))
                    cell_va = "WSHEAR"
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 14).value
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART WINDV"))
                    ' Column 15 is also in degrees and goes through the same radian conversion
                    ' before process_azimuth_initial receives it.
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 15).value * (3.14159 / 180)
                    process_azimuth_initial(my_pj, cell_value)
                    cell_va = "TIMER1::Threshold"
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 16).value
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("Subcomponent parameters"))
                    cell_va = "TIMER1::Output"
                    cell_value = "StopCommand=50"
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("Subcomponent parameters"))
                    cell_va = "OUTSTR"
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 17).value
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART SIMCON"))
                    cell_va = "ENDT"
                    cell_value = objWorkBook.Sheets("DLCT4").cells(d_row, 18).value
                    process_replace_para(my_pj, cell_va, cell_value, my_pj.IndexOf("MSTART SIMCON"))
                    ' The folder is out_go\run\DLCT4\<run name>. CreateDirectory does nothing if
                    ' the folder already exists, and WriteAllText replaces any earlier <run
                    ' name>.$PJ file.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLCT4\" & run_check)
                    System.IO.File.WriteAllText(out_go & "\run\DLCT4\" & run_check & "\" & run_check & ".$PJ", my_pj)
                End If
                d_row = d_row + 1
            End While
        Finally
            ' Turning alerts off stops Quit from showing a save prompt for the open workbook,
            ' which is never saved.
            objExcel.DisplayAlerts = False
            objExcel.Quit()
            Call System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
            objExcel = Nothing
            objWorkBook = Nothing
            objWorkSheet_1 = Nothing
            ' Forcing a collection releases the remaining COM references so the Excel process can
            ' end.
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub
End Module
