' Generates one Bladed project file and one matching .IN file per run listed on the DLC31 sheet of
' an Excel workbook, starting from a template project and the .IN file beside it. Both templates
' are first given settings shared by every run: the calculation code, the wind model and the
' start-up values. The results become the baseline texts. Each non-empty row from row 11 down then
' rebuilds working copies from that baseline, applies that row's values, and writes them to
' out_go\run\DLC31\<run name>.
Imports System.Globalization
Imports System.Threading

Module dlc31_iec_1
    Public Sub process_dlc31_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        Dim file_name_IN As String
        Dim current As System.Globalization.CultureInfo
        current = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers turned into text below, such as the radian values, then use a dot as the decimal
        ' separator whatever the machine's locale. The Finally block restores the caller's
        ' culture.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim app_excel As Microsoft.Office.Interop.Excel.Application
        Dim excel_workbook As Microsoft.Office.Interop.Excel.Workbook
        Dim excel_worksheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim sr_pj_text, sr_IN_text, sr_pj_text_tmp, sr_IN_text_tmp As String
        Dim para_name As String
        Dim para_value As String
        Dim cell_i As Integer
        Dim run_name As String
        app_excel = CreateObject("Excel.Application")
        Try
            app_excel.Visible = False
            excel_workbook = app_excel.Workbooks.Open(excel_go)
            excel_worksheet = excel_workbook.Sheets("DLC31")
            sr_pj_text = System.IO.File.ReadAllText(pj_go)
            sr_pj_text_tmp = sr_pj_text
            ' Drops the last three characters and appends "IN", so "C:\m\t.$PJ" reads the template
            ' "C:\m\t.IN".
            file_name_IN = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            sr_IN_text = System.IO.File.ReadAllText(file_name_IN)
            sr_IN_text_tmp = sr_IN_text
            para_name = "CALCULATION"
            para_value = "13"
            call process_replace_para(sr_pj_text_tmp, para_name, para_value, 1)
            para_name = "CALCN"
            para_value = "13"
            call process_replace_para(sr_IN_text_tmp, para_name, para_value, 1)
            dim wind_model as String
            ' The integer 1 is stored as the string "1".
            wind_model = 1
            call process_wind_model(sr_pj_text_tmp, wind_model)
            call process_wind_model_in(sr_IN_text_tmp, wind_model)
            ' The start-up values come from cells P3 and P4 of the sheet. P4 is in degrees and is
            ' converted to radians, so 90 becomes about 1.5708.
            call process_startup_model(sr_pj_text_tmp, excel_workbook.Sheets("DLC31").cells(3,16).value, excel_workbook.Sheets("DLC31").cells(4,16).value * (3.14159 / 180))
            call process_startup_model_in(sr_IN_text_tmp, excel_workbook.Sheets("DLC31").cells(3,16).value, excel_workbook.Sheets("DLC31").cells(4,16).value * (3.14159 / 180))

            ' Whatever the shared calls above left in the working strings becomes the baseline
            ' that every run row starts from.
            sr_pj_text = sr_pj_text_tmp
            sr_IN_text = sr_IN_text_tmp

            cell_i = 11
            run_name = "run_name"
            ' The placeholder value lets the loop run at least once. An empty cell in column C
            ' reads as Nothing, which VB compares equal to "", so the first blank run name ends
            ' the loop.
            Do While run_name <> ""

                run_name = excel_workbook.Sheets("DLC31").cells(cell_i, 3).value

                ' Working copies are reset for every row, so one row's edits never carry into the
                ' next.
                sr_pj_text_tmp = sr_pj_text
                sr_IN_text_tmp = sr_IN_text

                If run_name <> "" Then
                    para_name = "USPD"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 4).value
                    ' Passes the offset of the "MSTART WINDSEL" header, which ties the lookup to
                    ' that section. If the header is absent, IndexOf gives -1.
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART WINDSEL"))
                    call process_replace_para(sr_IN_text_tmp, para_name, para_value, sr_IN_text_tmp.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    ' Column E holds degrees. It is scaled by 3.14159/180, so 8 becomes about
                    ' 0.13963.
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 5).value * (3.14159 / 180)
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART WINDSEL"))
                    call process_replace_para(sr_IN_text_tmp, para_name, para_value, sr_IN_text_tmp.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 6).value * (3.14159 / 180)
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART WINDSEL"))
                    call process_replace_para(sr_IN_text_tmp, para_name, para_value, sr_IN_text_tmp.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 7).value
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART WINDV"))
                    call process_replace_para(sr_IN_text_tmp, para_name, para_value, sr_IN_text_tmp.IndexOf("MSTART WINDV"))

                    ' Column H is passed as it stands to the supervisor routine for both files.
                    ' Column H is the only value not named by a parameter key here.
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 8).value
                    call process_supervisor_on(sr_pj_text_tmp, para_value)
                    call process_supervisor_on(sr_IN_text_tmp, para_value)

                    para_name = "OUTSTR"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 9).value
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART SIMCON"))
                    call process_replace_para(sr_IN_text_tmp, para_name, para_value, sr_IN_text_tmp.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = excel_workbook.Sheets("DLC31").cells(cell_i, 10).value
                    call process_replace_para(sr_pj_text_tmp, para_name, para_value, sr_pj_text_tmp.IndexOf("MSTART SIMCON"))
                    call process_replace_para(sr_IN_text_tmp, para_name, para_value, sr_IN_text_tmp.IndexOf("MSTART SIMCON"))

                    ' Only the .IN text receives the run's output path and name. The .$PJ text is
                    ' written without them.
                    call process_replace_para(sr_IN_text_tmp, "PATH", out_go + "\run\DLC31\" + run_name, 1)
                    call process_replace_para(sr_IN_text_tmp, "RUNNAME", run_name, 1)

                    ' CreateDirectory does nothing if the folder already exists. The WriteAllText
                    ' calls then overwrite any earlier files for a run of the same name.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC31\" + run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLC31\" + run_name + "\" + run_name + ".$PJ", sr_pj_text_tmp)
                    System.IO.File.WriteAllText(out_go + "\run\DLC31\" + run_name + "\dtbladed.IN", sr_IN_text_tmp)

                End If
                cell_i = cell_i + 1

            Loop
        Finally
            ' With alerts off, Quit closes the open workbook without a save prompt. The workbook
            ' was never saved, so the sheet stays unchanged.
            app_excel.DisplayAlerts = False
            app_excel.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(app_excel)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = current
        End Try
    End Sub
End Module
