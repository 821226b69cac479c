' Generates one simulation input pair for each row of the DLC41 sheet. A template project file and
' its matching .IN file are read, and the settings shared by every run are applied once through
' the dlc_p helpers. Each row then starts from those prepared texts, gets its own wind, azimuth
' and simulation values, and is saved under out_go\run\DLC41\<run name>. The thread culture is set
' to en-US for the whole run, and the Finally block restores it and shuts Excel down.
Imports System.IO
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Module dlc41_iec_1
    Sub process_dlc41_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        'read excel
        Dim originalCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Implicit Double-to-String conversions below follow the current culture, so en-US writes
        ' a period as the decimal separator whatever the machine locale is.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        ' Excel runs hidden through late binding, and its process is shut down in Finally even
        ' when reading or writing throws.
        Dim xlApp As Excel.Application = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            Dim xlwork As Workbook = xlApp.Workbooks.Open(excel_go)
            Dim xlwork_sheet As Worksheet = xlwork.Sheets.Item("DLC41")
            'read pj
            Dim pj_text As String = File.ReadAllText(pj_go)
            Dim pj_out As String = pj_text

            'read IN
            Dim in_go As String = pj_go.Substring(0, Len(pj_go) - 3) + "IN"

            ' The .IN path comes from the project path by dropping its last three characters and
            ' appending IN, so C:\m\base.$PJ becomes C:\m\base.IN; if that file is missing, this
            ' throws before any run is written.
            Dim in_text As String = File.ReadAllText(in_go)
            Dim in_out As String = in_text
            '---------------------------------------write contents--------
            Dim tmp_c As String
            Dim tmp_txt As String
            '       calc pj
            tmp_c = "CALCULATION"
            tmp_txt = "11"
            ' These settings go into the shared texts before the loop, so every run generated
            ' below inherits them.
            dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, 1)
            '       calc in
            tmp_c = "CALCN"
            tmp_txt = "11"
            dlc_p.process_replace_para(in_out, tmp_c, tmp_txt, 1)
            '       wind model  
            Dim wind_model As String = 1
            dlc_p.process_wind_model(pj_out, wind_model)
            dlc_p.process_wind_model_in(in_out, wind_model)
            '       nstop model
            dlc_p.process_nstop_model(pj_out)
            dlc_p.process_nstop_model_in(in_out)
            'convert
            pj_text = pj_out
            in_text = in_out

            'read text
            Dim db_index = 11
            Dim db_run_name As String = "run_name"
            ' Rows are read from row 11 downward, with the run name in column 3. The seed value
            ' only makes the loop enter. An empty cell yields Nothing, which VB string comparison
            ' treats as equal to "", so the first blank run name ends the loop and later rows are
            ' not read.
            Do While (db_run_name <> "")
                db_run_name = xlwork.Sheets.Item("DLC41").cells(db_index, 3).value '----------------------run_name
                pj_out = pj_text
                in_out = in_text
                If (db_run_name <> "") Then
                    '---------------------------------------write paras  pc--------

                    '       VUSTART
                    tmp_c = "USPD"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 4).value
                    ' The section offset is looked up afresh in the current text for each call
                    ' rather than cached; IndexOf gives -1 when the marker is absent.
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_out, tmp_c, tmp_txt, in_out.IndexOf("MSTART WINDSEL"))
                    '       FLINC
                    tmp_c = "FLINC"
                    ' Columns 5, 6 and 8 hold degrees and are converted to radians, for example 90
                    ' * (3.14159 / 180) = 1.570795, formatted with a period under en-US.
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 5).value * (3.14159 / 180)
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_out, tmp_c, tmp_txt, in_out.IndexOf("MSTART WINDSEL"))
                    '       WDIR
                    tmp_c = "WDIR"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 6).value * (3.14159 / 180)
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_out, tmp_c, tmp_txt, in_out.IndexOf("MSTART WINDSEL"))
                    '       WSHEAR
                    tmp_c = "WSHEAR"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 7).value
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART WINDV"))
                    dlc_p.process_replace_para(in_out, tmp_c, tmp_txt, in_out.IndexOf("MSTART WINDV"))
                    '       V0
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 8).value * (3.14159 / 180)
                    ' The initial azimuth is written by its own helpers instead of a key
                    ' replacement.
                    dlc_p.process_azimuth_initial(pj_out, tmp_txt)
                    dlc_p.process_azimuth_initial_in(in_out, tmp_txt)
                    '       T_STOP
                    tmp_c = "T_STOP"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 9).value
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(in_out, tmp_c, tmp_txt, in_out.IndexOf("MSTART SIMCON"))
                    '       OUTSTR
                    tmp_c = "OUTSTR"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 10).value
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(in_out, tmp_c, tmp_txt, in_out.IndexOf("MSTART SIMCON"))
                    '       ENDT
                    tmp_c = "ENDT"
                    tmp_txt = xlwork.Sheets.Item("DLC41").cells(db_index, 11).value
                    dlc_p.process_replace_para(pj_out, tmp_c, tmp_txt, pj_out.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(in_out, tmp_c, tmp_txt, in_out.IndexOf("MSTART SIMCON"))
                    '---------------------------------------write run path  pj--------
                    dlc_p.process_replace_para(in_out, "PATH", out_go + "\run\DLC41\" + db_run_name, 1)
                    dlc_p.process_replace_para(in_out, "RUNNAME", db_run_name, 1)
                    '---------------------------------------write files--------
                    Directory.CreateDirectory(out_go + "\run\DLC41\" + db_run_name)
                    File.WriteAllText(out_go + "\run\DLC41\" + db_run_name + "\" + db_run_name + ".$PJ", pj_out)
                    File.WriteAllText(out_go + "\run\DLC41\" + db_run_name + "\dtbladed.IN", in_out)
                End If
                db_index += 1
            Loop
        Finally
            ' Turning alerts off lets Quit close Excel without a save prompt; the COM release and
            ' forced collection let the hidden Excel process exit.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = originalCI
        End Try
    End Sub

End Module
