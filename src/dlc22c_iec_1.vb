' Generates one simulation case per spreadsheet row. It reads a project text file and its matching
' .IN file and applies shared settings once. Then, for each run row on the DLC22c sheet, it copies
' both texts, substitutes that row's wind, initial-condition, simulation, pitch and fault values,
' and writes the pair into a folder named after the run. Values come from fixed sheet columns and
' are placed into named sections of each text through the process_ helper routines. Excel is
' started hidden and quit in the Finally block, which also restores the thread culture.
Imports Excel = Microsoft.Office.Interop.Excel

Module dlc22c_iec_1
    Public Sub process_dlc22c_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim ci = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers are turned into text throughout, so en-US fixes the decimal separator as "."
        ' regardless of machine settings; the previous culture is saved in ci and put back at the
        ' end.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim xlApp As Excel.Application = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False

            Dim xlWorkbook As Excel.Workbook = xlApp.Workbooks.Open(excel_go)
            Dim xlWorksheet As Excel.Worksheet = xlWorkbook.Sheets("DLC22c")

            Dim str_pj As String
            str_pj = System.IO.File.ReadAllText(pj_go)
            Dim str_pj_dlc As String
            str_pj_dlc = str_pj
            Dim str_in_path As String
            ' The .IN path is the project path with its last three characters swapped, e.g.
            ' "C:\p\model.$PJ" becomes "C:\p\model.IN", so the project extension is expected to be
            ' exactly three characters.
            str_in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            Dim str_body_all_in As String
            str_body_all_in = System.IO.File.ReadAllText(str_in_path)
            Dim str_in_dlc As String
            str_in_dlc = str_body_all_in
            Dim para_name As String
            Dim para_value As String
            para_name = "CALCULATION"
            para_value = "10"
            ' Setup edits made before the loop go into the working copies and so become part of
            ' every generated case.
            process_replace_para(str_pj_dlc, para_name, para_value, 1)
            para_name = "CALCN"
            para_value = "10"
            process_replace_para(str_in_dlc, para_name, para_value, 1)

            Dim wind_m As String
            ' The integer is stored as the string "3" and applied to both texts by their own
            ' routines.
            wind_m = 3
            process_wind_model(str_pj_dlc, wind_m)
            process_wind_model_in(str_in_dlc, wind_m)

            Dim row_num As Integer
            row_num = 11
            Dim run_name As String
            run_name = "run_name"
            ' The setup results become the templates; each loop pass restarts from them so one
            ' row's substitutions never carry into the next.
            str_pj = str_pj_dlc
            str_body_all_in = str_in_dlc

            ' Rows are read from row 11 downward until the first empty run name in column 3. An
            ' empty cell yields Nothing, which VB treats as equal to "", so both the loop test and
            ' the If below stop on it.
            Do While run_name <> ""
                run_name = xlWorkbook.Sheets("DLC22c").cells(row_num, 3).value
                str_pj_dlc = str_pj
                str_in_dlc = str_body_all_in

                If run_name <> "" Then

                    ' process_dlc22c
                    para_name = "UBAR"
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 4).value

                    ' Each call gets the position of a section header in the current text, so the
                    ' parameter is looked up relative to that section. The index is recomputed per
                    ' call because earlier replacements can shift the text.
                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART WINDSEL"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART WINDSEL"))

                    para_name = "TI"
                    ' The sheet holds percentages, e.g. 16 becomes 0.16.
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 6).value / 100

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART WINDSEL"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 7).value / 100

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART WINDSEL"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 8).value / 100

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART WINDSEL"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    ' Angle-like columns (9, 10, 13, 17) are multiplied by the same fixed factor
                    ' before substitution.
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 9).value * 0.01745327777777778

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART WINDSEL"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 10).value * 0.01745327777777778

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART WINDSEL"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART WINDSEL"))

                    para_name = "WINDF"
                    ' E.g. wind_go "D:\w", column 4 "10" and column 11 "s1" give
                    ' D:\w\DLC13(21_22_24_51)\10\s1.wnd, so wind files are grouped in folders
                    ' named by the UBAR cell.
                    para_value = wind_go & "\DLC13(21_22_24_51)\" & xlWorkbook.Sheets("DLC22c").cells(row_num, 4).value & "\" _
                            & xlWorkbook.Sheets("DLC22c").cells(row_num, 11).value & ".wnd"

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART WINDSEL"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART WINDSEL"))



                    para_name = "WSHEAR"
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 12).value

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART WINDV"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART WINDV"))

                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 13).value * 0.01745327777777778
                    process_azimuth_initial(str_pj_dlc, para_value)
                    process_azimuth_initial_in(str_in_dlc, para_value)

                    para_name = "OUTSTR"
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 14).value


                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART SIMCON"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 16).value

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART SIMCON"))
                    process_replace_para(str_in_dlc, para_name, para_value, str_in_dlc.IndexOf("MSTART SIMCON"))

                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 17).value * 0.01745327777777778

                    process_pitch_cfine(str_pj_dlc, para_value)
                    process_pitch_cfine(str_in_dlc, para_value)

                    para_name = "FAULTENABLED"
                    para_value = "True"

                    ' The fault settings are written only into the project text; the .IN text gets
                    ' the equivalent through process_overspeed_in below.
                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART CONTROLFAIL"))

                    para_name = "FAULTTIME"
                    para_value = xlWorkbook.Sheets("DLC22c").cells(row_num, 15).value

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART CONTROLFAIL"))

                    ' This must run before FAULTVAL reassigns para_value, since it relies on
                    ' para_value still holding the column 15 fault time.
                    process_overspeed_in(str_in_dlc, para_value, "6")

                    para_name = "FAULTVAL"
                    para_value = "6"

                    process_replace_para(str_pj_dlc, para_name, para_value, str_pj_dlc.IndexOf("MSTART CONTROLFAIL"))


                    ' PATH and RUNNAME exist only in the .IN text and point the run at the same
                    ' folder that is created below.
                    process_replace_para(str_in_dlc, "PATH", out_go & "\run\DLC22c\" & run_name, 1)
                    process_replace_para(str_in_dlc, "RUNNAME", run_name, 1)


                    'write to bladed.project
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC22c\" & run_name)
                    ' The layout is out_go\run\DLC22c\<run>\<run>.$PJ plus dtbladed.IN.
                    ' CreateDirectory does nothing if the folder exists, and WriteAllText replaces
                    ' any earlier files.
                    IO.File.WriteAllText(out_go & "\run\DLC22c\" & run_name & "\" & run_name & ".$PJ", str_pj_dlc)
                    IO.File.WriteAllText(out_go & "\run\DLC22c\" & run_name & "\dtbladed.IN", str_in_dlc)

                End If
                row_num = row_num + 1
            Loop

        Finally
            ' Alerts are disabled so Quit does not stop on a prompt. The COM object is then
            ' released and a collection forced so the hidden Excel process can end.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = ci
        End Try

    End Sub
End Module
