' Builds one simulation project file per spreadsheet row from a single template project file. The
' template at pj_go gets its shared settings (CALCULATION and wind model) once. Then rows of the
' "DLC21" sheet, from row 11 on, are read until column 3 is empty. For each row a fresh copy of
' the template gets that row's wind, turbulence, shear, output, end-time and fault settings, and
' is written to out_go\run\DLC21\<run name>\<run name>.$PJ. The thread culture is forced to en-US
' for the whole run, and Excel is shut down and the culture restored in the Finally block.
Imports Microsoft.Office.Interop

Module dlc21_iec_1

    Public Sub process_dlc21_iec_1(pj_go As String, excel_go As String, wind_go As String, out_go As String)

        Dim old_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers are turned into text by plain concatenation and conversion, so en-US makes the
        ' decimal separator a point: a turbulence cell of 16 becomes "0.16", never "0,16".
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim pj_text As String, run_name As String, head As String, match_text As String, replace_text As String, wind_m As String, i As Integer

        Dim oApp As Excel.Application
        ' Excel is started late-bound and hidden; the Finally block quits it even when opening the
        ' workbook or writing a file throws.
        oApp = CreateObject("Excel.Application")
        Try
            oApp.Visible = False
            Dim oBook As Excel.Workbook = oApp.Workbooks.Open(excel_go)

            Dim oSheet As Excel.Worksheet = oBook.Sheets("DLC21")


            pj_text = IO.File.ReadAllText(pj_go)

            head = pj_text
            match_text = "CALCULATION"
            replace_text = "10"
            ' The final argument is the search start index; here the search starts at 1.
            process_replace_para(head, match_text, replace_text, 1)

            ' '3' - 50% upper bound NTM TURB
            ' '4' - 95% upper bound NTM TURB
            wind_m = 3
            ' wind_m is a String, so the 3 goes to the helper as the text "3".
            Call process_wind_model(head, wind_m)


            ' Row 11 is the first data row. The seed value "run_name" only lets the loop run once;
            ' it stops at the first row whose column 3 is empty, so rows after a blank gap are
            ' never processed.
            i = 11
            run_name = "run_name"
            ' pj_text now holds the template with the settings shared by every case already applied.
            pj_text = head
            Do While run_name <> ""

                run_name = oBook.Sheets("DLC21").cells(i, 3).value
                ' Each row starts again from the shared template, so nothing set for one run
                ' carries into the next.
                head = pj_text

                If run_name <> "" Then
                    match_text = "UBAR"
                    replace_text = oBook.Sheets("DLC21").cells(i, 4).value
                    ' Each search starts at the index of its section marker, so the name is looked
                    ' for from that section onward rather than from the top of the file.
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART WINDSEL"))

                    match_text = "TI"
                    ' Columns 6 to 8 are percentages and are divided by 100, so 12 becomes 0.12.
                    replace_text = oBook.Sheets("DLC21").cells(i, 6).value / 100
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART WINDSEL"))

                    match_text = "TI_V"
                    replace_text = oBook.Sheets("DLC21").cells(i, 7).value / 100
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART WINDSEL"))

                    match_text = "TI_W"
                    replace_text = oBook.Sheets("DLC21").cells(i, 8).value / 100
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART WINDSEL"))

                    match_text = "FLINC"
                    ' Angle columns are multiplied by this constant, so 8 becomes about 0.139626.
                    replace_text = oBook.Sheets("DLC21").cells(i, 9).value * 0.01745327777777778
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART WINDSEL"))

                    match_text = "WDIR"
                    replace_text = oBook.Sheets("DLC21").cells(i, 10).value * 0.01745327777777778
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART WINDSEL"))

                    match_text = "WINDF"
                    ' Column 4 also serves as the folder name: with wind_go "D:\w", column 4 = 10
                    ' and column 11 = "s1", the path is "D:\w\DLC13(21_22_24_51)\10\s1.wnd".
                    replace_text = wind_go & "\DLC13(21_22_24_51)\" & oBook.Sheets("DLC21").cells(i, 4).value & "\" & _
                                   oBook.Sheets("DLC21").cells(i, 11).value & ".wnd"
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART WINDSEL"))

                    match_text = "WSHEAR"
                    replace_text = oBook.Sheets("DLC21").cells(i, 12).value
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART WINDV"))
                    match_text = "OUTSTR"
                    replace_text = oBook.Sheets("DLC21").cells(i, 13).value
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART SIMCON"))
                    match_text = "ENDT"
                    replace_text = oBook.Sheets("DLC21").cells(i, 15).value
                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART SIMCON"))

                    ' Column 16 picks the fault case. "a" enables a control fault with value 7;
                    ' "b" and "c" set a pitch runaway; "d" sets pitch-fine with control-fault
                    ' value 6. Any other value leaves the fault settings as in the template.
                    ' Column 14 gives the fault time in every case.
                    If oBook.Sheets("DLC21").cells(i, 16).value = "a" Then
                        match_text = "FAULTENABLED"
                        replace_text = "True"
                        Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART CONTROLFAIL"))


                        match_text = "FAULTTIME"
                        replace_text = oBook.Sheets("DLC21").cells(i, 14).value
                        Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART CONTROLFAIL"))

                        match_text = "FAULTVAL"
                        replace_text = 7
                        Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART CONTROLFAIL"))


                    Else
                        If oBook.Sheets("DLC21").cells(i, 16).value = "b" Then

                            'replace parameters in data block

                            replace_text = oBook.Sheets("DLC21").cells(i, 17).value * 0.01745327777777778
                            ' The single rate from column 17 is passed as three comma-separated
                            ' copies of the same value.
                            Call process_pitch_srunaway(head, replace_text & ", " & replace_text & ", " & replace_text)

                            match_text = "FAILTIME"
                            replace_text = oBook.Sheets("DLC21").cells(i, 14).value
                            Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART PITCHFAIL"))

                        Else

                            If oBook.Sheets("DLC21").cells(i, 16).value = "c" Then

                                'replace parameters in data block

                                replace_text = oBook.Sheets("DLC21").cells(i, 17).value * 0.01745327777777778
                                Call process_pitch_srunaway(head, replace_text & ", " & replace_text & ", " & replace_text)

                                match_text = "FAILTIME"
                                replace_text = oBook.Sheets("DLC21").cells(i, 14).value
                                Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART PITCHFAIL"))
                            Else

                                If oBook.Sheets("DLC21").cells(i, 16).value = "d" Then

                                    'replace parameters in data block

                                    replace_text = oBook.Sheets("DLC21").cells(i, 17).value * 0.01745327777777778
                                    Call process_pitch_cfine(head, replace_text)

                                    match_text = "FAULTENABLED"
                                    replace_text = "True"
                                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART CONTROLFAIL"))

                                    match_text = "FAULTTIME"
                                    replace_text = oBook.Sheets("DLC21").cells(i, 14).value
                                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART CONTROLFAIL"))


                                    match_text = "FAULTVAL"
                                    replace_text = 6
                                    Call process_replace_para(head, match_text, replace_text, head.IndexOf("MSTART CONTROLFAIL"))

                                End If


                            End If


                        End If


                    End If

                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites. Two rows with the same run name therefore leave only the later
                    ' row's file.
                    IO.Directory.CreateDirectory(out_go & "\run\DLC21\" & run_name)
                    IO.File.WriteAllText(out_go & "\run\DLC21\" & run_name & "\" & run_name & ".$PJ", head)

                End If

                i = i + 1

            Loop

        Finally
            ' Turning off alerts keeps Quit from stopping on a prompt about the still-open
            ' workbook.
            oApp.DisplayAlerts = False
            oApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oApp)

            ' Forcing a collection lets the runtime release the COM wrappers still held for the
            ' workbook and sheet after the application object is released.
            GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try

    End Sub
End Module
