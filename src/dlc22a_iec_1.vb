Module dlc22a_iec_1

    Public Sub process_dlc22a_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        'preparatory tasks
        Dim PJstring As String, INstring As String
        Dim THISCULTUREINFO As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers are turned into text below, so en-US keeps a "." decimal separator in the
        ' written files. The user's culture is restored at the end.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        'preparatory tasks
        Dim run_name As String, para_name As String, para_value As String, pj_mid As String, in_mid As String
        Dim jrow As Integer
        Dim obj_Excel As Microsoft.Office.Interop.Excel.Application, obj_Book As Microsoft.Office.Interop.Excel.Workbook, obj_Sheet As Microsoft.Office.Interop.Excel.Worksheet
        obj_Excel = CreateObject("Excel.Application")
        Try
            obj_Excel.Visible = False
            obj_Book = obj_Excel.Workbooks.Open(excel_go)
            obj_Sheet = obj_Book.Sheets("DLC22a")
            PJstring = System.IO.File.ReadAllText(pj_go)
            pj_mid = PJstring
            ' Swaps the last three characters of the project path for "IN". For example,
            ' "C:\m\base.$PJ" becomes "C:\m\base.IN", so both files must share a base name.
            INstring = pj_go.Substring(0, Len(pj_go) - 3) & "IN"  'Note: the excel sheet name must be same as dlc name
            INstring = System.IO.File.ReadAllText(INstring)
            in_mid = INstring
            para_name = "CALCULATION"
            para_value = 10
            dlc_p.process_replace_para(pj_mid, para_name, para_value, 1)
            para_name = "CALCN"
            para_value = 10
            dlc_p.process_replace_para(in_mid, para_name, para_value, 1)
            Dim wind_type As String
            wind_type = 3
            dlc_p.process_wind_model(pj_mid, wind_type)
            dlc_p.process_wind_model_in(in_mid, wind_type)
            'Process Simulation Paras
            jrow = 11
            run_name = "run_name"
            ' PJstring and INstring now hold the shared template: calculation type and wind model set,
            ' with no per-run values yet.
            PJstring = pj_mid
            INstring = in_mid
            ' Rows are read from row 11 down. The first blank run name in column 3 ends the loop, so
            ' any rows after a gap are ignored.
            While run_name <> ""          ' This step defines the loop.'
                run_name = obj_Book.Sheets("DLC22a").cells(jrow, 3).value 'run name
                ' Each run starts again from the template, so values from the previous row never carry
                ' over.
                pj_mid = PJstring
                in_mid = INstring
                If run_name <> "" Then
                    para_name = "UBAR"
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 4).value
                    ' The search starts at the WINDSEL section, so only that section's UBAR is
                    ' replaced.
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART WINDSEL"))
                    para_name = "TI"
                    ' The sheet gives turbulence intensity in percent. For example, 16 becomes 0.16.
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 6).value / 100
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART WINDSEL"))
                    para_name = "TI_V"
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 7).value / 100
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART WINDSEL"))
                    para_name = "TI_W"
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 8).value / 100
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART WINDSEL"))
                    para_name = "FLINC"
                    ' For example, 8 degrees times 0.0174532777… gives about 0.1396 radians.
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 9).value * 0.01745327777777778             'change the unit from degree to radium.
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 10).value * 0.01745327777777778
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART WINDSEL"))  'the string to be redefined is the pj_mid string
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART WINDSEL"))
                    ' location of  external wind file
                    para_name = "WINDF"
                    ' The wind file path is keyed by mean wind speed (column 4) and file name (column
                    ' 11). For example, 12 and "s1" give "…\DLC13(21_22_24_51)\12\s1.wnd".
                    para_value = wind_go & "\DLC13(21_22_24_51)\" & obj_Book.Sheets("DLC22a").cells(jrow, 4).value & "\" & obj_Book.Sheets("DLC22a").cells(jrow, 11).value & ".wnd"
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART WINDSEL"))  'the string to be redefined is the pj_mid string
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART WINDSEL"))
                    para_name = "WSHEAR"
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 12).value
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART WINDV"))
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART WINDV"))
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 13).value * 0.01745327777777778             'change the unit from degree to radium.
                    dlc_p.process_azimuth_initial(pj_mid, para_value)
                    dlc_p.process_azimuth_initial_in(in_mid, para_value)
                    para_name = "OUTSTR"
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 14).value
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART SIMCON"))           'Because Bladed has the same variable names for geometry paramenters and some control paramenters.
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART SIMCON"))
                    para_name = "ENDT"
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 16).value
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART SIMCON"))           'Because Bladed has the same variable names for geometry paramenters and some control paramenters.
                    dlc_p.process_replace_para(in_mid, para_name, para_value, in_mid.IndexOf("MSTART SIMCON"))
                    'then we deal wwith the control fault setting. FAULTENABLED should be True always
                    para_name = "FAULTENABLED"
                    para_value = "True"
                    ' Fault keys are set in the project text only. The IN file gets its fault settings
                    ' from process_overspeed_in below.
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART CONTROLFAIL"))
                    'FAULTTIME
                    para_name = "FAULTTIME"
                    para_value = obj_Book.Sheets("DLC22a").cells(jrow, 15).value
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART CONTROLFAIL"))           'Because Bladed has the same variable names for geometry paramenters and some control paramenters.
                    ' The IN file receives the same fault time and the code 8. This code must stay
                    ' equal to FAULTVAL below.
                    dlc_p.process_overspeed_in(in_mid, para_value, 8)
                    'FAULTVAL, will be choose the overspeed event.
                    para_name = "FAULTVAL"
                    para_value = 8
                    dlc_p.process_replace_para(pj_mid, para_name, para_value, pj_mid.IndexOf("MSTART CONTROLFAIL"))           'Because Bladed has the same variable names for geometry paramenters and some control paramenters.
                    ' Note, the IN_mid and PJ_mid were changed in above subs using ByRef function, we now wants to save the strings to files
                    dlc_p.process_replace_para(in_mid, "PATH", out_go & "\run\DLC22a\" & run_name, 1)
                    dlc_p.process_replace_para(in_mid, "RUNNAME", run_name, 1)
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC22a\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC22a\" & run_name & "\" & run_name & ".$PJ", pj_mid)       'the string was automatically updated after these loops. Assuming we already had wind.PJ, INFLOW.IN file in "09_iec_1_DLC_11"
                    System.IO.File.WriteAllText(out_go & "\run\DLC22a\" & run_name & "\dtbladed.IN", in_mid)
                End If
                jrow = jrow + 1
            End While
        Finally
            ' Turning off alerts stops Quit from asking to save the workbook.
            obj_Excel.DisplayAlerts = False
            obj_Excel.Quit()
            'Trash catching
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj_Excel)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = THISCULTUREINFO
        End Try
    End Sub

End Module
