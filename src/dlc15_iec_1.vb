' Generates one pair of wind-turbine simulation input files per spreadsheet row from a template
' .$PJ file and its companion .IN file. First, settings shared by every run are applied to both
' templates. Then each row of the "DLC15" sheet, starting at row 11, overrides the wind, rotor and
' output parameters in fresh copies of those templates. Each run gets its own folder under
' out_go\run\DLC15. The thread culture is forced to en-US for the whole run and restored in the
' Finally block.
Imports Microsoft.Office.Interop

Module dlc15_iec_1

    Sub process_dlc15_iec_1(pj_go As String, excel_go As String, out_go As String)

        ' The caller's culture is saved here so that the Finally block can put it back.
        Dim cultureinfo As System.Globalization.CultureInfo
        cultureinfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, numbers converted to text, such as the radian values below, are written with
        ' a '.' decimal separator whatever the machine's locale is.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim pj_text As String
        Dim pj_new As String
        Dim in_text As String
        Dim in_new As String
        Dim runname As String
        Dim keyword As String
        Dim value As String
        Dim row_i As Integer
        Dim wind_model As String
        ' read the excel file
        Dim ExcelApp As Excel.Application = CreateObject("Excel.Application")
        Try
            ExcelApp.Visible = False
            Dim Workbook As Excel.Workbook = ExcelApp.Workbooks.Open(excel_go)
            Dim excel_sheet As Excel.Worksheet = Workbook.Sheets("DLC15")

            'read the original .PJ file
            pj_text = System.IO.File.ReadAllText(pj_go)
            pj_new = pj_text
            ' The companion file path drops the last three characters of the .$PJ path and appends
            ' "IN", so "C:\case\run.$PJ" becomes "C:\case\run.IN"; this assumes the template path
            ' ends in a three-character extension.
            Dim in_go As String = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_text = System.IO.File.ReadAllText(in_go)
            in_new = in_text
            'U10
            keyword = "CALCULATION"
            value = "10"
            process_replace_para(pj_new, keyword, value, 1)
            keyword = "CALCN"
            value = "10"
            process_replace_para(in_new, keyword, value, 1)
            '---------wind model setting---------------
            wind_model = 4
            process_wind_model(pj_new, wind_model)
            process_wind_model_in(in_new, wind_model)

            '======================================

            pj_text = pj_new
            in_text = in_new
            ' Row 11 is the first data row; column 3 holds the run name, and the first empty name
            ' ends the loop.
            row_i = 11

            ' This placeholder only makes the first While test pass; the real name is read at the
            ' top of the loop.
            runname = "run_name"
            Do While runname <> ""

                runname = Workbook.Sheets("DLC15").cells(row_i, 3).value
                ' Both texts are reset from the template on every row, so edits from one run never
                ' carry into the next.
                pj_new = pj_text
                in_new = in_text

                '---------PJ_name set----------------------
                If runname <> "" Then
                    'U20
                    keyword = "WSSTRT"
                    value = Workbook.Sheets("DLC15").cells(row_i, 4).value
                    ' Each replacement is passed the position of its section header, so the
                    ' keyword is looked up relative to the WINDSEL, WINDV or SIMCON block it
                    ' belongs to.
                    process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))

                    ' Column 11 must read exactly "Vertical" or "Horizontal"; any other value
                    ' skips both blocks, and the amplitude and time parameters from columns 10, 13
                    ' and 14 are then not applied.
                    If (Workbook.Sheets("DLC15").cells(row_i, 11).value = "Vertical") Then
                        keyword = "VWSAMP"
                        value = Workbook.Sheets("DLC15").cells(row_i, 10).value
                        process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                        process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))
                        keyword = "VWSTYPE"
                        value = "F"
                        process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                        process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))

                        '1ej1
                        keyword = "VWSTIMEP"
                        value = Workbook.Sheets("DLC15").cells(row_i, 13).value
                        process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                        process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))
                        'Q16
                        keyword = "VWSSTIME"
                        value = Workbook.Sheets("DLC15").cells(row_i, 14).value
                        process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                        process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))

                    End If

                    '2ej2
                    If (Workbook.Sheets("DLC15").cells(row_i, 11).value = "Horizontal") Then
                        keyword = "HWSAMP"
                        value = Workbook.Sheets("DLC15").cells(row_i, 10).value
                        process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                        process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))
                        keyword = "HWSTYPE"
                        value = "F"
                        process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                        process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))

                        '1ej1
                        keyword = "HWSTIMEP"
                        value = Workbook.Sheets("DLC15").cells(row_i, 13).value
                        process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                        process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))
                        'Q16
                        keyword = "HWSSTIME"
                        value = Workbook.Sheets("DLC15").cells(row_i, 14).value
                        process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                        process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))
                    End If


                    '1ej3
                    keyword = "FLINC"
                    ' The sheet holds degrees and the files take radians, so 30 degrees becomes 30
                    ' * 3.14159 / 180, about 0.5236.
                    value = Workbook.Sheets("DLC15").cells(row_i, 15).value * (3.14159 / 180)
                    process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))

                    '1ej4
                    keyword = "DIRSTRT"
                    value = Workbook.Sheets("DLC15").cells(row_i, 16).value * (3.14159 / 180)
                    process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDSEL"))

                    keyword = "WSHEAR"
                    value = Workbook.Sheets("DLC15").cells(row_i, 17).value
                    process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART WINDV"))
                    process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART WINDV"))

                    ' Column 18 holds the initial rotor azimuth in degrees and is converted the
                    ' same way before it is passed to both azimuth helpers.
                    value = Workbook.Sheets("DLC15").cells(row_i, 18).value * (3.14159 / 180)
                    process_azimuth_initial(pj_new, value)
                    process_azimuth_initial_in(in_new, value)


                    keyword = "OUTSTR"
                    value = Workbook.Sheets("DLC15").cells(row_i, 19).value
                    process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART SIMCON"))

                    keyword = "ENDT"
                    value = Workbook.Sheets("DLC15").cells(row_i, 20).value
                    process_replace_para(pj_new, keyword, value, pj_new.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_new, keyword, value, in_new.IndexOf("MSTART SIMCON"))

                    '3ej3
                    process_replace_para(in_new, "PATH", out_go + "\run\DLC15\" + runname, 1)
                    process_replace_para(in_new, "RUNNAME", runname, 1)

                    ' create file direcory and write files
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC15\" + runname)
                    System.IO.File.WriteAllText(out_go + "\run\DLC15\" + runname + "\" + runname + ".$PJ", pj_new)
                    System.IO.File.WriteAllText(out_go + "\run\DLC15\" + runname + "\dtbladed.IN", in_new)
                End If
                ' The counter also advances on the empty row that ends the loop, but nothing
                ' further happens after that.
                row_i += 1
            Loop
        Finally
            ' Alerts are turned off so that Quit does not stop on a save prompt for the workbook
            ' that was opened.
            ExcelApp.DisplayAlerts = False
            ExcelApp.Quit()

            ' Releasing the COM reference, followed by the forced collection, lets the hidden
            ' Excel process exit instead of lingering after the method returns.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelApp)

            ' force cleanup
            System.GC.Collect()
            ' The culture is restored inside Finally, so it is reset even when reading or writing
            ' fails part way through.
            System.Threading.Thread.CurrentThread.CurrentCulture = cultureinfo
        End Try

    End Sub


End Module
