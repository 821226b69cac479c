' Produces one project file per row of the DLC41 sheet, for a layout that uses TIMER1 subcomponent
' settings where the companion routine uses T_STOP and initial azimuth. Only the .$PJ template is
' edited, and no .IN file is read or written. CALCULATION and the wind model are set once before
' the loop. Each row from row 11 onward then writes its values into the text and saves <run
' name>.$PJ under out_go\run\DLC41\<run name>.
Imports System.IO
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Module dlc41_iec_1_swt
    Sub process_dlc41_iec_1_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        'read excel
        Dim originalCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' The en-US culture makes converted numbers use a period decimal separator, and Finally
        ' puts the previous culture back.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim xlApp As Excel.Application = CreateObject("Excel.Application")
        Dim xlwork As Workbook
        Dim xlwork_sheet As Worksheet
        Try
            xlApp.Visible = False
            xlwork = xlApp.Workbooks.Open(excel_go)
            xlwork_sheet = xlwork.Sheets.Item("DLC41")
            'read pj
            Dim pj_text As String = File.ReadAllText(pj_go)
            Dim pj_out As String = pj_text
            '---------------------------------------write contents--------
            Dim tmp_c As String
            Dim tmp_txt As String
            '       calc
            tmp_c = "CALCULATION"
            tmp_txt = "10"
            ' Unlike the companion routine, this one writes 10 for CALCULATION.
            dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, 1)
            '       wind model
            Dim wind_model As String = 1
            dlc_p.process_wind_model(pj_out, wind_model)
            'read text
            Dim db_index = 11
            Dim db_run_name As String = "run_name"
            ' The loop stops at the first row whose column 3 cell is empty, because Nothing
            ' compares equal to "" in VB.
            Do While (db_run_name <> "")
                db_run_name = xlwork.Sheets.Item("DLC41").cells(db_index, 3).value '----------------------run_name
                ' pj_out is not restored from pj_text between rows, so each row edits the text
                ' left by the previous row.
                If (db_run_name <> "") Then
                    '---------------------------------------write paras  pc--------
                    '       VUSTART
                    tmp_c = "USPD"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 4).value
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART WINDSEL"))
                    '       FLINC
                    tmp_c = "FLINC"
                    ' Only columns 5 and 6 are degree values converted to radians, for example 45
                    ' * (3.14159 / 180) ≈ 0.785398.
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 5).value * (3.14159 / 180)
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART WINDSEL"))
                    '       WDIR
                    tmp_c = "WDIR"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 6).value * (3.14159 / 180)
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART WINDSEL"))
                    '       WSHEAR
                    tmp_c = "WSHEAR"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 7).value
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART WINDV"))
                    '       TIMER1 threshold
                    tmp_c = "TIMER1::Threshold"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 8).value
                    ' Both TIMER1 keys are located from the "Subcomponent parameters" offset; the
                    ' threshold comes from column 8, while the output text is the same fixed
                    ' string for every row.
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("Subcomponent parameters"))
                    '       TIMER1 output
                    tmp_c = "TIMER1::Output"
                    tmp_txt = "StopCommand=50"
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("Subcomponent parameters"))
                    '       OUTSTR
                    tmp_c = "OUTSTR"
                    ' With no T_STOP column, OUTSTR and ENDT sit one column left of the companion
                    ' layout, in columns 9 and 10.
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 9).value
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART SIMCON"))
                    '       ENDT
                    tmp_c = "ENDT"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 10).value
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART SIMCON"))
                    '---------------------------------------write files--------
                    Directory.CreateDirectory(out_go + "\run\DLC41\" + db_run_name)
                    ' An existing project file with the same run name is overwritten.
                    File.WriteAllText(out_go + "\run\DLC41\" + db_run_name + "\" + db_run_name + ".$PJ", pj_out)
                End If
                db_index += 1
            Loop
        Finally
            ' After Quit, the COM release, the cleared references and the forced collection drop
            ' what this method holds on Excel, so the hidden process can end.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            xlApp = Nothing
            xlwork = Nothing
            xlwork_sheet = Nothing
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = originalCI
        End Try
    End Sub
End Module
