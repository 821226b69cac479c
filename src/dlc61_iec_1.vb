' Reads the DLC61 sheet of an Excel workbook and, for each row, fills in copies of a .$PJ template
' and its matching .IN template, then writes both into a per-run output folder. Edits that apply
' to every row are made once on the templates before the loop. Each row then starts again from
' those shared templates. The thread culture is switched for the duration of the run and restored
' in the Finally block, which also shuts Excel down.
Imports Microsoft.Office.Interop
Module dlc61_iec_1
    Public Sub process_dlc61_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim pj_temple, in_temple, str_temple As String

        '********************************
        'Design load case: DLC6.1 for IEC
        'Date: 2014.11.12
        '********************************

        '设置当前CultureInfo，不同地方，小数点和逗号的含义不同
        Dim myCultureInfo As System.Globalization.CultureInfo
        myCultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers put into new_str below are turned into text using the current culture, so en-US
        ' makes sure the written values use a period as the decimal separator.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")


        '打开Excel输入文件
        Dim objExcel As Excel.Application
        Dim objWorkBook As Excel.Workbook
        Dim objWorkSheet As Excel.Worksheet

        Dim run_name, old_str, new_str As String

        objExcel = CreateObject("Excel.Application") '开始打开EXCEL文件
        Try
            objExcel.Visible = False '设置EXCEL可视属性，是True的话则启动EXCEL用户界面可见，False的话则处于后台状态
            objWorkBook = objExcel.Workbooks.Open(excel_go)
            objWorkSheet = objWorkBook.Sheets("DLC61")

            '读取PJ的模板文件
            pj_temple = System.IO.File.ReadAllText(pj_go)
            str_temple = pj_temple
            '读IN模板文件
            in_temple = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_temple = System.IO.File.ReadAllText(in_temple)
            'in文件也是通用的
            Dim in_temple_true As String
            in_temple_true = in_temple
            '更换CALCULATION
            old_str = "CALCULATION"
            new_str = "14"
            process_replace_para(str_temple, old_str, new_str, 1)
            old_str = "CALCN"
            new_str = "14"
            process_replace_para(in_temple_true, old_str, new_str, 1)
            '更换风段文件
            Dim wind_model As String
            ' The Integer 3 is stored as the string "3".
            wind_model = 3

            process_wind_model(str_temple, wind_model)
            process_wind_model_in(in_temple_true, wind_model)

            ' Keeps the commonly edited templates as the base for every row, since str_temple and
            ' in_temple_true are edited again for each row.
            pj_temple = str_temple
            in_temple = in_temple_true
            Dim ii_h As Integer
            ii_h = 11
            run_name = "run_name"

            ' Rows are scanned from row 11 and stop at the first row whose column 3 is empty; that
            ' last read produces no files.
            Do While run_name <> ""
                run_name = objWorkBook.Sheets("DLC61").cells(ii_h, 3).value

                ' Starting each row from the shared base keeps the previous row's replacements
                ' from carrying over.
                str_temple = pj_temple
                in_temple_true = in_temple

                If run_name <> "" Then
                    old_str = "UBAR"
                    new_str = objWorkBook.Sheets("DLC61").cells(ii_h, 4).value

                    '避免因关键字一样引起问题
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART WINDSEL"))

                    old_str = "TI"
                    ' Columns 6 to 8 hold percentages, so 12 becomes 0.12.
                    new_str = objWorkBook.Sheets("DLC61").cells(ii_h, 6).value / 100
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART WINDSEL"))

                    old_str = "TI_V"
                    new_str = objWorkBook.Sheets("DLC61").cells(ii_h, 7).value / 100
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART WINDSEL"))

                    old_str = "TI_W"
                    new_str = objWorkBook.Sheets("DLC61").cells(ii_h, 8).value / 100
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART WINDSEL"))

                    old_str = "FLINC"
                    ' Degrees are converted to radians, so 8 becomes 8 × 3.14159 / 180 ≈ 0.13963.
                    new_str = objWorkBook.Sheets("DLC61").cells(ii_h, 9).value * (3.14159 / 180)
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART WINDSEL"))

                    old_str = "WDIR"
                    new_str = objWorkBook.Sheets("DLC61").cells(ii_h, 10).value * (3.14159 / 180)
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART WINDSEL"))

                    old_str = "WINDF"
                    ' The path is built as wind_go\DLC61(62)\<column 4>\<column 11>.wnd, so
                    ' "D:\w", "38" and "s1" give "D:\w\DLC61(62)\38\s1.wnd".
                    new_str = wind_go + "\DLC61(62)\" & objWorkBook.Sheets("DLC61").cells(ii_h, 4).value & "\" & objWorkBook.Sheets("DLC61").cells(ii_h, 11).value & ".wnd"
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART WINDSEL"))

                    old_str = "WSHEAR"
                    new_str = objWorkBook.Sheets("DLC61").cells(ii_h, 12).value
                    ' WSHEAR is searched from the "MSTART WINDV" marker, while OUTSTR and ENDT are
                    ' searched from "MSTART SIMCON".
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART WINDV"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART WINDV"))

                    old_str = "OUTSTR"
                    new_str = objWorkBook.Sheets("DLC61").cells(ii_h, 13).value
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART SIMCON"))

                    old_str = "ENDT"
                    new_str = objWorkBook.Sheets("DLC61").cells(ii_h, 14).value
                    process_replace_para(str_temple, old_str, new_str, str_temple.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_temple_true, old_str, new_str, in_temple_true.IndexOf("MSTART SIMCON"))

                    '最后更换输出文件路径和文件名
                    process_replace_para(in_temple_true, "PATH", out_go + "\run\DLC61\" + run_name, 1)
                    process_replace_para(in_temple_true, "RUNNAME", run_name, 1)

                    '新建一个子文件夹
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC61\" + run_name)

                    '写输入文件
                    System.IO.File.WriteAllText(out_go + "\run\DLC61\" + run_name + "\" + run_name + ".$PJ", str_temple)
                    ' Each run folder holds <run_name>.$PJ and a fixed-name dtbladed.IN.
                    System.IO.File.WriteAllText(out_go + "\run\DLC61\" + run_name + "\dtbladed.IN", in_temple_true)
                End If

                ii_h += 1

            Loop


        Finally
            '关闭workbook
            objExcel.DisplayAlerts = False
            objExcel.Quit()
            ' Releasing the COM object and then collecting garbage lets the background Excel
            ' process end once this Sub returns.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
            GC.Collect()

            '还原CultureInfo
            System.Threading.Thread.CurrentThread.CurrentCulture = myCultureInfo
        End Try
    End Sub

End Module
