' Generates one Bladed project file per run listed on the DLC31 sheet of an Excel workbook,
' editing only the .$PJ template and producing no .IN file. Shared settings are applied once:
' calculation code "10", the wind model, and two timer subcomponents. Each non-empty row from row
' 11 then sets the wind, shear, output and end-time values and writes out_go\run\DLC31\<run
' name>\<run name>.$PJ. Excel is quit and the thread culture restored even if a step throws.
Imports System.Globalization
Imports System.Threading

Module dlc31_iec_1_swt
    Public Sub process_dlc31_iec_1_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        Dim current As System.Globalization.CultureInfo
        Dim sr_pj_text, sr_pj_text_tmp As String
        Dim para_name As String
        Dim para_value As String
        Dim cell_i As Integer
        Dim run_name As String
        Dim app_excel As Microsoft.Office.Interop.Excel.Application
        Dim excel_workbook As Microsoft.Office.Interop.Excel.Workbook
        Dim excel_worksheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim wind_model As String
        current = System.Threading.Thread.CurrentThread.CurrentCulture
        ' en-US makes the radian values below format with a dot decimal separator.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        app_excel = CreateObject("Excel.Application")
        Try
            app_excel.Visible = False
            excel_workbook = app_excel.Workbooks.Open(excel_go)
            excel_worksheet = excel_workbook.Sheets("DLC31")

            sr_pj_text = System.IO.File.ReadAllText(pj_go)
            sr_pj_text_tmp = sr_pj_text

            para_name = "CALCULATION"
            para_value = "10"
            call process_replace_para(sr_pj_text_tmp, para_name, para_value, 1)

            wind_model = 1
            call process_wind_model(sr_pj_text_tmp, wind_model)

            ' The four timer edits pass the offset of the "Subcomponent parameters" text, which
            ' ties each lookup to that part of the project.
            para_name = "TIMER1::Threshold"
            para_value = "60"
            call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("Subcomponent parameters"))

            para_name = "TIMER1::Output"
            ' The CR LF pair makes this value span two lines. The second line adds a
            ' "TIMER2::Input SimulationPhase" entry after the TIMER1 output.
            para_value = "StopCommand=50" + Chr(13) + Chr(10) + "TIMER2::Input                               SimulationPhase"
            call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("Subcomponent parameters"))

            para_name = "TIMER2::Threshold"
            para_value = "2.0"
            call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("Subcomponent parameters"))

            para_name = "TIMER2::Output"
            para_value = "StopCommand=0"
            call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("Subcomponent parameters"))

            ' Starts at row 11 and stops at the first empty cell in column C, which reads as
            ' Nothing and compares equal to "".
            cell_i = 11
            run_name = "run_name"
            Do While run_name <> ""

                ' There is no reset from sr_pj_text here, so each row edits the text left by the
                ' previous row. Every row sets the same six keys again.
                run_name = excel_workbook.Sheets("DLC31").cells(cell_i, 3).value
                If run_name <> "" Then
                    para_name = "USPD"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 4).value
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    ' Columns E and F are converted from degrees to radians with 3.14159/180, so
                    ' 30 becomes about 0.52360.
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 5).value * (3.14159 / 180)
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 6).value * (3.14159 / 180)
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 7).value
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART WINDV"))

                    para_name = "OUTSTR"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 9).value
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 10).value
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART SIMCON"))

                    ' Each run gets its own folder. Existing files of the same run name are
                    ' overwritten.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC31\" + run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLC31\" + run_name + "\" + run_name + ".$PJ", sr_pj_text_tmp)

                End If
                cell_i = cell_i + 1
            Loop
        Finally
            ' Quit closes the workbook without a save prompt. ReleaseComObject and GC.Collect then
            ' let the hidden Excel process exit.
            app_excel.DisplayAlerts = False
            app_excel.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(app_excel)
            app_excel = Nothing
            excel_workbook = Nothing
            excel_worksheet = Nothing
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = current
        End Try
    End Sub
End Module
