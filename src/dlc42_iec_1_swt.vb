' Builds one project file per row of the DLC42 worksheet from a single template project text. It
' applies the calculation and wind model settings once, then reads rows from row 11 down and
' copies each row's cells into named parameters through process_replace_para. Each call gets the
' position of a section marker, such as MSTART WINDSEL, found in the current text. Excel runs
' hidden, and the Finally block quits it and restores the thread culture even when an error
' occurs.
Imports Microsoft.Office.Interop
Module dlc42_iec_1_swt
    Public Sub process_dlc42_iec_1_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        ' Keeps the caller's culture and switches to en-US, so numbers turned into text for the
        ' project file use a period as the decimal separator.
        Dim myculture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim run_name As String
        Dim pj_txt_c As String
        Dim para_name, para_value As String
        Dim wind_model As String
        Dim dlc_cnt As Integer
        Dim xl_app As Excel.Application = CreateObject("Excel.Application")
        Dim xl_wb As Excel.Workbook
        Dim xl_ws As Excel.Worksheet
        Try

            xl_app.Visible = False
            xl_wb = xl_app.Workbooks.Open(excel_go)
            xl_ws = xl_wb.Sheets("DLC42")
            pj_txt_c = IO.File.ReadAllText(pj_go)

            para_name = "CALCULATION"
            para_value = "10"
            process_replace_para(pj_txt_c, para_name, para_value, 1)

            wind_model = 3
            process_wind_model(pj_txt_c, wind_model)

            dlc_cnt = 11
            run_name = "run_name"

            ' run_name starts non-empty so the loop body runs at least once. The loop stops at the
            ' first row whose column 3 is empty, so an empty row 11 writes nothing.
            Do Until run_name = ""
                run_name = xl_wb.Sheets("DLC42").cells(dlc_cnt, 3).value

                If run_name <> "" Then
                    para_name = "UBAR"
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 4).value
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART WINDSEL"))

                    para_name = "TI"
                    ' Columns 6 to 8 are percentages, so a cell value of 16 is written as 0.16.
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 6).value / 100
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 7).value / 100
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 8).value / 100
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    ' Columns 9 and 10 are both multiplied by the same fixed factor before they
                    ' are written.
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 9).value * 0.01745327777777778
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 10).value * 0.01745327777777778
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART WINDSEL"))

                    para_name = "WINDF"
                    ' If column 4 holds 12 and column 11 holds s1, the result is
                    ' wind_go\DLC16(21_22_24_42_51)\12\s1.wnd.
                    para_value = wind_go & "\DLC16(21_22_24_42_51)\" & xl_wb.Sheets("DLC42").cells(dlc_cnt, 4).value & "\" & _
                    xl_wb.Sheets("DLC42").cells(dlc_cnt, 11).value & ".wnd"
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 12).value
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART WINDV"))


                    ' The timer threshold comes from column 16, and the timer output is always the
                    ' fixed StopCommand=50. Both are placed relative to the Subcomponent
                    ' parameters marker.
                    para_name = "TIMER1::Threshold"
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 16).value
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("Subcomponent parameters"))
                    para_name = "TIMER1::Output"
                    para_value = "StopCommand=50"
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("Subcomponent parameters"))
                    para_name = "OUTSTR"
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 17).value
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = xl_wb.Sheets("DLC42").cells(dlc_cnt, 18).value
                    process_replace_para(pj_txt_c, para_name, para_value, pj_txt_c.IndexOf("MSTART SIMCON"))


                    ' CreateDirectory does not fail when the folder already exists, and
                    ' WriteAllText overwrites. A rerun for run name R1 replaces
                    ' out_go\run\DLC42\R1\R1.$PJ.
                    IO.Directory.CreateDirectory(out_go & "\run\DLC42\" & run_name)
                    IO.File.WriteAllText(out_go & "\run\DLC42\" & run_name & "\" & run_name & ".$PJ", pj_txt_c)

                End If
                    ' The row counter advances for every row read, including the empty row that
                    ' ends the loop.
                    dlc_cnt = dlc_cnt + 1
            Loop

        Finally
            ' Alerts are turned off so that Quit is not held up by a prompt about the opened
            ' workbook.
            xl_app.DisplayAlerts = False
            xl_app.Quit()

            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xl_app)
            xl_app = Nothing
            xl_wb = Nothing
            xl_ws = Nothing
            GC.Collect()


            System.Threading.Thread.CurrentThread.CurrentCulture = myculture
        End Try

    End Sub
End Module
