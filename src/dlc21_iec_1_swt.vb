''' <summary>
''' Builds one simulation project file per row of the "DLC21" worksheet from a shared template
''' project file. The template text is read from pj_go, and two edits are made once for all rows: a
''' CALCULATION value and the wind model. Each row from row 11 then starts again from that prepared
''' text. The row's cells set keys found after section markers such as "MSTART WINDSEL", "MSTART
''' SIMCON", "MSTART PITCHFAIL" and "MSTART SAFETYSYSTEM". Column 16 picks one of four pitch
''' scenarios, "a" to "d". The result goes to out_go\run\DLC21\&lt;run&gt;\&lt;run&gt;.$PJ, and
''' Excel is shut down and the thread culture restored in the Finally block.
''' </summary>
Module dlc21_iec_1_swt
    Public Sub process_dlc21_iec_1_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim previousCulture As System.Globalization.CultureInfo
        previousCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Forcing en-US makes every number written into my_value use "." as the decimal point,
        ' whatever the machine's culture; the previous culture is put back in the Finally block.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim my_run_name As String
        Dim my_pj As String
        Dim my_txt As String
        Dim my_para As String
        Dim my_value As String
        Dim my_count As Integer
        Dim my_str_index As Integer
        Dim my_str_index_2 As Integer

        ' Excel is started before the Try, so if this call fails the Finally cleanup does not run;
        ' once it succeeds, Excel is always quit.
        Dim EXapp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim EXwb As Microsoft.Office.Interop.Excel.Workbook
        Dim EXws As Microsoft.Office.Interop.Excel.Worksheet
        Try
            EXapp.Visible = False
            EXwb = EXapp.Workbooks.Open(excel_go)

            EXws = EXwb.Sheets("DLC21")

            my_pj = System.IO.File.ReadAllText(pj_go)
            my_txt = my_pj

            'replace transient initiallization item
            my_para = "CALCULATION"
            ' The last argument is a start position in the text: 1 here, a section marker's index
            ' elsewhere. If a marker is absent, IndexOf passes -1 on unchanged.
            my_value = "10" 'black sea time period
            process_replace_para(my_txt, my_para, my_value, 1)

            'process wind type item
            Dim my_wind_type As String
            ' The Integer 3 is implicitly converted to the string "3" for the wind model call.
            my_wind_type = 3 'simplify wind condition 
            process_wind_model(my_txt, my_wind_type)

            'get the begin line number
            my_count = 11 'begin from row 11
            my_run_name = "run_name"
            ' my_pj now holds the template with the global edits; each row copies it back into
            ' my_txt, so one row's edits never leak into the next.
            my_pj = my_txt

            ' An empty column 3 cell yields Nothing, which VB compares equal to "", so the loop
            ' ends at the first blank run name and that row is not written.
            Do Until my_run_name = ""
                my_run_name = EXwb.Sheets("DLC21").cells(my_count, 3).value
                my_txt = my_pj
                If my_run_name <> "" Then
                    my_para = "UBAR"
                    my_value = EXwb.Sheets("DLC21").cells(my_count, 4).value
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART WINDSEL"))

                    my_para = "TI"
                    ' Columns 6 to 8 hold percentages, so 16 becomes 0.16.
                    my_value = EXwb.Sheets("DLC21").cells(my_count, 6).value / 100
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART WINDSEL"))

                    my_para = "TI_V"
                    my_value = EXwb.Sheets("DLC21").cells(my_count, 7).value / 100
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART WINDSEL"))

                    my_para = "TI_W"
                    my_value = EXwb.Sheets("DLC21").cells(my_count, 8).value / 100
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART WINDSEL"))

                    my_para = "FLINC"
                    ' Degrees are converted to radians with 3.14159/180, so 8 degrees becomes
                    ' about 0.1396.
                    my_value = EXwb.Sheets("DLC21").cells(my_count, 9).value * (3.14159 / 180)
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART WINDSEL"))

                    my_para = "WDIR"
                    my_value = EXwb.Sheets("DLC21").cells(my_count, 10).value * (3.14159 / 180)
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART WINDSEL"))

                    my_para = "WINDF"
                    ' The wind file path is wind_go, then the fixed folder DLC13(21_22_24_51),
                    ' then a folder named by the column 4 wind speed, then the column 11 name with
                    ' ".wnd" added.
                    my_value = wind_go + "\DLC13(21_22_24_51)\" & EXwb.Sheets("DLC21").cells(my_count, 4).value & "\" & EXwb.Sheets("DLC21").cells(my_count, 11).value & ".wnd"
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART WINDSEL"))

                    my_para = "WSHEAR"
                    my_value = EXwb.Sheets("DLC21").cells(my_count, 12).value
                    ' Each marker index is looked up again after the previous edit, because
                    ' replacements change the text length and shift later positions.
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART WINDV"))

                    my_para = "OUTSTR"
                    my_value = EXwb.Sheets("DLC21").cells(my_count, 13).value
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART SIMCON"))

                    my_para = "ENDT"
                    my_value = EXwb.Sheets("DLC21").cells(my_count, 15).value
                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART SIMCON"))

                    ' Column 16 letters other than a to d get no pitch or safety edits, but the
                    ' row's file is still written.
                    If EXwb.Sheets("DLC21").cells(my_count, 16).value = "a" Then
                        'V > Vin 
                        'pitch runaway and failure
                        'no action
                        my_para = "TIMER1::Threshold"
                        ' In case "a" the column 14 time becomes the TIMER1 threshold, and the
                        ' timer output is a fixed stop command.
                        my_value = EXwb.Sheets("DLC21").cells(my_count, 14).value
                        process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("Subcomponent parameters"))

                        my_para = "TIMER1::Output"
                        my_value = "StopCommand=60"
                        process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("Subcomponent parameters"))
                    Else
                        If EXwb.Sheets("DLC21").cells(my_count, 16).value = "b" Then
                            'V < Vin
                            'pitch runaway without failure
                            my_value = EXwb.Sheets("DLC21").cells(my_count, 17).value * (3.14159 / 180) 'for edding the pitch runaway
                            ' The pitch rate from column 17 is converted to radians and passed as
                            ' the same value three times, comma-separated.
                            process_pitch_srunaway(my_txt, my_value & ", " & my_value & ", " & my_value)

                            my_para = "FAILTIME"
                            my_value = EXwb.Sheets("DLC21").cells(my_count, 14).value
                            process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART PITCHFAIL"))
                            'time on, use for safety system
                            my_para = "TIMEON"
                            my_value = "-1"
                            ' TIMEON is set to -1 for cases b, c and d.
                            process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART SAFETYSYSTEM"))

                            my_para = "TIME"
                            my_value = "2"
                            ' Starting the key's length into "TIMEON" skips its own "TIME" prefix, so the
                            ' next "TIME" key after it is replaced.
                            process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("TIMEON") + my_para.Length)

                            my_para = "TIMEVAL"
                            ' Division binds tighter than addition, so this is column 14 +
                            ' 2/|column 17|; for example 10 and -4 give 10.5.
                            my_value = EXwb.Sheets("DLC21").cells(my_count, 14).value + 2 / Math.Abs(EXwb.Sheets("DLC21").cells(my_count, 17).value)
                            process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART SAFETYSYSTEM"))
                        Else
                            If EXwb.Sheets("DLC21").cells(my_count, 16).value = "c" Then
                                'V > Vin
                                'pitch runaway + pitch failure
                                my_value = EXwb.Sheets("DLC21").cells(my_count, 17).value * (3.14159 / 180)
                                ' Case "c" makes exactly the same edits as case "b".
                                process_pitch_srunaway(my_txt, my_value & ", " & my_value & ", " & my_value)

                                my_para = "FAILTIME"
                                my_value = EXwb.Sheets("DLC21").cells(my_count, 14).value
                                process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART PITCHFAIL"))

                                'time on, use for safety system
                                my_para = "TIMEON"
                                my_value = "-1"
                                process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART SAFETYSYSTEM"))

                                my_para = "TIME"
                                my_value = "2"
                                process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("TIMEON") + my_para.Length)

                                my_para = "TIMEVAL"
                                my_value = EXwb.Sheets("DLC21").cells(my_count, 14).value + 2 / Math.Abs(EXwb.Sheets("DLC21").cells(my_count, 17).value)
                                process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART SAFETYSYSTEM"))
                            Else
                                If EXwb.Sheets("DLC21").cells(my_count, 16).value = "d" Then
                                    'V < Vin
                                    'pitch runaway + pitch failure
                                    my_value = EXwb.Sheets("DLC21").cells(my_count, 17).value * (3.14159 / 180)
                                    process_pitch_srunaway(my_txt, my_value & ", " & my_value & ", " & my_value)

                                    my_para = "PFAIL"
                                    ' Case "d" sets PFAIL to "R,M,M" and then rewrites the whole
                                    ' RECOV and FAILRATE lines by hand instead of calling the
                                    ' replace helper.
                                    my_value = "R,M,M"
                                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART PITCHFAIL"))

                                    ' The 0-based IndexOf result is used as InStr's 1-based start,
                                    ' so the search begins one character before the marker;
                                    ' subtracting 1 turns InStr's 1-based hit into a 0-based
                                    ' index. InStr raises an exception if the marker is missing
                                    ' and the start becomes -1.
                                    my_str_index = InStr(my_txt.IndexOf("MSTART PITCHFAIL"), my_txt, "RECOV") - 1
                                    my_str_index_2 = InStr(my_str_index, my_txt, vbCrLf)
                                    ' The count removes everything from the key up to, but not
                                    ' including, the line's CR. Example: the key at index 100 and
                                    ' the CR at index 109 give InStr 110, and 110-100-1 = 9
                                    ' characters (100 to 108) are removed, so the line break is
                                    ' kept.
                                    my_txt = my_txt.Remove(my_str_index, my_str_index_2 - my_str_index - 1)
                                    ' The rebuilt line has the key, a tab, a space and three -1
                                    ' values, inserted where the old text began.
                                    my_txt = my_txt.Insert(my_str_index, "RECOV" & vbTab & " " & "-1" & ", " & "-1" & ", " & "-1")

                                    my_str_index = InStr(my_txt.IndexOf("MSTART PITCHFAIL"), my_txt, "FAILRATE") - 1
                                    my_str_index_2 = InStr(my_str_index, my_txt, vbCrLf)
                                    my_txt = my_txt.Remove(my_str_index, my_str_index_2 - my_str_index - 1)
                                    my_value = EXwb.Sheets("DLC21").cells(my_count, 17).value * (3.14159 / 180)
                                    ' FAILRATE gets the column 17 rate in radians three times, the
                                    ' same value used for the runaway call above.
                                    my_txt = my_txt.Insert(my_str_index, "FAILRATE" & vbTab & " " & my_value & ", " & my_value & ", " & my_value)


                                    my_para = "FAILTIME"
                                    my_value = EXwb.Sheets("DLC21").cells(my_count, 14).value
                                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART PITCHFAIL"))

                                    'time on, use for safety system
                                    my_para = "TIMEON"
                                    my_value = "-1"
                                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART SAFETYSYSTEM"))

                                    my_para = "TIME"
                                    my_value = "2"
                                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("TIMEON") + my_para.Length)

                                    my_para = "TIMEVAL"
                                    my_value = EXwb.Sheets("DLC21").cells(my_count, 14).value + 2 / Math.Abs(EXwb.Sheets("DLC21").cells(my_count, 17).value)
                                    process_replace_para(my_txt, my_para, my_value, my_txt.IndexOf("MSTART SAFETYSYSTEM"))
                                End If
                            End If
                        End If
                    End If

                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites any earlier file, so two rows with the same run name leave only
                    ' the later row's output.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC21\" & my_run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC21\" & my_run_name & "\" & my_run_name & ".$PJ", my_txt)
                End If
                my_count = my_count + 1
            Loop

        Finally
            ' The workbook is never saved, so alerts are turned off first to keep Quit from
            ' showing a save prompt. The COM release and GC.Collect help the Excel process exit,
            ' and the culture is restored even when a row throws.
            EXapp.DisplayAlerts = False
            EXapp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(EXapp)
            EXapp = Nothing
            EXwb = Nothing
            EXws = Nothing
            GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = previousCulture
        End Try

    End Sub
End Module
