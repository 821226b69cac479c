' Generates one pair of simulation input texts per spreadsheet row for the DLC81_c case. It reads
' a project file and a companion .IN file, then applies edits shared by every run: calculation
' code 15, wind model 3, wave model 0, current, tide and maxbrake settings. It then walks the
' DLC81_c sheet from row 15, copies the prepared texts for each row, substitutes that row's wind,
' wave, current, tide, pitch and simulation values, and writes both texts to a folder named after
' the run. The thread culture is en-US for the whole job. Excel is shut down and the culture
' restored in the Finally block, even when an exception leaves the loop.
Imports Microsoft.Office.Interop

Module dlc81_c_iec_3

    Public Sub process_dlc81_c_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        ' The caller's culture is kept here so the Finally block can put it back.
        Dim culture_info As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, numbers turned into strings below use a dot decimal separator on any
        ' machine, so 12 / 100 becomes "0.12" and not "0,12".
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        ' The Excel instance is created before the Try, so the Finally block always has an
        ' instance to quit and release.
        Dim xlapp As Excel.Application = CreateObject("Excel.Application")
        Try
            xlapp.Visible = False
            Dim xlbook As Excel.Workbook = xlapp.Workbooks.Open(excel_go)
            Dim xlsheet As Excel.Worksheet = xlbook.Sheets("DLC81_c")
            Dim a As String = System.IO.File.ReadAllText(pj_go)
            Dim a_modified As String = a
            ' Derives the .IN path from the project path by cutting its last three characters and
            ' appending "IN". For example, "D:\m\base.$PJ" becomes "D:\m\base." and then
            ' "D:\m\base.IN".
            Dim b As String = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            Dim c As String = System.IO.File.ReadAllText(b)
            Dim c_modified As String = c
            Dim key As String
            Dim value As String
            Dim wind_model As String

            key = "CALCULATION"
            value = "15"
            ' The project text and the .IN text carry the same calculation value 15 under
            ' different keys (CALCULATION and CALCN). Both searches start at position 1.
            process_replace_para(a_modified, key, value, 1)
            process_calculation_type(a_modified, value)

            key = "CALCN"
            value = "15"
            process_replace_para(c_modified, key, value, 1)
            process_calculation_type(c_modified, value)

            wind_model = 3
            ' Wind, wave, current and tide models have separate routines for the project text and
            ' for the .IN text (the _in variants). Both texts get wind model 3 and wave model 0.
            process_wind_model(a_modified, wind_model)
            process_wave_model(a_modified, 0)
            process_current_model(a_modified)
            process_tide_model(a_modified)

            process_wind_model_in(c_modified, wind_model)
            process_wave_model_in(c_modified, 0)
            process_current_model_in(c_modified)
            process_tide_model_in(c_modified)

            process_maxbrake(a_modified)
            process_maxbrake(c_modified)

            ' From here on, a and c are the templates holding the shared edits. The loop never
            ' changes them.
            a = a_modified
            c = c_modified
            Dim i As Integer

            ' Run rows start at row 15 of the sheet. Column 3 holds each run's name.
            i = 15
            Dim run_name As String = "run_name"
            ' The test runs at the top and run_name starts non-blank, so row 15 is always read.
            ' The first blank name cell is still copied and renamed, but the If below skips it,
            ' and the loop then ends.
            Do Until run_name = ""
                run_name = xlbook.Sheets("DLC81_c").cells(i, 3).value
                ' Each row starts from fresh copies of the templates, so one row's substitutions
                ' never carry into the next.
                a_modified = a
                c_modified = c
                process_run_name(a_modified, run_name)
                process_run_name(c_modified, run_name)
                If run_name <> "" Then
                    key = "UBAR"
                    value = xlbook.Sheets("DLC81_c").cells(i, 4).value
                    ' The fourth argument is the position of a section header such as "MSTART
                    ' WINDSEL", found again in each copy. IndexOf gives -1 when the header is not
                    ' in that text.
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WINDSEL"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WINDSEL"))

                    key = "TI"
                    ' Columns 6 to 8 are divided by 100, so a cell value of 12 is written as 0.12.
                    value = xlbook.Sheets("DLC81_c").cells(i, 6).value / 100
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WINDSEL"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WINDSEL"))

                    key = "TI_V"
                    value = xlbook.Sheets("DLC81_c").cells(i, 7).value / 100
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WINDSEL"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WINDSEL"))

                    key = "TI_W"
                    value = xlbook.Sheets("DLC81_c").cells(i, 8).value / 100
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WINDSEL"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WINDSEL"))

                    key = "FLINC"
                    ' The same constant factor scales columns 9, 12 and 21 to 25 before they are
                    ' written.
                    value = xlbook.Sheets("DLC81_c").cells(i, 9).value * 0.01745327777777778
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WINDSEL"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WINDSEL"))

                    key = "WINDF"
                    ' Builds the wind file path from wind_go, the fixed folder DLC81, the column 4
                    ' value and the column 10 value. For example, wind_go "D:\w", 10 and "s1" give
                    ' "D:\w\DLC81\10\s1.wnd".
                    value = wind_go + "\" + "DLC81" + "\" & xlbook.Sheets("DLC81_c").cells(i, 4).value & "\" & xlbook.Sheets("DLC81_c").cells(i, 10).value & ".wnd"
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WINDSEL"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WINDSEL"))

                    key = "WSHEAR"
                    value = xlbook.Sheets("DLC81_c").cells(i, 11).value
                    ' WSHEAR is looked up from the "MSTART WINDV" header, not from WINDSEL like
                    ' the other wind keys.
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WINDV"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WINDV"))

                    key = "PARKAZIM"
                    value = xlbook.Sheets("DLC81_c").cells(i, 12).value * 0.01745327777777778
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART PLOAD"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART PLOAD"))

                    key = "IDUM"
                    value = xlbook.Sheets("DLC81_c").cells(i, 13).value
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WAVE"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WAVE"))

                    key = "HS"
                    value = xlbook.Sheets("DLC81_c").cells(i, 14).value
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WAVE"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WAVE"))

                    key = "TP"
                    value = xlbook.Sheets("DLC81_c").cells(i, 15).value
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WAVE"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WAVE"))

                    key = "GAMMA"
                    value = xlbook.Sheets("DLC81_c").cells(i, 16).value
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WAVE"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WAVE"))

                    key = "ICURRW"
                    ' ICURRW and ICURRN are set to the constant "1" for every row. The current
                    ' speeds come from columns 17 and 18.
                    value = "1"
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART CURRENT"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART CURRENT"))

                    key = "NSVEL"
                    value = xlbook.Sheets("DLC81_c").cells(i, 17).value
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART CURRENT"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART CURRENT"))

                    key = "NSDEPTH"
                    ' NSDEPTH is read from fixed cell row 10, column 13, not from the current row,
                    ' so every run gets the same value.
                    value = xlbook.Sheets("DLC81_c").cells(10, 13).value
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART CURRENT"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART CURRENT"))

                    key = "ICURRN"
                    value = "1"
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART CURRENT"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART CURRENT"))

                    key = "NSCURRN"
                    value = xlbook.Sheets("DLC81_c").cells(i, 18).value
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART CURRENT"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART CURRENT"))

                    key = "TIDE"
                    value = xlbook.Sheets("DLC81_c").cells(i, 19).value
                    ' The tide value goes through its own pair of routines rather than the generic
                    ' key replacement.
                    process_tide_update(a_modified, key, value)
                    process_tide_update_in(c_modified, key, value)

                    key = "WDIR"
                    value = xlbook.Sheets("DLC81_c").cells(i, 21).value * 0.01745327777777778
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WINDSEL"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WINDSEL"))

                    key = "MUW"
                    value = xlbook.Sheets("DLC81_c").cells(i, 22).value * 0.01745327777777778
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART WAVE"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART WAVE"))

                    key = "MUCW"
                    value = xlbook.Sheets("DLC81_c").cells(i, 23).value * 0.01745327777777778
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART CURRENT"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART CURRENT"))

                    key = "MUCN"
                    value = xlbook.Sheets("DLC81_c").cells(i, 24).value * 0.01745327777777778
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART CURRENT"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART CURRENT"))

                    ' Forms a three-item string: the scaled column 25 value followed by ", 0, 0".
                    ' For example, 0 gives "0, 0, 0".
                    value = xlbook.Sheets("DLC81_c").cells(i, 25).value * 0.01745327777777778 & ", 0, 0"
                    process_pitch_seizure(a_modified, value)
                    process_pitch_seizure_in(c_modified, value)

                    key = "OUTSTR"
                    value = xlbook.Sheets("DLC81_c").cells(i, 26).value
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART SIMCON"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART SIMCON"))

                    key = "ENDT"
                    value = xlbook.Sheets("DLC81_c").cells(i, 27).value
                    process_replace_para(a_modified, key, value, a_modified.IndexOf("MSTART SIMCON"))
                    process_replace_para(c_modified, key, value, c_modified.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are set only in the .IN text, searching from position 1.
                    ' PATH points at the same folder the files are written to below.
                    process_replace_para(c_modified, "PATH", out_go + "\run\" + "DLC81_c" + "\" + run_name, 1)
                    process_replace_para(c_modified, "RUNNAME", run_name, 1)
                    ' CreateDirectory also makes any missing parent folders and does not fail when
                    ' the folder already exists. WriteAllText replaces any earlier file with the
                    ' same name.
                    System.IO.Directory.CreateDirectory(out_go & "\run\" & "DLC81_c" & "\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\" & "DLC81_c" & "\" & run_name & "\" & run_name & ".$PJ", a_modified)
                    ' The .IN copy is always named dtbladed.IN, while the project copy takes the
                    ' run name.
                    System.IO.File.WriteAllText(out_go & "\run\" & "DLC81_c" & "\" & run_name & "\" & "dtbladed.IN", c_modified)

                End If
                ' The row advances even after the blank row, but the loop test then stops it.
                i = i + 1
            Loop

        Finally
            ' With alerts off, Quit does not wait on an Excel prompt about the open workbook.
            xlapp.DisplayAlerts = False
            xlapp.Quit()
            ' Releasing the COM reference and then collecting lets the Excel process exit, instead
            ' of staying alive through leftover runtime wrappers.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
            System.GC.Collect()
            ' Restoring the culture here means the en-US switch lasts only for this call, even
            ' when an error leaves the loop.
            System.Threading.Thread.CurrentThread.CurrentCulture = culture_info
        End Try

    End Sub
End Module
