''' <summary>
''' Generates one project file for each row of the DLC24 worksheet by editing the text of a template
''' project file. The template is read once and given the settings shared by all runs. It is then
''' copied fresh for each worksheet row from row 11 onward. Column values from that row are
''' substituted into the wind, simulation-control and shutdown sections, and the text is written to
''' its own run folder. Rows are processed until the first blank run name in column 3, and the
''' Finally block closes Excel and restores the thread culture.
''' </summary>
Module dlc24_iec_1_swt
    ''' <summary>
    ''' pj_go is the template project file, excel_go the workbook, wind_go the root folder used to
    ''' build WINDF paths, and out_go the root under which run folders are created.
    ''' </summary>
    Public Sub process_dlc24_iec_1_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        ' The caller's culture is saved so it can be put back at the end. With en-US, implicit
        ' number-to-string conversions below use a point as the decimal separator whatever the
        ' machine settings, so a cell holding 15 divided by 100 becomes "0.15".
        Dim currentculture As System.Globalization.CultureInfo
        currentculture = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        '*********************************************************************************************
        '*                                                                                           *
        '*           Variable declarations and workbook and file open sections                       *
        '*                                                                                           *
        '*********************************************************************************************
        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlWkSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim run_name As String
        Dim pj_text As String
        Dim pj_text_copy As String
        Dim para_name As String
        Dim para_value As String
        Dim wind_model As String
        Dim row As Integer

        ' Excel is started through late-bound COM automation and kept hidden; every cell below is
        ' read through xlBook.Sheets("DLC24").
        xlApp = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            ' open the excel workbook
            xlBook = xlApp.Workbooks.Open(excel_go)
            ' choose the dlc24 sheet
            xlWkSheet = xlBook.Sheets("DLC24")

            'read the project file
            pj_text = System.IO.File.ReadAllText(pj_go)
            ' pj_text_copy is the working text handed to process_replace_para, and it first
            ' receives the settings common to every run.
            pj_text_copy = pj_text

            '*********************************************************************************************
            '*                                                                                           *
            '*          Replack calculation steps                                                        *
            '*                                                                                           *
            '*********************************************************************************************

            '@@@ calculation step
            para_name = "CALCULATION"
            para_value = "10"
            ' This is applied once before the row loop, so every generated file carries this
            ' CALCULATION value; the last argument is the literal 1 rather than the position of a
            ' section marker.
            process_replace_para(pj_text_copy, para_name, para_value, 1)

            '@@@ wind generation method
            wind_model = 3
            ' wind_model is declared as a String, so the literal 3 is passed as "3".
            process_wind_model(pj_text_copy, wind_model)

            '*********************************************************************************************
            '*                                                                                           *
            '*          Replack each column                                                              *
            '*                                                                                           *
            '*********************************************************************************************
            ' start row
            row = 11
            ' Seeding run_name with a non-empty value makes the Do Until loop run at least once.
            run_name = "run_name"
            ' pj_text now holds the template plus the run-wide edits and serves as the unchanged
            ' base for every row.
            pj_text = pj_text_copy
            ' An empty cell in column 3 yields Nothing, which Visual Basic string comparison
            ' treats as equal to "". That row is skipped by the If below, and the loop condition
            ' then ends the loop.
            Do Until run_name = ""
                ' running case name
                run_name = xlBook.Sheets("DLC24").cells(row, 3).value
                ' Resetting from the base keeps one row's substitutions from carrying into the
                ' next row's file.
                pj_text_copy = pj_text

                If (run_name <> "") Then
                    ' ubar
                    para_name = "UBAR"
                    para_value = xlBook.Sheets("DLC24").cells(row, 4).value
                    ' Each wind parameter gets the position of "MSTART WINDSEL" in the current
                    ' text, and that position is looked up again after every edit.
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART WINDSEL"))

                    ' ti
                    para_name = "TI"
                    ' Columns 6 to 8 hold percentages, so a cell holding 12 is written as 0.12.
                    para_value = xlBook.Sheets("DLC24").cells(row, 6).value / 100
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART WINDSEL"))

                    ' ti_v
                    para_name = "TI_V"
                    para_value = xlBook.Sheets("DLC24").cells(row, 7).value / 100
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART WINDSEL"))

                    ' ti_w
                    para_name = "TI_W"
                    para_value = xlBook.Sheets("DLC24").cells(row, 8).value / 100
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART WINDSEL"))

                    ' flinc
                    para_name = "FLINC"
                    ' Columns 9 and 10 are multiplied by the same fixed factor before
                    ' substitution.
                    para_value = xlBook.Sheets("DLC24").cells(row, 9).value * 0.01745327777777778
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART WINDSEL"))

                    ' wdir
                    para_name = "WDIR"
                    para_value = xlBook.Sheets("DLC24").cells(row, 10).value * 0.01745327777777778
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART WINDSEL"))

                    ' windf
                    para_name = "WINDF"
                    ' The wind file path is built from the column 4 value and the file name in
                    ' column 11. With wind_go "W", 12 and "s1", the result is
                    ' W\DLC13(21_22_24_51)\12\s1.wnd.
                    para_value = wind_go & "\DLC13(21_22_24_51)\" & xlBook.Sheets("DLC24").cells(row, 4).value & "\" & _
                                 xlBook.Sheets("DLC24").cells(row, 11).value & ".wnd"
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART WINDSEL"))

                    ' wshear
                    para_name = "WSHEAR"
                    para_value = xlBook.Sheets("DLC24").cells(row, 12).value
                    ' WSHEAR is located from the "MSTART WINDV" section instead of WINDSEL.
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART WINDV"))

                    ' output
                    para_name = "OUTSTR"
                    para_value = xlBook.Sheets("DLC24").cells(row, 13).value
                    ' OUTSTR and ENDT both use the position of "MSTART SIMCON".
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART SIMCON"))

                    '************************************************************************************
                    '*                                                                                  *
                    '*       end time and shutdown settings                                             *
                    '*                                                                                  *
                    '************************************************************************************
                    ' ENDT
                    para_name = "ENDT"
                    para_value = xlBook.Sheets("DLC24").cells(row, 15).value
                    process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART SIMCON"))

                    ' Column 16 chooses how column 14 is used. "a" sets the TIMER1 threshold and
                    ' output, "b" sets TIMEON and TIMEVAL in the safety system section, and "c" or
                    ' any other value leaves the shutdown settings as they are in the template.
                    If xlBook.Sheets("DLC24").cells(row, 16).value = "a" Then
                        ' TIMER1::Threshold
                        para_name = "TIMER1::Threshold"
                        para_value = xlBook.Sheets("DLC24").cells(row, 14).value
                        process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("Subcomponent parameters"))

                        ' TIMER1::Output
                        para_name = "TIMER1::Output"
                        para_value = "StopCommand=60"
                        ' Every "a" row receives the same fixed output text.
                        process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("Subcomponent parameters"))
                    ElseIf xlBook.Sheets("DLC24").cells(row, 16).value = "b" Then
                        ' TIMEON
                        para_name = "TIMEON"
                        para_value = "-1"
                        process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART SAFETYSYSTEM"))

                        ' TIMEVAL
                        para_name = "TIMEVAL"
                        para_value = xlBook.Sheets("DLC24").cells(row, 14).value
                        process_replace_para(pj_text_copy, para_name, para_value, pj_text_copy.IndexOf("MSTART SAFETYSYSTEM"))
                    ElseIf xlBook.Sheets("DLC24").cells(row, 16).value = "c" Then
                        ' do nothing
                    End If

                    '************************************************************************************
                    '*                                                                                  *
                    '*      write the output data                                                       *
                    '*                                                                                  *
                    '************************************************************************************
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC24\" + run_name)
                    ' CreateDirectory builds out_go\run\DLC24\<run_name> along with any missing
                    ' parent folders and does nothing if the folder already exists. WriteAllText
                    ' then replaces any earlier file of the same name.
                    System.IO.File.WriteAllText(out_go + "\run\DLC24\" + run_name + "\" + run_name + ".$PJ", pj_text_copy)
                End If

                ' The row also advances on the terminating blank row, just before the loop
                ' condition ends the loop.
                row += 1
            Loop

        Finally
            ' Turning off alerts lets Quit close the unsaved workbook without a prompt that would
            ' block the hidden instance.
            xlApp.DisplayAlerts = False
            xlApp.Quit()

            ' Releasing the COM reference and forcing a collection lets the Excel process exit
            ' after Quit instead of lingering.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            xlApp = Nothing
            xlBook = Nothing
            xlWkSheet = Nothing
            System.GC.Collect()

            ' The caller's culture saved at the start is restored here.
            System.Threading.Thread.CurrentThread.CurrentCulture = currentculture
        End Try
    End Sub

End Module
