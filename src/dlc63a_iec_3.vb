''' <summary>
''' Generates one pair of simulation input files per load-case row in the "DLC63a" sheet of an Excel
''' workbook. It reads a template project file and its companion .IN file, applies fixed
''' calculation-type and environment-model settings to both, and keeps the result as a baseline.
''' Rows are then read from row 15 down until the run name in column 3 is blank. For each row the
''' baseline is copied, the wind, wave, current, tide, direction and simulation-control values are
''' written into it, and both texts are saved under out_go\run\DLC63a\&lt;runname&gt;. Every
''' parameter edit is applied identically to the project text and the .IN text, so the two files
''' stay in step.
''' </summary>
Module dlc63a_iec_3

    ''' <summary>
    ''' pj_go is the template project file, excel_go the workbook, wind_go the root folder of the
    ''' wind files, and out_go the root under which each run folder is created.
    ''' </summary>
    Public Sub process_dlc63a_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        '统一数字格式
        Dim thread As System.Threading.Thread
        Dim Culture As System.Globalization.CultureInfo

        ' The current culture is saved here so it can be put back in the Finally block after the
        ' temporary switch below.
        thread = System.Threading.Thread.CurrentThread '找到当前运行的线程。（当然，也可以直接用new Thread()来创建新线程）
        Culture = thread.CurrentCulture '得到该线程对应的区域信息CultureInfo (线程.CurrentCulture 属性)

        ' With en-US, numbers converted to text (for example TI = 0.12) use a dot as the decimal
        ' separator whatever the machine's regional settings are; the culture is restored in
        ' Finally.
        thread.CurrentCulture = New System.Globalization.CultureInfo("en-US")


        Dim pj_str0 As String
        Dim in_str0 As String
        Dim pj_str As String
        Dim in_str As String
        Dim pj_go_in As String
        Dim runname As String
        Dim para As String
        Dim para_new As String
        Dim wind_model As String
        Dim jj As Integer

        'excel操作
        Dim exApp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        ' Try/Finally makes sure Excel is quit, its COM object is released and the culture is
        ' restored even when a file read, cell read or write throws.
        Try
            exApp.Visible = False
            Dim exBook As Microsoft.Office.Interop.Excel.Workbook = exApp.Workbooks.Open(excel_go)
            Dim exSheet As Microsoft.Office.Interop.Excel.Worksheet = exBook.Sheets("DLC63a")


            pj_str0 = System.IO.File.ReadAllText(pj_go) 'dtbladed.$pj
            pj_str = pj_str0
            ' The .IN path is the project path with its last three characters replaced by "IN",
            ' e.g. "C:\m\dtbladed.$PJ" becomes "C:\m\dtbladed.IN", so both files must sit side by
            ' side with a three-character extension.
            pj_go_in = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            in_str0 = System.IO.File.ReadAllText(pj_go_in) 'dtbladed.in
            in_str = in_str0
            '读入参数
            '（1）计算设置
            para = "CALCULATION"
            para_new = "14"
            ' A start offset of 1 is passed for these global keys, while the per-row edits below
            ' pass the index of an "MSTART ..." section marker so the key is replaced within that
            ' section.
            process_replace_para(pj_str, para, para_new, 1)
            ' The same calculation code is set in both texts, but the project text uses the key
            ' CALCULATION and the .IN text uses CALCN.
            process_calculation_type(pj_str, para_new)  '修改simulation来确定分析目的
            para = "CALCN"
            para_new = "14"
            process_replace_para(in_str, para, para_new, 1)
            process_calculation_type(in_str, para_new) '修改simulation代表的分析类型


            '（2）风场
            wind_model = 3
            ' wind_model is declared as String, so the 3 is stored as "3" before it is passed to
            ' both the project-side and .IN-side wind routines.
            process_wind_model(pj_str, wind_model)
            process_wave_model(pj_str, 1)
            process_current_model(pj_str)
            process_tide_model(pj_str) '无潮流数据

            process_wind_model_in(in_str, wind_model)
            process_wave_model_in(in_str, 1)
            process_current_model_in(in_str)
            process_tide_model_in(in_str) '无潮流数据
            ' The texts with the global edits are stored as the baseline; each row starts again
            ' from this copy, so one row's values never leak into the next.
            pj_str0 = pj_str
            in_str0 = in_str
            '（2）开始提取数据
            jj = 15
            runname = "run_name"
            Do While runname <> ""
                runname = exBook.Sheets("DLC63a").cells(jj, 3).value
                pj_str = pj_str0 '根据用户要求可能是.pj
                in_str = in_str0 '默认.in
                ' The name is applied before the blank check, but for the terminating blank row
                ' the copies are simply discarded because nothing is written.
                process_run_name(pj_str, runname) '修改工况名称
                process_run_name(in_str, runname)

                If runname <> "" Then
                    '!平台计算输入
                    '（1）平台计算输入--风况
                    '风况

                    '风场选择风况
                    para = "UBAR"
                    para_new = exBook.Sheets("DLC63a").cells(jj, 4).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WINDSEL"))

                    para = "TI" '风场紊流值
                    ' Turbulence intensities are entered as percentages in columns 6 to 8 and
                    ' divided by 100, e.g. 12 becomes 0.12.
                    para_new = exBook.Sheets("DLC63a").cells(jj, 6).value / 100
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WINDSEL"))

                    para = "TI_V" 'v方向ti
                    para_new = exBook.Sheets("DLC63a").cells(jj, 7).value / 100
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WINDSEL"))

                    para = "TI_W" 'w方向ti_w
                    para_new = exBook.Sheets("DLC63a").cells(jj, 8).value / 100
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WINDSEL"))

                    para = "FLINC" '剖面与u（z0)方向的倾角
                    ' Angle columns are multiplied by a fixed factor, e.g. 90 × 0.0174532777… ≈
                    ' 1.570795; the same factor is used for WDIR, MUW, MUCW, MUCS and MUCN.
                    para_new = exBook.Sheets("DLC63a").cells(jj, 9).value * 0.01745327777777778
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WINDSEL"))
                    para = "WINDF" '导入风场文件名称
                    ' The wind file path is built from the row's column 4 value as a subfolder and
                    ' column 10 as the file name, e.g. wind_go "D:\w", 10 and "s1" give
                    ' "D:\w\DLC63(71_82)\10\s1.wnd".
                    para_new = wind_go + "\DLC63(71_82)\"
                    para_new = para_new & exBook.Sheets("DLC63a").cells(jj, 4).value & "\"
                    para_new = para_new & exBook.Sheets("DLC63a").cells(jj, 10).value & ".wnd"
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WINDSEL"))


                    '波浪
                    para = "WSHEAR" '波浪是否考虑风切变
                    para_new = exBook.Sheets("DLC63a").cells(jj, 11).value 'wshear： 风速速度剪切指数
                    ' WSHEAR is searched for from the "MSTART WINDV" marker, not the WINDSEL
                    ' marker used by the other wind keys.
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WINDV"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WINDV"))

                    para = "IDUM" '波谱类型
                    para_new = exBook.Sheets("DLC63a").cells(jj, 12).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WAVE"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WAVE"))

                    para = "HS" '有效波高
                    para_new = exBook.Sheets("DLC63a").cells(jj, 13).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WAVE"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WAVE"))

                    para = "TP" '峰值周期
                    para_new = exBook.Sheets("DLC63a").cells(jj, 14).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WAVE"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WAVE"))

                    para = "GAMMA" '为jonswap过程中峰值升高因子 -1.0 代表原来文件中的wave spectrum
                    para_new = exBook.Sheets("DLC63a").cells(jj, 15).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WAVE"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WAVE"))
                    para = "HC" '耦合作用下波浪高度cos(beta*Hs) / Hs
                    para_new = exBook.Sheets("DLC63a").cells(jj, 16).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WAVE"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WAVE"))

                    para = "TNW" '正常波谱周期
                    para_new = exBook.Sheets("DLC63a").cells(jj, 17).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WAVE"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WAVE"))
                    para = "TC" '耦合作用下波浪周期C1 /√(1 - sin2(beta)+ (Hs / C12 )(C2 / C1 )2 ) (见方程5.7)
                    para_new = exBook.Sheets("DLC63a").cells(jj, 18).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WAVE"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WAVE"))
                    '（2）、平台输入--海流

                    'I)稳定流 
                    para = "ICURRW" '表面流
                    ' ICURRW, ICURRS and ICURRN are always set to 1, whatever the sheet contains.
                    para_new = 1
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))
                    para = "NSVEL" '流速垂直层数
                    para_new = exBook.Sheets("DLC63a").cells(jj, 19).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))
                    para = "NSDEPTH" '不同层数起始的距海平面高度，月海平面为0，单位米
                    ' NSDEPTH comes from the fixed cell at row 10, column 13, so every run gets
                    ' the same value rather than a per-row one.
                    para_new = exBook.Sheets("DLC63a").cells(10, 13).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))
                    para = "ICURRS" '百年一遇表面流
                    para_new = 1
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))
                    para = "US0Z0" '百年一遇在z0下的流速
                    para_new = exBook.Sheets("DLC63a").cells(jj, 20).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))
                    '3)潮流
                    para = "ICURRN"
                    para_new = 1
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))

                    para = "NSCURRN" '取样数量
                    para_new = exBook.Sheets("DLC63a").cells(jj, 21).value  '潮流考虑的数据的个数
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))
                    para = "TIDE" '潮位高度  只有一个值
                    para_new = exBook.Sheets("DLC63a").cells(jj, 22).value
                    ' Tide goes through dedicated routines rather than process_replace_para, with
                    ' separate versions for the project text and the .IN text.
                    process_tide_update(pj_str, para, para_new)
                    process_tide_update_in(in_str, para, para_new)


                    '浪向，海流方地理北的角度
                    para = "WDIR"
                    ' Direction keys are placed by section: WDIR in WINDSEL, MUW in WAVE, and
                    ' MUCW, MUCS and MUCN in CURRENT.
                    para_new = exBook.Sheets("DLC63a").cells(jj, 24).value * 0.01745327777777778
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WINDSEL"))

                    para = "MUW"
                    para_new = exBook.Sheets("DLC63a").cells(jj, 25).value * 0.01745327777777778
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART WAVE"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART WAVE"))

                    para = "MUCW"
                    para_new = exBook.Sheets("DLC63a").cells(jj, 26).value * 0.01745327777777778
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))

                    para = "MUCS"
                    para_new = exBook.Sheets("DLC63a").cells(jj, 27).value * 0.01745327777777778
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))

                    para = "MUCN"
                    para_new = exBook.Sheets("DLC63a").cells(jj, 28).value * 0.01745327777777778
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART CURRENT"))


                    '（3）模拟控制
                    para = "OUTSTR" '是否对时间历程文件进行扰动
                    para_new = exBook.Sheets("DLC63a").cells(jj, 29).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART SIMCON"))
                    para = "ENDT" '计算终止时间
                    para_new = exBook.Sheets("DLC63a").cells(jj, 30).value
                    process_replace_para(pj_str, para, para_new, pj_str.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_str, para, para_new, in_str.IndexOf("MSTART SIMCON"))


                    '！修改：输出文件位置
                    process_replace_para(in_str, "PATH", out_go + "\run\DLC63a\" + runname, 1)
                    process_replace_para(in_str, "RUNNAME", runname, 1)
                    '建立文件夹
                    IO.Directory.CreateDirectory(out_go + "\run\DLC63a\" + runname)
                    System.IO.File.WriteAllText(out_go + "\run\DLC63a\" + runname + "\" + runname + ".$PJ", pj_str)
                    ' The project file is named after the run, while the .IN file always keeps the
                    ' fixed name dtbladed.IN inside its run folder.
                    System.IO.File.WriteAllText(out_go + "\run\DLC63a\" + runname + "\dtbladed.IN", in_str)
                End If
                ' Blank rows also advance jj, but because the loop condition tests runname, the
                ' first blank row ends processing after this increment.
                jj = jj + 1
            Loop

        Finally
            ''''''''''''''退出EXCEL进程'''''''''''''
            exApp.DisplayAlerts = False
            exApp.Quit()
            ' Releasing the COM reference and then forcing a collection lets the out-of-process
            ' Excel instance close instead of staying in memory.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(exApp)
            GC.Collect()
            ' Restoring the saved culture returns the thread to its original number formatting for
            ' any code that runs afterwards.
            System.Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try

    End Sub
End Module
