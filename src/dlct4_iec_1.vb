''' <summary>
''' Builds one project file per load-case row from the "DLCT4" sheet of an Excel workbook. It reads
''' the project text at pj_go and sets the calculation and wind model once. It then walks the sheet
''' from row 11, passing each row's cells as keyed values to process_replace_para and
''' process_azimuth_initial together with pj_mod, and writes the result to out_go\run\DLCT4\&lt;run
''' name&gt;\&lt;run name&gt;.$PJ. The thread culture is forced to en-US for the whole run. The
''' Finally block quits Excel and restores the previous culture even when reading or writing fails.
''' </summary>
Module dlct4_iec_1
    Public Sub process_dlct4_iec_1(pj_go As String, excel_go As String, out_go As String)
        Dim old_culture As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Under en-US, numeric cell values turned into the String key_val are written with a
        ' period as the decimal separator, whatever the machine's regional settings.
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        Dim run_name As String
        Dim i As Integer

        'Khai bao bien
        Dim objexc As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim objworkbook As Microsoft.Office.Interop.Excel.Workbook
        Dim objwsL As Microsoft.Office.Interop.Excel.Worksheet
        Try
            objexc.Visible = False
            objworkbook = objexc.Workbooks.Open(excel_go)
            objwsL = objworkbook.Sheets("DLCT4")

            Dim pj_mod As String = IO.File.ReadAllText(pj_go)


            Dim key, key_val As String

            key = "CALCULATION"
            key_val = "11"
            process_replace_para(pj_mod, key, key_val, 1)

            Dim wind_model As String = 4
            process_wind_model(pj_mod, wind_model)

            ' Data rows start at row 11. run_name is seeded with a non-empty value so the loop
            ' body runs at least once. The loop stops at the first row whose column C is blank, so
            ' rows after a gap are never read.
            i = 11
            run_name = "run_name"
            Do Until run_name = ""
                run_name = objworkbook.Sheets("DLCT4").cells(i, 3).value

                If run_name <> "" Then

                    key = "WSSTRT"
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 4).value
                    ' The start position is searched again on every call, because each replacement
                    ' can change where the block sits in the text.
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART WINDSEL"))

                    key = "DIRAMP"
                    ' Multiplying by this factor turns degrees into radians. For example, 30 in
                    ' column H becomes about 0.5236.
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 8).value * 0.01745327777777778
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART WINDSEL"))

                    key = "DIRTYPE"
                    key_val = "H"
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART WINDSEL"))

                    key = "DIRTIMEP"
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 10).value
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART WINDSEL"))

                    key = "DIRSTIME"
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 11).value
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART WINDSEL"))

                    key = "FLINC"
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 12).value * 0.01745327777777778
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART WINDSEL"))

                    key = "DIRSTRT"
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 13).value * 0.01745327777777778
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART WINDSEL"))

                    key = "WSHEAR"
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 14).value
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART WINDV"))

                    ' Column O is in degrees and is converted the same way before it is passed to
                    ' the azimuth routine.
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 15).value * 0.01745327777777778
                    process_azimuth_initial(pj_mod, key_val)

                    key = "T_STOP"
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 16).value
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART SIMCON"))

                    key = "OUTSTR"
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 17).value
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART SIMCON"))

                    key = "ENDT"
                    key_val = objworkbook.Sheets("DLCT4").cells(i, 18).value
                    process_replace_para(pj_mod, key, key_val, pj_mod.IndexOf("MSTART SIMCON"))

                    ' CreateDirectory does nothing if the folder exists, and WriteAllText
                    ' overwrites. A repeated run name therefore replaces the earlier row's file.
                    IO.Directory.CreateDirectory(out_go & "\run\DLCT4\" & run_name)
                    IO.File.WriteAllText(out_go & "\run\DLCT4\" & run_name & "\" & run_name & ".$PJ", pj_mod)

                End If

                i = i + 1
            Loop

        Finally
            ' With alerts off, Quit closes the opened workbook without a save prompt, and the
            ' workbook is never saved.
            objexc.DisplayAlerts = False
            objexc.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objexc)
            objexc = Nothing

            objworkbook = Nothing
            objwsL = Nothing

            GC.Collect() 'force final cleanup
            ' The culture is restored last, so it applies even if the Excel cleanup above succeeds
            ' only in part.
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub
End Module
