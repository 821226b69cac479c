''' <summary>
''' Builds one simulation input file for each row of a spreadsheet by copying a text template and
''' rewriting named parameters in it. The template at pj_go is read once and given fixed
''' calculation, wind, wave, current and tide model settings. Rows of the "DLC21" sheet in the
''' workbook at excel_go are then read from row 15 until the first empty name in column 3. Each row
''' gets a fresh copy of the prepared template with its own wind, wave, current, tide, direction,
''' misalignment and simulation values, plus extra edits chosen by the letter in column 27, and the
''' result is written under out_go. Excel is driven through COM and the thread culture is set to
''' en-US for the run; the Finally block undoes both.
''' </summary>
Module dlc21_iec_3_swt
    Public Sub process_dlc21_iec_3_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        ' Saves the caller's culture so the Finally block can restore it; the en-US switch makes
        ' Double values turned into parameter strings use a dot as the decimal separator, e.g.
        ' 0.12 rather than 0,12.
        Dim culture As Globalization.CultureInfo
        culture = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim text, run_name As String
        Dim v As Integer

        ' Excel is started hidden through late-bound COM; every value read below comes from the
        ' "DLC21" sheet, looked up by name on each access.
        Dim app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim wb As Microsoft.Office.Interop.Excel.Workbook
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet
        Try
            app.Visible = False
            wb = app.Workbooks.Open(excel_go)
            ws = wb.Sheets("DLC21")

            ' These template-wide edits run once, before the row loop, so every row starts from
            ' the same prepared text held in text.
            text = System.IO.File.ReadAllText(pj_go)
            Dim re_text As String = text
            Dim no_para, para As String
            no_para = "CALCULATION"
            para = "10"
            process_replace_para(re_text, no_para, para, 1)
            ' The integer 3 is converted implicitly to the string "3" for the wind model call.
            Dim wind_model As String = 3
            process_wind_model(re_text, wind_model)
            process_wave_model(re_text, 0)
            process_current_model(re_text)
            process_tide_model(re_text)
            text = re_text

            ' Data rows begin at row 15; column 3 holds the run name, which also names the output
            ' folder and file.
            v = 15

            ' The placeholder only lets the While test pass on entry; the real name is read at the
            ' top of each pass. An empty cell reads as Nothing, which VB compares equal to "", so
            ' the first blank name ends the loop after v is incremented once more.
            run_name = "run_name"
            While run_name <> ""
                run_name = wb.Sheets("DLC21").cells(v, 3).value
                ' Restarting from text keeps one row's edits from carrying into the next.
                re_text = text
                If run_name <> "" Then

                    'wind
                    no_para = "UBAR"
                    para = wb.Sheets("DLC21").cells(v, 4).value
                    ' Each edit gets a start index from IndexOf on a section marker, so the search
                    ' for the name begins inside that section rather than at the top of the file.
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WINDSEL"))

                    no_para = "TI"
                    ' The cell value is divided by 100, so 12 in the sheet becomes 0.12 in the
                    ' file; TI_V and TI_W below follow the same rule.
                    para = wb.Sheets("DLC21").cells(v, 6).value / 100
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WINDSEL"))

                    no_para = "TI_V"
                    para = wb.Sheets("DLC21").cells(v, 7).value / 100
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WINDSEL"))

                    no_para = "TI_W"
                    para = wb.Sheets("DLC21").cells(v, 8).value / 100
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WINDSEL"))

                    no_para = "FLINC"
                    ' Angle columns are multiplied by this factor, so a sheet value of 10 becomes
                    ' about 0.1745; WDIR, MUW, MUCW, MUCN and the pitch values reuse it.
                    para = wb.Sheets("DLC21").cells(v, 9).value * 0.0174532777777777778
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WINDSEL"))

                    no_para = "WINDF"
                    ' The wind file path uses column 4, the same value written to UBAR, as a
                    ' subfolder and column 10 as the file name, e.g.
                    ' wind_go\DLC16(21_22_24_51)\12\seed1.wnd for 12 and seed1.
                    para = wind_go + "\DLC16(21_22_24_51)\" & wb.Sheets("DLC21").cells(v, 4).value & "\" & wb.Sheets("DLC21").cells(v, 10).value & ".wnd"
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WINDSEL"))

                    no_para = "WSHEAR"
                    para = wb.Sheets("DLC21").cells(v, 11).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WINDV"))

                    no_para = "IDUM"
                    para = wb.Sheets("DLC21").cells(v, 12).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WAVE"))

                    no_para = "HS"
                    para = wb.Sheets("DLC21").cells(v, 13).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WAVE"))

                    no_para = "TP"
                    para = wb.Sheets("DLC21").cells(v, 14).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WAVE"))

                    no_para = "GAMMA"
                    para = wb.Sheets("DLC21").cells(v, 15).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WAVE"))

                    'current
                    no_para = "ICURRW"
                    para = "1"
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART CURRENT"))

                    no_para = "NSVEL"
                    para = wb.Sheets("DLC21").cells(v, 16).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART CURRENT"))

                    no_para = "NSDEPTH"
                    ' NSDEPTH comes from the fixed cell at row 10, column 13, so every run gets
                    ' the same value regardless of v.
                    para = wb.Sheets("DLC21").cells(10, 13).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART CURRENT"))

                    no_para = "ICURRN"
                    para = "1"
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART CURRENT"))

                    no_para = "NSCURRN"
                    para = wb.Sheets("DLC21").cells(v, 17).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART CURRENT"))

                    'tide
                    no_para = "TIDE"
                    para = wb.Sheets("DLC21").cells(v, 18).value
                    ' Tide uses its own update helper with no start index, unlike the other
                    ' parameters.
                    process_tide_update(re_text, no_para, para)

                    'wind direction 
                    no_para = "WDIR"
                    para = wb.Sheets("DLC21").cells(v, 20).value * 0.0174532777777777778
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WINDSEL"))

                    'misalignments
                    no_para = "MUW"
                    para = wb.Sheets("DLC21").cells(v, 21).value * 0.0174532777777777778
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART WAVE"))

                    no_para = "MUCW"
                    para = wb.Sheets("DLC21").cells(v, 22).value * 0.0174532777777777778
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART CURRENT"))

                    no_para = "MUCN"
                    para = wb.Sheets("DLC21").cells(v, 23).value * 0.0174532777777777778
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART CURRENT"))

                    'others
                    no_para = "OUTSTR"
                    para = wb.Sheets("DLC21").cells(v, 24).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART SIMCON"))

                    no_para = "ENDT"
                    para = wb.Sheets("DLC21").cells(v, 26).value
                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART SIMCON"))
                    ' Column 27 picks one extra set of edits: "a", "b", "c" or "d"; any other
                    ' value, including empty, skips them all, and the file gets only the common
                    ' edits above.
                    If wb.Sheets("DLC21").cells(v, 27).value = "a" Then
                        no_para = "TIMER1::Threshold"
                        para = wb.Sheets("DLC21").cells(v, 25).value
                        ' Case "a" sets the TIMER1 threshold to the column 25 value and its output
                        ' to a fixed string, both searched from the "Subcomponent parameters"
                        ' marker.
                        process_replace_para(re_text, no_para, para, re_text.IndexOf("Subcomponent parameters"))

                        no_para = "TIMER1::Output"
                        para = "StopCommand=60"
                        process_replace_para(re_text, no_para, para, re_text.IndexOf("Subcomponent parameters"))
                    Else
                        If wb.Sheets("DLC21").cells(v, 27).value = "b" Then
                            para = wb.Sheets("DLC21").cells(v, 28).value * 0.0174532777777777778
                            ' The column 28 value, scaled by the angle factor, is passed three
                            ' times, comma-separated, so 2 becomes about "0.0349, 0.0349, 0.0349".
                            process_pitch_srunaway(re_text, para & ", " & para & ", " & para)
                            no_para = "FAILTIME"
                            para = wb.Sheets("DLC21").cells(v, 25).value
                            process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART PITCHFAIL"))

                            no_para = "TIMEON"
                            para = "-1"
                            process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART SAFETYSYSTEM"))

                            no_para = "TIME"
                            para = "2"
                            ' The search for TIME starts four characters into the first TIMEON
                            ' anywhere in the text, which skips the TIME prefix of TIMEON itself.
                            process_replace_para(re_text, no_para, para, re_text.IndexOf("TIMEON") + 4)

                            no_para = "TIMEVAL"
                            ' Division binds before addition, so this is column 25 plus 2 divided
                            ' by the absolute column 28 value: 10 and -4 give 10 + 0.5 = 10.5.
                            para = wb.Sheets("DLC21").cells(v, 25).value + 2 / Math.Abs(wb.Sheets("DLC21").cells(v, 28).value)
                            process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART SAFETYSYSTEM"))

                        Else
                            ' Case "c" performs exactly the same edits as case "b".
                            If wb.Sheets("DLC21").cells(v, 27).value = "c" Then
                                para = wb.Sheets("DLC21").cells(v, 28).value * 0.0174532777777777778
                                process_pitch_srunaway(re_text, para & ", " & para & ", " & para)
                                no_para = "FAILTIME"
                                para = wb.Sheets("DLC21").cells(v, 25).value
                                process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART PITCHFAIL"))

                                no_para = "TIMEON"
                                para = "-1"
                                process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART SAFETYSYSTEM"))

                                no_para = "TIME"
                                para = "2"
                                process_replace_para(re_text, no_para, para, re_text.IndexOf("TIMEON") + 4)

                                no_para = "TIMEVAL"
                                para = wb.Sheets("DLC21").cells(v, 25).value + 2 / Math.Abs(wb.Sheets("DLC21").cells(v, 28).value)
                                process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART SAFETYSYSTEM"))
                            Else
                                If wb.Sheets("DLC21").cells(v, 27).value = "d" Then
                                    para = wb.Sheets("DLC21").cells(v, 28).value * 0.0174532777777777778
                                    process_pitch_srunaway(re_text, para & ", " & para & ", " & para)

                                    no_para = "PFAIL"
                                    ' Case "d" sets PFAIL to R three times and then rewrites the
                                    ' RECOV and FAILRATE lines directly rather than through the
                                    ' helper.
                                    para = "R,R,R"
                                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART PITCHFAIL"))

                                    Dim RE_START, RE_END As Integer
                                    ' IndexOf gives a 0-based start that InStr treats as 1-based,
                                    ' so the search begins one character earlier and still lands
                                    ' before RECOV; subtracting 1 turns InStr's 1-based hit back
                                    ' into a 0-based index.
                                    RE_START = InStr(re_text.IndexOf("MSTART PITCHFAIL"), re_text, "RECOV") - 1
                                    RE_END = InStr(RE_START, re_text, vbCrLf)
                                    ' With RECOV at 0-based 100 and the CR at 0-based 120, RE_END
                                    ' is 121, so 121 - 100 - 1 = 20 characters are removed, up to
                                    ' but not including the line break, which is kept. The
                                    ' template needs CRLF line ends here; otherwise InStr returns
                                    ' 0, Remove gets a negative length and throws.
                                    re_text = re_text.Remove(RE_START, RE_END - RE_START - 1)
                                    re_text = re_text.Insert(RE_START, "RECOV" & vbTab & " -1, -1, -1")

                                    RE_START = InStr(re_text.IndexOf("MSTART PITCHFAIL"), re_text, "FAILRATE") - 1
                                    RE_END = InStr(RE_START, re_text, vbCrLf)
                                    re_text = re_text.Remove(RE_START, RE_END - RE_START - 1)
                                    para = wb.Sheets("DLC21").cells(v, 28).value * 0.0174532777777777778
                                    ' The FAILRATE line is rebuilt the same way, with the column
                                    ' 28 value scaled by the angle factor repeated three times.
                                    re_text = re_text.Insert(RE_START, "FAILRATE" & vbTab & " " & para & ", " & para & ", " & para)

                                    no_para = "FAILTIME"
                                    para = wb.Sheets("DLC21").cells(v, 25).value
                                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART PITCHFAIL"))

                                    no_para = "TIMEON"
                                    para = "-1"
                                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART SAFETYSYSTEM"))

                                    no_para = "TIME"
                                    para = "2"
                                    process_replace_para(re_text, no_para, para, re_text.IndexOf("TIMEON") + 4)

                                    no_para = "TIMEVAL"
                                    para = wb.Sheets("DLC21").cells(v, 25).value + 2 / Math.Abs(wb.Sheets("DLC21").cells(v, 28).value)
                                    process_replace_para(re_text, no_para, para, re_text.IndexOf("MSTART SAFETYSYSTEM"))

                                    no_para = "WspSimAvg::Constant"
                                    para = wb.Sheets("DLC21").cells(v, 4).value
                                    ' Case "d" also writes the column 4 value, the same one given
                                    ' to UBAR, into WspSimAvg::Constant.
                                    process_replace_para(re_text, no_para, para, re_text.IndexOf("Subcomponent parameters"))

                                End If
                            End If
                        End If
                    End If
                    'create file
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC21\" & run_name)
                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' replaces any earlier file, so a rerun overwrites outputs with the same run
                    ' name.
                    System.IO.File.WriteAllText(out_go & "\run\DLC21\" & run_name & "\" & run_name & ".$PJ", re_text)
                End If
                v = v + 1
            End While

        Finally
            ' Turning alerts off lets Quit close the unsaved workbook without a save prompt;
            ' releasing the COM object and forcing a collection lets the Excel process exit.
            app.DisplayAlerts = False
            app.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(app)
            app = Nothing
            wb = Nothing
            ws = Nothing
            GC.Collect()
            ' Restoring the culture in Finally keeps the en-US switch from leaking to the caller,
            ' even when a row throws.
            System.Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Module
