' Generates one simulation job per spreadsheet row for the DLC21b load case. It reads a joblist
' file and the matching dtbladed.IN file, then applies shared settings to both: calculation type
' 10 and wind model 3. Those edited texts become templates. For each row of the "DLC21b" sheet,
' starting at row 11 and ending at the first empty column-3 cell, the code patches copies of the
' templates with that row's wind, turbulence, azimuth, output and fault settings. It writes both
' copies into a folder named after the run.
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Module DLC21b_iec_1
    Public Sub process_dlc21b_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        ' The caller's culture is saved here and restored in Finally, so forcing en-US does not
        ' leak out of this call.
        Dim culture_orign As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Forcing en-US makes the numbers built below turn into text with a "." decimal separator,
        ' whatever the machine's locale is.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim pj As String
        Dim pj_backup As String
        Dim in_path As String
        Dim in_file As String
        Dim in_file_back As String
        Dim para_name_str As String
        Dim para_value_str As String
        Dim wind_model As String
        Dim row As Integer
        Dim run_name As String

        ' Excel is started before the Try, so if creation fails there is nothing for the Finally
        ' block to quit.
        Dim xlApp As Excel.Application = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            Dim xlWorkBook As Excel.Workbook = xlApp.Workbooks.Open(excel_go)

            Dim sheet As Worksheet = xlWorkBook.Sheets("DLC21b")
            pj_backup = IO.File.ReadAllText(pj_go) 'process joblist.$pj
            pj = pj_backup
            ' Derives the .IN path by dropping the last three characters and appending "IN". For
            ' example, "C:\a\job.$PJ" becomes "C:\a\job.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN" 'process dtbladed.IN
            in_file = IO.File.ReadAllText(in_path)
            in_file_back = in_file
            para_name_str = "CALCULATION"
            para_value_str = "10"
            process_replace_para(pj, para_name_str, para_value_str, 1)
            para_name_str = "CALCN"
            para_value_str = "10"
            process_replace_para(in_file_back, para_name_str, para_value_str, 1)
            wind_model = 3
            process_wind_model(pj, wind_model)
            process_wind_model_in(in_file_back, wind_model)
            row = 11
            run_name = "run_name"
            ' Snapshots the globally edited texts; pj_backup and in_file now serve as the per-run
            ' templates.
            pj_backup = pj
            in_file = in_file_back
            ' The sentinel "run_name" only makes the first pass enter the loop. An empty cell
            ' reads as Nothing, which VB treats as equal to "", so the loop stops at the first
            ' blank row.
            Do While run_name <> ""
                run_name = xlWorkBook.Sheets("DLC21b").cells(row, 3).value
                ' Each row starts from a fresh template copy, so one row's edits never carry into
                ' the next.
                pj = pj_backup
                in_file_back = in_file
                If run_name <> "" Then
                    '!设置桨叶的不平衡载荷
                    para_name_str = "UBAR"
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 4).value
                    ' Passing the index of the section header as the start position aims the edit
                    ' at the parameter inside that section rather than at an earlier parameter
                    ' with the same name.
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART WINDSEL"))
                    '!设置湍流强度的中值
                    para_name_str = "TI"
                    ' Percent becomes a fraction, so a cell value of 16 gives 0.16.
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 6).value / 100

                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART WINDSEL"))
                    '!设置湍流强度的垂直分量
                    para_name_str = "TI_V"
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 7).value / 100
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART WINDSEL"))
                    '!设置湍流强度的水平分量
                    para_name_str = "TI_W"
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 8).value / 100
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART WINDSEL"))
                    '!设置流入角
                    para_name_str = "FLINC"
                    ' The sheet value is scaled by this constant, so 90 becomes about 1.570795.
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 9).value * 0.01745327777777778
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART WINDSEL"))
                    '!设置风向
                    para_name_str = "WDIR"
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 10).value * 0.01745327777777778
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART WINDSEL"))
                    '!设置风文件的名称
                    para_name_str = "WINDF"
                    ' The wind file path is built from the UBAR value in column 4 as a subfolder
                    ' and column 11 as the file name. For example, a row with 12 and "s1" gives
                    ' wind_go\DLC13(21_22_24_51)\12\s1.wnd.
                    para_value_str = wind_go & "\DLC13(21_22_24_51)\" & xlWorkBook.Sheets("DLC21b").cells(row, 4).value & "\" & xlWorkBook.Sheets("DLC21b").cells(row, 11).value & ".wnd"
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART WINDSEL"))
                    '!设置切边风速
                    para_name_str = "WSHEAR"
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 12).value
                    ' WSHEAR is searched from the "MSTART WINDV" section, not from the WINDSEL
                    ' section used above.
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART WINDV"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART WINDV"))
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 13).value * 0.01745327777777778
                    '!设置初始方位角
                    process_azimuth_initial(pj, para_value_str)
                    process_azimuth_initial_in(in_file_back, para_value_str)
                    '!设置输出文件的名称
                    para_name_str = "OUTSTR"
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 14).value
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART SIMCON"))
                    '!设置计算时间
                    para_name_str = "ENDT"
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 16).value
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART SIMCON"))
                    '!设置紧急收桨是Theta-Omega轨迹
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 17).value * 0.01745327777777778
                    ' The same scaled column-17 value is repeated three times, joined by ", ", for
                    ' example "0.1, 0.1, 0.1".
                    process_pitch_srunaway(pj, para_value_str & ", " & para_value_str & ", " & para_value_str)
                    process_pitch_srunaway_in(in_file_back, para_value_str & ", " & para_value_str & ", " & para_value_str)
                    '!设置探测失效的时间
                    para_name_str = "FAILTIME"
                    para_value_str = xlWorkBook.Sheets("DLC21b").cells(row, 15).value
                    process_replace_para(pj, para_name_str, para_value_str, pj.IndexOf("MSTART PITCHFAIL"))
                    process_replace_para(in_file_back, para_name_str, para_value_str, in_file_back.IndexOf("MSTART RTOL"))
                    '!设置生成的路径名称
                    process_replace_para(in_file_back, "PATH", out_go & "\run\DLC21b\" & run_name, 1)
                    process_replace_para(in_file_back, "RUNNAME", run_name, 1)
                    ' CreateDirectory does nothing when the folder already exists, and
                    ' WriteAllText overwrites, so rerunning replaces earlier output for the same
                    ' run name.
                    IO.Directory.CreateDirectory(out_go & "\run\DLC21b\" & run_name)
                    IO.File.WriteAllText(out_go & "\run\DLC21b\" & run_name & "\" & run_name & ".$PJ", pj)
                    IO.File.WriteAllText(out_go & "\run\DLC21b\" & run_name & "\" & "dtbladed.IN", in_file_back)
                End If
                row = row + 1
            Loop
        Finally
            ' Disabling alerts stops Quit from blocking on a save prompt for the workbook opened
            ' above.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            ' Releasing the COM reference and then forcing a collection lets the Excel process
            ' exit instead of lingering after Quit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            System.GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = culture_orign
        End Try
    End Sub

End Module
