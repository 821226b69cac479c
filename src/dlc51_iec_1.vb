''' <summary>
''' Builds one pair of simulation input files for each DLC51 row of a spreadsheet. It reads a
''' project file and its companion .IN file once and applies fixed settings to both. It then walks
''' the "DLC51" sheet from row 11 until column 3 is blank. For each row it copies the prepared
''' templates, substitutes that row's values into the relevant MSTART sections, and writes the
''' results into a folder named after the run. Hidden Excel is quit and released in Finally, and the
''' thread culture is switched to en-US for the run and then restored.
''' </summary>
Module dlc51_iec_1
    ''' <summary>
    ''' pj_go is the project file path, excel_go the workbook, wind_go the root of the wind files
    ''' and out_go the root under which run folders are created.
    ''' </summary>
    Sub process_dlc51_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        'separator set
        Dim old_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers turned into strings by implicit conversion of per_value (for example 0.12 or the
        ' radian values) therefore use a dot as the decimal separator, whatever the user's locale.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        'VAR SET
        Dim proj_f_in As String

        ' The Excel instance is created before Try so the Finally block can always refer to it
        ' when shutting it down.
        Dim excel_app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            excel_app.Visible = False
            Dim excel_bk As Microsoft.Office.Interop.Excel.Workbook = excel_app.Workbooks.Open(excel_go)
            Dim excel_51_sh As Microsoft.Office.Interop.Excel.Worksheet = excel_bk.Sheets("DLC51")
            Dim per_f As String
            Dim per_f_new As String
            Dim per_f_new_in As String
            Dim run_name As String
            Dim per_name As String
            Dim per_value As String
            Dim per_i As Integer

            'READ INITIAL PROJECT FILE
            per_f_new = System.IO.File.ReadAllText(pj_go)
            ' Derives the companion path by dropping the last three characters and appending "IN",
            ' so "C:\m\turbine.$PJ" becomes "C:\m\turbine.IN".
            proj_f_in = System.IO.File.ReadAllText(pj_go.Substring(0, Len(pj_go) - 3) & "IN")
            per_f_new_in = proj_f_in

            'INITIAL SETTING
            per_name = "CALCULATION"
            per_value = "10"
            ' These global settings pass 1 as the start argument, while the per-row calls below
            ' pass the index of an MSTART section marker.
            process_replace_para(per_f_new, per_name, per_value, 1)
            per_name = "CALCN"
            per_value = "10"
            process_replace_para(per_f_new_in, per_name, per_value, 1)


            'WIND MODEL SET
            per_value = 3
            process_wind_model(per_f_new, per_value) 'PJ
            process_wind_model_in(per_f_new_in, per_value) 'IN

            'START FOR EACH SIMULATION
            per_i = 11
            run_name = "run_name"
            ' run_name starts as a non-empty sentinel so the body runs at least once, and the loop
            ' stops at the first row with an empty column 3.
            Do While run_name <> ""
                run_name = excel_bk.Sheets("DLC51").cells(per_i, 3).value

                ' Strings are immutable, so each row starts from the untouched templates and no
                ' row's substitutions leak into the next.
                per_f = per_f_new
                proj_f_in = per_f_new_in 'IN

                If run_name <> "" Then

                    'WSPD SET
                    per_name = "UBAR"
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 4).value
                    ' Passing the position of "MSTART WINDSEL" ties the lookup of UBAR to the wind
                    ' section of each file.
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART WINDSEL"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART WINDSEL")) 'IN

                    'TI SET
                    per_name = "TI"
                    ' The sheet holds percentages, so 12 becomes 0.12.
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 6).value / 100
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART WINDSEL"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART WINDSEL")) 'IN

                    per_name = "TI_V"
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 7).value / 100
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART WINDSEL"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART WINDSEL")) 'IN

                    per_name = "TI_W"
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 8).value / 100
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART WINDSEL"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART WINDSEL")) 'IN

                    'FL SET
                    per_name = "FLINC"
                    ' Degrees are converted to radians by multiplying by about π/180, so 8 degrees
                    ' becomes about 0.1396.
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 9).value * 0.01745327777777778
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART WINDSEL"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART WINDSEL")) 'IN

                    'WIND DIR SET
                    per_name = "WDIR"
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 10).value * 0.01745327777777778
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART WINDSEL"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART WINDSEL")) 'IN

                    per_name = "WINDF"
                    ' With wind_go "D:\w", column 4 = 12 and column 11 = "s1", this yields
                    ' "D:\w\DLC13(21_22_24_51)\12\s1.wnd".
                    per_value = wind_go + "\DLC13(21_22_24_51)\" & excel_bk.Sheets("DLC51").cells(per_i, 4).value & "\" & excel_bk.Sheets("DLC51").cells(per_i, 11).value & ".wnd"
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART WINDSEL"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART WINDSEL")) 'IN

                    'VERTICAL SET
                    per_name = "WSHEAR"
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 12).value
                    ' Shear is written in the WINDV section rather than WINDSEL.
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART WINDV"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART WINDV")) 'IN


                    'AZIMUTH SET
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 13).value * 0.01745327777777778
                    process_azimuth_initial(per_f, per_value)
                    process_azimuth_initial_in(proj_f_in, per_value) 'IN

                    'OUTPUT SET
                    per_name = "OUTSTR"
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 14).value
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART SIMCON"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART SIMCON")) 'IN

                    'TIME SET
                    per_name = "ENDT"
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 16).value
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART SIMCON"))
                    process_replace_para(proj_f_in, per_name, per_value, proj_f_in.IndexOf("MSTART SIMCON")) 'IN

                    ' TIMEON and TIMEVAL are set only in the .$PJ text, and the .IN file gets the
                    ' column 15 time through process_estop_in instead.
                    per_name = "TIMEON"
                    per_value = "-1"
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART SAFETYSYSTEM"))

                    per_name = "TIMEVAL"
                    per_value = excel_bk.Sheets("DLC51").cells(per_i, 15).value
                    process_replace_para(per_f, per_name, per_value, per_f.IndexOf("MSTART SAFETYSYSTEM"))
                    process_estop_in(proj_f_in, per_value) 'IN

                    'CREAT FOLDER AND PRINT PROJ FILE
                    process_replace_para(proj_f_in, "PATH", out_go & "\run\DLC51\" + run_name, 1) 'IN
                    process_replace_para(proj_f_in, "RUNNAME", run_name, 1)
                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites earlier output, so a rerun replaces the files for the same run
                    ' names.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC51\" & run_name)

                    System.IO.File.WriteAllText(out_go & "\run\DLC51\" + run_name + "\" + run_name + ".$PJ", per_f)
                    System.IO.File.WriteAllText(out_go & "\run\DLC51\" + run_name + "\dtbladed.IN", proj_f_in) 'IN

                End If
                per_i = per_i + 1
            Loop

        Finally
            ' With alerts off, Quit closes the workbook without a save prompt, and the workbook is
            ' never saved.
            excel_app.DisplayAlerts = False
            excel_app.Quit()
            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' end.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
            GC.Collect()

            'set back separator
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub
End Module
