' Generates one project file for each row of the DLCT3 worksheet from a single template text file.
' A hidden Excel instance opens the workbook, and the template is read into t_out. A few fixed
' settings are applied once before the loop. Each row's cells then overwrite wind, shear, azimuth,
' timer and simulation parameters, and the result is written to a folder named after the run.
' t_out is not reloaded inside the loop, so each row starts from the text left by the previous
' row.
Imports Microsoft.Office.Interop

Module dlct3_iec_1_swt
    Public Sub process_dlct3_iec_1_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)

        Dim culture_old As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Forcing en-US makes converted numbers use a dot as the decimal separator, so a radian
        ' value such as 0.5236 is written as "0.5236" and not "0,5236". The Finally block restores
        ' the old culture.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim cell_c, t_out, para, P_value, windmodel As String
        Dim cell_r As Integer

        ' The late-bound CreateObject starts a separate Excel process, and the Finally block quits
        ' it even if opening the workbook fails.
        Dim xlapp As Excel.Application = CreateObject("Excel.Application")
        Dim xwkbk As Excel.Workbook
        Dim xwksht As Excel.Worksheet
        Try
            xlapp.Visible = False
            xwkbk = xlapp.Workbooks.Open(excel_go)

            xwksht = xlapp.Sheets("DLCT3")

            t_out = System.IO.File.ReadAllText(pj_go)


            para = "CALCULATION"
            P_value = "10"
            call process_replace_para(t_out, para, P_value, 1)

            ' The integer 4 is converted to the String "4" for windmodel.
            windmodel = 4
            call process_wind_model(t_out, windmodel)

            ' Data rows start at row 11. Seeding cell_c with a non-empty value lets the loop
            ' begin, and it stops at the first row whose column 3 is empty, because an empty
            ' cell's Nothing compares equal to "".
            cell_r = 11
        
            cell_c = "run_name"
        
            While cell_c <> ""
                cell_c = xwkbk.Sheets("DLCT3").cells(cell_r, 3).value

                If cell_c <> "" Then
                    para = "WSSTRT"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 4).value
                    ' The start position is recomputed for every call because earlier replacements
                    ' can change the length of the text before the WINDSEL block.
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "WSAMP"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 5).value
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "DIRAMP"
                    ' The factor converts degrees to radians, so 30 degrees becomes about 0.5236.
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 6).value * 0.01745327777777778 'from degree to radian
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "WSTYPE"
                    P_value = "H"
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "DIRTYPE"
                    P_value = "H"
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "WSTIMEP"
                    ' Column 8 supplies both the wind speed period and the direction period.
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 8).value
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "DIRTIMEP"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 8).value
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "WSSTIME"
                    ' Column 9 supplies both start times, so speed and direction changes begin
                    ' together.
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 9).value
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))
                
                    para = "DIRSTIME"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 9).value
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "FLINC"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 10).value * 0.01745327777777778 'from degree to radian
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "DIRSTRT"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 11).value * 0.01745327777777778 'from degree to radian
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDSEL"))

                    para = "WSHEAR"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 12).value
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART WINDV"))

                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 13).value * 0.01745327777777778 'from degree to radian
                    ' The initial azimuth in column 13 goes through the same degree-to-radian
                    ' conversion before it is applied.
                    call process_azimuth_initial(t_out, P_value)

                    para = "TIMER1::Threshold"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 14).value
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("Subcomponent parameters"))

                    para = "TIMER1::Output"
                    P_value = "StopCommand=50"
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("Subcomponent parameters"))

                    para = "OUTSTR"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 15).value
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART SIMCON"))

                    para = "ENDT"
                    P_value = xwkbk.Sheets("DLCT3").cells(cell_r, 16).value
                    call process_replace_para(t_out, para, P_value, t_out.IndexOf("MSTART SIMCON"))

                    ' CreateDirectory does nothing if the folder already exists, so rerunning the
                    ' tool overwrites earlier files.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLCT3\" & cell_c)

                    ' The file name repeats the run name from column 3, for example
                    ' out_go\run\DLCT3\R1\R1.$PJ.
                    System.IO.File.WriteAllText(out_go & "\run\DLCT3\" & cell_c & "\" & cell_c & ".$PJ", t_out)
                End If

                cell_r = cell_r + 1
            End While

        Finally
            ' With alerts off, Quit closes without a save prompt, so the workbook is never saved.
            xlapp.DisplayAlerts = False
            xlapp.Quit()

            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)

            xlapp = Nothing

            xwkbk = Nothing

            xwksht = Nothing

            ' Forcing a collection after the release helps the Excel process exit.
            GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = culture_old
        End Try
    End Sub
End Module
