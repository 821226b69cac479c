''' <summary>
''' For each filled row of the DLCT3 worksheet from row 11 down, the code sets wind, azimuth and
''' simulation-control parameters in the text read from pj_go, then writes one file per row to
''' out_go\run\DLCT3\&lt;run name&gt;\&lt;run name&gt;.$PJ. Excel runs hidden through COM, and the
''' loop ends at the first row whose column C is empty. pj_content is read once and carried from row
''' to row without being reread, so any value a row does not set keeps the previous row's edit. The
''' Finally block quits Excel and restores the thread culture, even when reading fails.
''' </summary>
Module dlct3_iec_1
    Public Sub process_dlct3_iec_1(pj_go As String, excel_go As String, out_go As String)

        ' The culture is saved before the switch so that Finally can put it back.
        Dim saved_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US") 'to avoid regional setting case: 1.33->1,33


        Dim run_name, pj_content, para_name, para_value As String
        Dim i_row As Integer

        Dim xlApp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim xlWb As Microsoft.Office.Interop.Excel.Workbook
        Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet
        Try
            xlApp.Visible = False
            xlWb = xlApp.Workbooks.Open(excel_go)
            ' A workbook without a DLCT3 sheet throws here, and Finally still closes Excel.
            xlSheet = xlWb.Sheets("DLCT3")

            pj_content = System.IO.File.ReadAllText(pj_go)


            para_name = "CALCULATION"
            ' The value is held as a String, so 11 becomes "11". The fourth argument is a position
            ' in pj_content: 1 here, and later the IndexOf of a section marker.
            para_value = 11
            process_replace_para(pj_content, para_name, para_value, 1)

            Dim Mod_Wind_FLAG As String
            Mod_Wind_FLAG = 4
            process_wind_model(pj_content, Mod_Wind_FLAG)

            ' Data rows start at row 11, and column C holds the run name used for the folder and
            ' file names.
            i_row = 11
            run_name = "run_name"
            ' An empty cell returns Nothing, which VB string comparison treats as equal to "", so
            ' the loop stops there.
            While run_name <> ""
                run_name = xlWb.Sheets("DLCT3").cells(i_row, 3).value
                If run_name <> "" Then

                    para_name = "WSSTRT"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 4).value
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "WSAMP"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 5).value
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "DIRAMP"
                    ' Degrees become radians with factor 3.14159/180, about 0.0174533. For
                    ' example, 90 gives about 1.570795, written with a '.' decimal point because
                    ' the culture is en-US.
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 6).value * (3.14159 / 180)
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "WSTYPE"
                    para_value = "H"
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "DIRTYPE"
                    para_value = "H"
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    ' Speed and direction share column 8 for this value, and both read column 9
                    ' for the start time below.
                    para_name = "WSTIMEP"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 8).value
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "DIRTIMEP"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 8).value
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "WSSTIME"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 9).value
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "DIRSTIME"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 9).value
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 10).value * (3.14159 / 180)
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "DIRSTRT"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 11).value * (3.14159 / 180)
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 12).value
                    ' Unlike the WINDSEL parameters above, WSHEAR is located from the MSTART WINDV
                    ' marker.
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART WINDV"))


                    ' Column 13 holds an angle in degrees. After conversion it goes to
                    ' process_azimuth_initial instead of a named replacement.
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 13).value * (3.14159 / 180)

                    process_azimuth_initial(pj_content, para_value)

                    ' T_STOP, OUTSTR and ENDT are located from the MSTART SIMCON marker.
                    para_name = "T_STOP"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 14).value
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART SIMCON"))

                    para_name = "OUTSTR"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 15).value
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = xlWb.Sheets("DLCT3").cells(i_row, 16).value
                    process_replace_para(pj_content, para_name, para_value, pj_content.IndexOf("MSTART SIMCON"))

                    ' CreateDirectory does not fail if the folder already exists, and WriteAllText
                    ' overwrites. A repeated run name therefore keeps only the last row's file.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLCT3\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLCT3\" & run_name & "\" & run_name & ".$PJ", pj_content)
                End If
                i_row = i_row + 1

            End While




        Finally
            ' Alerts are turned off so Quit closes the unsaved workbook without a prompt.
            xlApp.DisplayAlerts = False

            xlApp.Quit()

            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)


            xlApp = Nothing
            xlWb = Nothing
            xlSheet = Nothing

            ' A forced collection finalizes the remaining COM wrappers, such as the workbook and
            ' sheet objects, so the Excel process can exit.
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = saved_culture
        End Try

    End Sub
End Module
