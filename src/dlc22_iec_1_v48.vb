' Builds one simulation project file for each run row of the DLC22 worksheet, starting from a
' template project file. The template is read once and given the edits that every run shares, then
' copied again for each row. That row's values are written into named sections of the copy through
' process_replace_para, and a code in column 16 picks extra fault-specific edits. Excel is driven
' over COM and is shut down, with the thread culture restored, in a Finally block even if a step
' fails.
Imports Microsoft.Office.Interop

Module dlc22_iec_1_v48

    ''' <summary>
    ''' pj_go is the template project path, excel_go the workbook, wind_go the root folder of the
    ''' wind files, and out_go the root under which run folders are created.
    ''' </summary>
    Public Sub process_dlc22_iec_1_v48(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim CurrentcultureInf As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture    'For the dot display problem.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim excel_i As Integer
        Dim text_pj As String
        Dim run_p, para_p, value_p As String

        'Excel product data file read in.
        Dim obj_xls As Excel.Application
        ' Late-bound CreateObject starts a separate Excel process, which is why the Finally block
        ' must quit and release it.
        obj_xls = CreateObject("Excel.Application")
        Dim obj_wb As Excel.Workbook
        Dim obj_ws As Excel.Worksheet
        Try
            obj_xls.Visible = False
            obj_wb = obj_xls.Workbooks.Open(excel_go)
            obj_ws = obj_wb.Sheets("DLC22")

            'Reading the model pj file.
            text_pj = IO.File.ReadAllText(pj_go)

            'Model document process.
            Dim text_out As String = text_pj

            'Main parameters replace.
            Call process_replace_para(text_out, "CALCULATION", "10", 1)

            'Wind model process.
            Call process_wind_model(text_out, 3)

            'Output Run model pj file.
            excel_i = 11
            ' Seeded with a non-empty value so the Do Until test lets the loop body run for the
            ' first row.
            run_p = "run_name"
            ' Keeps the commonly edited text as a snapshot, so that each row starts again from it
            ' and edits from one run never reach the next.
            text_pj = text_out
            Do Until run_p = ""
                ' Run names are read from column 3 starting at row 11. An empty cell reads as
                ' Nothing, which VB treats as equal to "", so the first blank cell ends the loop
                ' and any rows after a gap are never read.
                run_p = obj_wb.Sheets("DLC22").cells(excel_i, 3).value
                text_out = text_pj
                If run_p <> "" Then
                    para_p = "UBAR" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 4).value
                    ' The section header's index is looked up again for every call, using the
                    ' current text_out.
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART WINDSEL"))
                    ' The turbulence cells are divided by 100, so a cell holding 16 becomes 0.16.
                    para_p = "TI" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 6).value / 100
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART WINDSEL"))
                    para_p = "TI_V" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 7).value / 100
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART WINDSEL"))
                    para_p = "TI_W" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 8).value / 100
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART WINDSEL"))
                    ' The cell is multiplied by a fixed factor, so 8 becomes about 0.13963.
                    para_p = "FLINC" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 9).value * 0.01745327777777778
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART WINDSEL"))
                    para_p = "WDIR" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 10).value * 0.01745327777777778
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART WINDSEL"))
                    ' With a column 4 value of 12 and a column 11 value of s1, this gives
                    ' wind_go\DLC13(21_22_24_51)\12\s1.wnd.
                    para_p = "WINDF" : value_p = wind_go & "\DLC13(21_22_24_51)\" & obj_wb.Sheets("DLC22").cells(excel_i, 4).value & "\" & obj_wb.Sheets("DLC22").cells(excel_i, 11).value & ".wnd"
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART WINDSEL"))
                    para_p = "WSHEAR" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 12).value
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART WINDV"))
                    para_p = "OUTSTR" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 13).value
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART SIMCON"))
                    para_p = "ENDT" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 15).value
                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART SIMCON"))

                    ' Column 16 holds the fault code a, b, c or d. For any other value the row
                    ' gets only the shared edits above.
                    If obj_wb.Sheets("DLC22").cells(excel_i, 16).value = "a" Then   'Control system failure.
                        para_p = "FAULTENABLED" : value_p = "True"
                        Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART CONTROLFAIL"))
                        para_p = "FAULTTIME" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 14).value
                        Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART CONTROLFAIL"))
                        para_p = "FAULTVAL" : value_p = 8
                        Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART CONTROLFAIL"))
                    Else
                        If obj_wb.Sheets("DLC22").cells(excel_i, 16).value = "b" Then   'Pitch sytem failure sp seizure.
                            ' process_pitch_spseizure edits the text first, and FAILTIME is then
                            ' set in the PITCHFAIL section of the result.
                            Call process_pitch_spseizure(text_out)

                            para_p = "FAILTIME" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 14).value
                            Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART PITCHFAIL"))
                        Else
                            If obj_wb.Sheets("DLC22").cells(excel_i, 16).value = "c" Then   'Pitch sytem failure to direction.
                                ' Column 17 is scaled by the same fixed factor used for FLINC and
                                ' WDIR.
                                para_p = "DIRRATE" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 17).value * 0.01745327777777778
                                Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART WINDSEL"))
                            Else
                                If obj_wb.Sheets("DLC22").cells(excel_i, 16).value = "d" Then   'Drive train model(SLIPCLUTCH).

                                    para_p = "SLIPCLUTCH" : value_p = "1"
                                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART DTRAIN"))
                                    ' These four settings come from fixed cells in rows 3 to 6 of
                                    ' column 20, so every row with code d gets the same values.
                                    para_p = "SLIPCLUTCHFRICTION" : value_p = obj_wb.Sheets("DLC22").cells(3, 20).value
                                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART DTRAIN"))
                                    para_p = "SLIPCLUTCHSTICTION" : value_p = obj_wb.Sheets("DLC22").cells(4, 20).value
                                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART DTRAIN"))
                                    para_p = "OPSTP" : value_p = obj_wb.Sheets("DLC22").cells(5, 20).value
                                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART SIMCON"))
                                    para_p = "TLOGBUF" : value_p = obj_wb.Sheets("DLC22").cells(6, 20).value
                                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART SIMCON"))

                                    para_p = "SHORTCIRC" : value_p = "1"                   'General failure file generation.
                                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART GENFAIL"))
                                    para_p = "SCFAILTIME" : value_p = obj_wb.Sheets("DLC22").cells(excel_i, 14).value
                                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART GENFAIL"))
                                    ' The file name from column 17 is written wrapped in single
                                    ' quotes.
                                    para_p = "GENSCFILE" : value_p = "'" & obj_wb.Sheets("DLC22").cells(excel_i, 17).value & "'"
                                    Call process_replace_para(text_out, para_p, value_p, text_out.IndexOf("MSTART GENFAIL"))

                                    ' Receives the same column 13 value that was written to
                                    ' OUTSTR.
                                    Call process_supervisor_on(text_out, obj_wb.Sheets("DLC22").cells(excel_i, 13).value)

                                End If
                            End If
                        End If
                    End If
                    ' CreateDirectory does not fail if the folder already exists, and WriteAllText
                    ' replaces any earlier file of the same name.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC22\" & run_p)
                    System.IO.File.WriteAllText(out_go & "\run\DLC22\" & run_p & "\" & run_p & ".$PJ", text_out)

                End If
                excel_i += 1
            Loop

        Finally
            ' Turning alerts off keeps Quit from waiting on a save prompt for the opened workbook.
            obj_xls.DisplayAlerts = False
            obj_xls.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj_xls)
            obj_xls = Nothing
            obj_wb = Nothing
            obj_ws = Nothing
            System.GC.Collect()

            ' Puts back the culture saved at the start, whether or not processing succeeded.
            System.Threading.Thread.CurrentThread.CurrentCulture = CurrentcultureInf
        End Try
    End Sub

End Module
