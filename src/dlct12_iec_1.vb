''' <summary>
''' Generates one project file per spreadsheet row by editing a template project text with values
''' from the "DLCT12" worksheet. The template is read once, given fixed defaults, and then for each
''' row has its wind, shear, pitch, output and simulation-time parameters replaced through the dlc_p
''' helpers. The result is written under out_go\run\DLCT12\&lt;run name&gt;. The thread culture is
''' switched for number formatting and restored in the Finally block, which also shuts down the
''' hidden Excel instance even if a row fails.
''' </summary>
Module dlct12_iec_1

    Public Sub process_dlct12_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

       
        Dim cult As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers below become strings when assigned to para_value. Forcing en-US gives them a "."
        ' decimal separator whatever the machine's locale is. The original culture is restored at
        ' the end.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")


        Dim run_name As String, pj_box As String, para_name As String, para_value As String
        Dim xl_line As Integer

        Dim objApp_xl As Microsoft.Office.Interop.Excel.Application = CType(CreateObject("Excel.Application"), Microsoft.Office.Interop.Excel.Application)
        Dim objBook_xl As Microsoft.Office.Interop.Excel.Workbook
        Dim objSheet_xl As Microsoft.Office.Interop.Excel.Worksheet
        Try

            objApp_xl.Visible = False

            objBook_xl = objApp_xl.Workbooks.Open(excel_go)
            objSheet_xl = objBook_xl.Sheets("DLCT12")


            ' The template is loaded once and never reloaded, so every row's edits are applied to
            ' the same pj_box text that the earlier rows used.
            pj_box = System.IO.File.ReadAllText(pj_go)

            'Default spectrum parameters
            para_name = "CALCULATION"
            para_value = "14"
            dlc_p.process_replace_para(pj_box, para_name, para_value, 1)

            'Default wind sampling method
            dlc_p.process_wind_model(pj_box, 3)

            ' Data rows start at row 11 of the sheet.
            xl_line = 11

            ' A non-empty placeholder so the While loop runs at least once. The real name is read
            ' at the top of the loop.
            run_name = "run_name"

            While run_name <> ""

                ' An empty cell in column 3 ends the loop, because an empty string or Nothing
                ' compares equal to "". Any rows after the first gap are never read.
                run_name = objBook_xl.Sheets("DLCT12").cells(xl_line, 3).value
                If run_name <> "" Then

                    'spectrum parameters 
                    para_name = "UBAR"
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 4).value
                    ' The search start comes from the position of the section marker. If the
                    ' marker is absent, IndexOf returns -1 and that value is passed on unchanged.
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART WINDSEL"))

                    para_name = "TI"
                    ' Sheet values are percentages. For example, 16 becomes 0.16.
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 6).value / 100
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 7).value / 100
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 8).value / 100
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART WINDSEL"))

                    'wind direction
                    para_name = "FLINC"
                    ' The sheet value is scaled by a fixed factor. For example, 10 becomes about
                    ' 0.1745.
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 9).value * 0.01745327777777778
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 10).value * 0.01745327777777778
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART WINDSEL"))

                    'wind file name
                    para_name = "WINDF"
                    ' Column 4, the same cell used for UBAR, picks the subfolder. For example, 10
                    ' and "w01" give wind_go\DLCT\10\w01.wnd.
                    para_value = wind_go & "\DLCT\" & objBook_xl.Sheets("DLCT12").cells(xl_line, 4).value & "\" & objBook_xl.Sheets("DLCT12").cells(xl_line, 11).value & ".wnd"
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART WINDSEL"))


                    para_name = "WSHEAR"
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 12).value
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART WINDV"))

                    ' Only the first of the three comma-separated values comes from the sheet,
                    ' scaled like FLINC.
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 13).value * 0.01745327777777778 & ", 0, 0"
                    dlc_p.process_pitch_seizure(pj_box, para_value)

                    'output channel
                    para_name = "OUTSTR"
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 14).value
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART SIMCON"))

                    'simulation time
                    para_name = "ENDT"
                    para_value = objBook_xl.Sheets("DLCT12").cells(xl_line, 15).value
                    dlc_p.process_replace_para(pj_box, para_name, para_value, pj_box.IndexOf("MSTART SIMCON"))

                    'create project file for each case
                    IO.Directory.CreateDirectory(out_go & "\run\DLCT12\" & run_name)
                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites any earlier file for the same run name.
                    IO.File.WriteAllText(out_go & "\run\DLCT12\" & run_name & "\" & run_name & ".$PJ", pj_box)

                End If

                xl_line += 1

            End While

        Finally
            ' Alerts are turned off so that Quit does not stop on a save prompt.
            objApp_xl.DisplayAlerts = False
            objApp_xl.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp_xl)

            objApp_xl = Nothing
            objBook_xl = Nothing
            objSheet_xl = Nothing
            GC.Collect()

            ' Restoring the culture here means the caller's culture comes back even when an
            ' exception leaves the loop.
            System.Threading.Thread.CurrentThread.CurrentCulture = cult
        End Try
    End Sub


End Module
