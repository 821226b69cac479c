' Builds one pair of run-input files per spreadsheet row for the DLC24d load case, using a base
' project text and its matching IN text. Both base texts get the same fixed edits first, and the
' edited versions are kept as templates. Each non-empty row of the DLC24d worksheet, starting at
' row 11, then overrides wind, turbulence, azimuth, output and tolerance settings in fresh copies.
' The copies are written to a per-run folder under the output path. The thread culture is switched
' for the run and restored, and Excel is shut down, in the Finally block.
Imports Microsoft.Office.Interop

Module dlc24d_iec_1
    Sub process_dlc24d_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim in_path As String
        Dim strs_i As String

        Dim cultureinfo As System.Globalization.CultureInfo
        ' Keeps the caller's culture so the Finally block can restore it.
        cultureinfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, numbers turned into parameter text get a period as the decimal separator
        ' whatever the machine's locale is.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim strs As String
        Dim run_name As String
        Dim strtmp As String
        Dim strtmp_i As String
        Dim para_name As String
        Dim para_value As String
        Dim wind_model As String
        Dim row As Integer

        Dim xlApp As Excel.Application
        ' Excel is started before the Try, so the cleanup in Finally only runs once Excel exists.
        xlApp = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False

            Dim xlBook As Excel.Workbook
            xlBook = xlApp.Workbooks.Open(excel_go)

            Dim xlSheet As Excel.Worksheet
            ' Looking the sheet up by name fails if the workbook has no DLC24d sheet.
            xlSheet = xlBook.Sheets("DLC24d")

            strs = System.IO.File.ReadAllText(pj_go)
            strtmp = strs
            ' The IN file sits beside the project file: dropping the last three characters and
            ' adding "IN" turns "case.$PJ" into "case.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            strs_i = System.IO.File.ReadAllText(in_path)
            strtmp_i = strs_i

            para_name = "CALCULATION"
            para_value = "10"
            process_replace_para(strtmp, para_name, para_value, 1)
            para_name = "CALCN"
            para_value = "10"
            process_replace_para(strtmp_i, para_name, para_value, 1)

            ' The number 3 is stored as the string "3" because wind_model is a String.
            wind_model = 3
            process_wind_model(strtmp, wind_model)
            process_wind_model_in(strtmp_i, wind_model)
            process_statemachinetime(strtmp)
            process_statemachinetime(strtmp_i)

            row = 11

            run_name = "run_name"
            ' The texts after the shared edits become the templates, so every row starts from the
            ' same base and no row inherits another row's values.
            strs = strtmp
            strs_i = strtmp_i
            ' The loop stops at the first row whose column-3 run name is blank; an empty cell
            ' reads as Nothing, which VB compares equal to "".
            While run_name <> ""

                run_name = xlBook.Sheets("DLC24d").cells(row, 3).value
                strtmp = strs
                strtmp_i = strs_i
                If run_name <> "" Then

                    para_name = "UBAR"
                    para_value = xlBook.Sheets("DLC24d").cells(row, 4).value
                    ' The start position is where the named section marker begins in that text, or
                    ' -1 if the marker is missing.
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART WINDSEL"))

                    para_name = "TI"
                    ' Turbulence columns hold percentages, so a cell value of 12 is written as
                    ' 0.12.
                    para_value = xlBook.Sheets("DLC24d").cells(row, 6).value / 100
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = xlBook.Sheets("DLC24d").cells(row, 7).value / 100
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = xlBook.Sheets("DLC24d").cells(row, 8).value / 100
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    ' FLINC, WDIR, the initial azimuth and ATOLB take degree-style sheet values
                    ' times the same fixed factor.
                    para_value = xlBook.Sheets("DLC24d").cells(row, 9).value * 0.01745327777777778
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = xlBook.Sheets("DLC24d").cells(row, 10).value * 0.01745327777777778
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART WINDSEL"))

                    para_name = "WINDF"
                    ' The wind file path is built from the wind folder, a fixed subfolder, the
                    ' column-4 wind speed as a folder name and the column-11 name plus ".wnd".
                    para_value = wind_go & "\DLC13(21_22_24_51)\" & xlBook.Sheets("DLC24d").cells(row, 4).value & "\" & xlBook.Sheets("DLC24d").cells(row, 11).value & ".wnd"
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART WINDSEL"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = xlBook.Sheets("DLC24d").cells(row, 12).value
                    ' WSHEAR is searched from the WINDV section, not WINDSEL.
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART WINDV"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART WINDV"))

                    para_value = xlBook.Sheets("DLC24d").cells(row, 13).value * 0.01745327777777778
                    process_azimuth_initial(strtmp, para_value)
                    process_azimuth_initial_in(strtmp_i, para_value)

                    para_name = "OUTSTR"
                    para_value = xlBook.Sheets("DLC24d").cells(row, 14).value
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART SIMCON"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = xlBook.Sheets("DLC24d").cells(row, 15).value
                    process_replace_para(strtmp, para_name, para_value, strtmp.IndexOf("MSTART SIMCON"))
                    process_replace_para(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART SIMCON"))

                    para_name = "ATOLB"
                    para_value = xlBook.Sheets("DLC24d").cells(row, 16).value * 0.01745327777777778
                    ' ATOLB goes through the before-comma variant of the replace routine.
                    process_replace_para_before_comma(strtmp, para_name, para_value, strtmp.IndexOf("MSTART RTOL"))
                    process_replace_para_before_comma(strtmp_i, para_name, para_value, strtmp_i.IndexOf("MSTART RTOL"))

                    ' Only the IN text gets the run's output PATH and RUNNAME.
                    process_replace_para(strtmp_i, "PATH", out_go + "\run\DLC24d\" + run_name, 1)
                    process_replace_para(strtmp_i, "RUNNAME", run_name, 1)

                    ' CreateDirectory does not fail if the folder already exists, and WriteAllText
                    ' overwrites files left by an earlier run of the same name.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC24d\" + run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLC24d\" + run_name + "\" + run_name + ".$PJ", strtmp)
                    System.IO.File.WriteAllText(out_go + "\run\DLC24d\" + run_name + "\dtbladed.IN", strtmp_i)
                End If

                ' The row still advances after a blank name, but the While test then ends the
                ' loop.
                row = row + 1
            End While

        Finally
            ' Turning alerts off lets Quit close the opened workbook without a save prompt.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            ' Releasing the COM reference and forcing a collection lets the Excel process end
            ' instead of staying in the background.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            System.GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = cultureinfo
        End Try
    End Sub
End Module
