' Builds one simulation project file per row of the "DLC42" sheet in an Excel workbook. The
' project text at pj_go is read once and given fixed settings (calculation, wind type 3, wave,
' current and tide models). Then, from row 15 down, each row's values are written into that same
' text, which is saved under out_go\run\DLC42\<run name>. Each parameter is passed to
' process_replace_para with the position of a section marker such as "MSTART WINDSEL" or "MSTART
' WAVE". Excel runs hidden, and the Finally block quits it and restores the thread culture even if
' a row fails.
Imports Microsoft.Office.Interop

Module dlc42_iec_3_swt
    Public Sub process_dlc42_iec_3_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim DefaultCultureInfo As System.Globalization.CultureInfo
        DefaultCultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is forced to en-US so that computed numbers such as 0.12 or 0.139626 turn
        ' into strings with a "." decimal point whatever the machine's locale is. The saved
        ' culture is restored in Finally.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")



        Dim run_name As String
        Dim pj_str As String
        Dim pattern_str As String
        Dim new_str As String
        Dim count As Integer

        Dim ExcelApp As Excel.Application, ExcelSht As Excel.Worksheet, ExcelBk As Excel.Workbook

        ExcelApp = CreateObject("Excel.Application")
        Try
            ExcelApp.Visible = False
            ExcelBk = ExcelApp.Workbooks.Open(excel_go)
            ExcelSht = ExcelBk.Sheets("DLC42")

            '为了保证能更改，使用字符串
            ' One string is edited in place for every row, so values carry over from row to row. Each
            ' row must set every parameter below, or it keeps the previous row's value.
            pj_str = System.IO.File.ReadAllText(pj_go)

            '操作pj文件

            pattern_str = "CALCULATION"
            new_str = "10"
            ' CALCULATION gets its fixed value with a start position of 1 rather than a section
            ' marker, so it is handled near the top of the text.
            Call process_replace_para(pj_str, pattern_str, new_str, 1)
            Dim wind_type As String = 3
            ' The model setup calls run once, before the row loop, so every generated run shares
            ' them. The loop only overwrites individual parameter values.
            Call process_wind_model(pj_str, wind_type)
            Call process_wave_model(pj_str, 0)
            Call process_current_model(pj_str)
            Call process_tide_model(pj_str)


            '生成run的文件

            count = 15
            ' The seed value is non-empty only so the loop is entered. Row 15 is the first data
            ' row, and the first row whose column 3 is empty ends the loop.
            run_name = "run_name"
            Do While run_name <> ""

                ' An empty cell yields Nothing. VB string comparison treats Nothing as "", so the
                ' If below skips it and the While test stops the loop.
                run_name = ExcelBk.Sheets("DLC42").cells(count, 3).value
                If (run_name <> "") Then

                    'UBAR
                    pattern_str = "UBAR"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 4).value
                    ' The marker position is worked out again for every call rather than cached,
                    ' so it follows the text as earlier replacements change its length.
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WINDSEL"))


                    'TI
                    pattern_str = "TI"
                    ' Sheet turbulence values are percentages and are divided by 100, e.g. 12
                    ' becomes 0.12. The same is done for TI_V and TI_W.
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 6).value / 100
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WINDSEL"))

                    'TI_V
                    pattern_str = "TI_V"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 7).value / 100
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WINDSEL"))

                    'TI_W
                    pattern_str = "TI_W"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 8).value / 100
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WINDSEL"))


                    'FLINC
                    pattern_str = "FLINC"
                    ' Degrees are turned into radians with 3.14159/180, e.g. 8 becomes 0.139626.
                    ' WDIR, MUW, MUCW and MUCN below use the same factor.
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 9).value * (3.14159 / 180)
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WINDSEL"))

                    'WINDF
                    pattern_str = "WINDF"
                    ' The wind file path uses column 4 (the same value written to UBAR) as the
                    ' folder and column 10 as the file name. For example, 11 and "a" give
                    ' wind_go\DLC16(21_22_24_42_51)\11\a.wnd.
                    new_str = wind_go & "\DLC16(21_22_24_42_51)\" & ExcelBk.Sheets("DLC42").cells(count, 4).value & "\" & ExcelBk.Sheets("DLC42").cells(count, 10).value & ".wnd"
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WINDSEL"))

                    'WSHEAR
                    pattern_str = "WSHEAR"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 11).value
                    ' WSHEAR is looked up from the "MSTART WINDV" marker, not "MSTART WINDSEL"
                    ' like the other wind values.
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WINDV"))

                    'IDUM
                    pattern_str = "IDUM"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 15).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WAVE"))

                    'HS
                    pattern_str = "HS"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 16).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WAVE"))

                    'TP
                    pattern_str = "TP"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 17).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WAVE"))

                    'GAMMA
                    pattern_str = "GAMMA"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 18).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WAVE"))

                    'ICURRW
                    pattern_str = "ICURRW"
                    ' ICURRW and ICURRN are set to the fixed value 1 for every row. Only their
                    ' speeds come from the sheet.
                    new_str = 1
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART CURRENT"))

                    'NSVEL
                    pattern_str = "NSVEL"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 19).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART CURRENT"))


                    'NSDEPTH
                    pattern_str = "NSDEPTH"
                    ' NSDEPTH always comes from the fixed cell at row 10, column 13, not from the
                    ' current row, so every run gets the same depth.
                    new_str = ExcelBk.Sheets("DLC42").cells(10, 13).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART CURRENT"))

                    'ICURRN
                    pattern_str = "ICURRN"
                    new_str = 1
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART CURRENT"))


                    'NSCURRN
                    pattern_str = "NSCURRN"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 20).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART CURRENT"))

                    'TIDE
                    pattern_str = "TIDE"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 21).value
                    ' TIDE is passed to process_tide_update with no section position, unlike the
                    ' other parameters.
                    Call process_tide_update(pj_str, pattern_str, new_str)

                    'WDIR
                    pattern_str = "WDIR"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 23).value * (3.14159 / 180)
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WINDSEL"))


                    'MUW
                    pattern_str = "MUW"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 24).value * (3.14159 / 180)
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART WAVE"))

                    'MUCW
                    pattern_str = "MUCW"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 25).value * (3.14159 / 180)
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART CURRENT"))

                    'MUCN
                    pattern_str = "MUCN"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 26).value * (3.14159 / 180)
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART CURRENT"))

                    'Simulation Control

                    'OUTSTR
                    pattern_str = "OUTSTR"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 27).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART SIMCON"))


                    'TIMER1::Threshold
                    pattern_str = "TIMER1::Threshold"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 28).value
                    ' The controller keys (TIMER1::…, WspSimAvg::Constant) are looked up from the
                    ' "Subcomponent parameters" text instead of an MSTART marker.
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("Subcomponent parameters"))

                    'TIMER1::Output
                    pattern_str = "TIMER1::Output"
                    new_str = "StopCommand=50"
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("Subcomponent parameters"))


                    'ENDT
                    pattern_str = "ENDT"
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 29).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("MSTART SIMCON"))


                    'WspSimAvg::Constant
                    pattern_str = "WspSimAvg::Constant"
                    ' This reuses column 4, so the constant matches the UBAR value written for the
                    ' same row.
                    new_str = ExcelBk.Sheets("DLC42").cells(count, 4).value
                    Call process_replace_para(pj_str, pattern_str, new_str, pj_str.IndexOf("Subcomponent parameters"))

                    ' CreateDirectory does nothing if the folder already exists. If two rows share
                    ' a run name, the later row's file replaces the earlier one.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC42\" & run_name)


                    ' The file is written from the current state of the shared text. Values set by
                    ' earlier rows stay in it unless this row overwrote them.
                    System.IO.File.WriteAllText(out_go & "\run\DLC42\" & run_name & "\" & run_name & ".$PJ", pj_str)

                End If

                count = count + 1

            Loop


        Finally
            ' DisplayAlerts is turned off so Quit closes the unsaved workbook without a prompt.
            ' ReleaseComObject and GC.Collect drop the COM references so the Excel process can
            ' exit.
            ExcelApp.DisplayAlerts = False
            ExcelApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelApp)
            ExcelApp = Nothing
            ExcelBk = Nothing
            ExcelSht = Nothing

            System.GC.Collect()


            System.Threading.Thread.CurrentThread.CurrentCulture = DefaultCultureInfo
        End Try

    End Sub

End Module
