''' <summary>
''' Builds one folder of simulation inputs for each named row of the workbook's "DLC21d" sheet. A
''' project file and its companion .IN file are each read once and given the settings shared by
''' every run. Then, for each row, fresh copies of both texts are patched with that row's wind,
''' turbulence, azimuth, timing and yaw-failure values and written out. Each edit goes through a
''' process_* helper, usually applied to both texts and anchored at a section marker such as "MSTART
''' WINDSEL". Excel is driven over COM, and the thread culture is switched to en-US for the run;
''' both are undone in Finally.
''' </summary>
Module dlc21d_iec_1
    Public Sub process_dlc21d_iec_1(pj_go As String, excel_go As String, wind_go As String, out_go As String)
        Dim current_culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, numbers turned into text use a period as the decimal separator whatever the
        ' machine's locale, so 12 / 100 becomes "0.12". The saved culture is put back in Finally.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        Dim xlApp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook = xlApp.Workbooks.Open(excel_go)
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet = xlWorkBook.Sheets("DLC21d")

            Dim case_go As String
            Dim in_go As String
            Dim incase_go As String
            case_go = IO.File.ReadAllText(pj_go)
            Dim pj_case As String = case_go
            ' Swaps the last three characters of the project path for "IN", so "case.$PJ" gives
            ' "case.IN". The companion file must sit beside the project file under that name.
            in_go = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            incase_go = IO.File.ReadAllText(in_go)
            Dim in_case As String = incase_go

            Dim windmodel_go As String

            Dim para As String
            Dim para_real As String
            Dim time_others As String

            Dim i As Integer
            Dim name_temp As String
            Dim folder_name As String

            para = "CALCULATION"
            para_real = "10"
            ' The last argument is 1 for these file-wide settings. Below it is the IndexOf of a
            ' section marker, which places each edit in the text.
            process_replace_para(pj_case, para, para_real, 1)

            para = "CALCN"
            para_real = "10"
            process_replace_para(in_case, para, para_real, 1)
            para = "OPTNS"
            para_real = "151991"
            process_replace_para(in_case, para, para_real, 1)

            ' The integer 3 is stored in a String, so the wind-model helpers receive "3".
            windmodel_go = 3
            process_wind_model(pj_case, windmodel_go)
            process_wind_model_in(in_case, windmodel_go)


            ' Cell N11 is read once and applied to both templates before the per-row loop starts.
            time_others = xlWorkBook.Sheets("DLC21d").cells(11, 14).value
            process_statemachinetime_others(pj_case, time_others)
            process_statemachinetime_others(in_case, time_others)
            process_YawRunaway(pj_case)
            process_YawRunaway_in(in_case)

            i = 11
            name_temp = "run_name"
            ' These hold the templates after the shared edits. Each pass restores pj_case and
            ' in_case from them, so one row's values never carry into the next.
            case_go = pj_case
            incase_go = in_case
            ' The seed value only lets the loop start. The loop stops at the first row from 11
            ' down whose column C is empty, and nothing is written for that row.
            Do While name_temp <> ""

                name_temp = xlWorkBook.Sheets("dlc21d").cells(i, 3).value
                pj_case = case_go
                in_case = incase_go
                If name_temp <> "" Then
                    'write ubar
                    para = "UBAR"
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 4).value
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART WINDSEL"))
                    'write ti
                    para = "TI"
                    ' The sheet holds turbulence as percentages, so 16 becomes 0.16; TI_V and TI_W
                    ' below are scaled the same way.
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 6).value / 100
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART WINDSEL"))
                    'write TI_V
                    para = "TI_V"
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 7).value / 100
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART WINDSEL"))
                    'write TI_W
                    para = "TI_W"
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 8).value / 100
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART WINDSEL"))
                    'write FLINC
                    para = "FLINC"
                    ' Converts degrees to radians. For example, 8 × 0.0174532777… ≈ 0.13963, and
                    ' the same factor is used for WDIR, azimuth and FAILRATE.
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 9).value * 0.01745327777777778
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART WINDSEL"))
                    'write wind direction
                    para = "WDIR"
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 10).value * 0.01745327777777778
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART WINDSEL"))
                    'write wind file
                    para = "WINDF"
                    ' The wind file is found in a subfolder named after column D, the same value
                    ' written as UBAR above, with the file name taken from column K plus ".wnd".
                    para_real = wind_go & "\DLC13(21_22_24_51)\" & xlWorkBook.Sheets("DLC21d").cells(i, 4).value & "\" & xlWorkBook.Sheets("DLC21d").cells(i, 11).value & ".wnd"
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART WINDSEL"))
                    'write wind shear
                    para = "WSHEAR"
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 12).value
                    ' Wind shear is anchored at the "MSTART WINDV" section rather than WINDSEL.
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART WINDV"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART WINDV"))
                    'write initial azimuth
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 13).value * 0.01745327777777778
                    process_azimuth_initial(pj_case, para_real)
                    process_azimuth_initial_in(in_case, para_real)
                    'write operation starttime
                    para = "OUTSTR"
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 14).value
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART SIMCON"))

                    'write ENDTIME
                    para = "ENDT"
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 16).value
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART SIMCON"))

                    para = "QCOUL"
                    ' This reads fixed cell T3, not the current row, so every run gets the same
                    ' value, scaled by 1000 (50 becomes 50000).
                    para_real = xlWorkBook.Sheets("DLC21d").cells(3, 20).value * 1000
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART YAWCON"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART YAWCON"))

                    para = "USEENDSTOP"
                    para_real = "0"
                    ' This key is patched only in the project text; the .IN text is left
                    ' unchanged.
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART YAWFAIL"))

                    para = "FAILTYPE"
                    para_real = "R"
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART YAWFAIL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART YAWFAIL"))
                    para = "FAILRATE"
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 17).value * 0.01745327777777778
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART YAWFAIL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART YAWFAIL"))
                    para = "FAILTIME"
                    para_real = xlWorkBook.Sheets("DLC21d").cells(i, 15).value
                    process_replace_para(pj_case, para, para_real, pj_case.IndexOf("MSTART YAWFAIL"))
                    process_replace_para(in_case, para, para_real, in_case.IndexOf("MSTART YAWFAIL"))

                    folder_name = name_temp
                    ' PATH and RUNNAME exist only in the .IN text and point at the folder created
                    ' below, so each run writes its results beside its inputs.
                    process_replace_para(in_case, "PATH", out_go & "\run\DLC21d\" & folder_name, 1)
                    process_replace_para(in_case, "RUNNAME", folder_name, 1)

                    ' CreateDirectory does nothing if the folder exists, and WriteAllText
                    ' overwrites. A rerun with the same row names replaces earlier inputs.
                    IO.Directory.CreateDirectory(out_go & "\run\DLC21d\" & folder_name)
                    IO.File.WriteAllText(out_go & "\run\DLC21d\" & folder_name & "\" & folder_name & ".$PJ", pj_case)
                    IO.File.WriteAllText(out_go & "\run\DLC21d\" & folder_name & "\dtbladed.IN", in_case)
                End If

                i += 1
            Loop


        Finally
            ' Turning alerts off lets Quit close Excel without a save prompt for the workbook
            ' opened above.
            xlApp.DisplayAlerts = False
            xlApp.Quit()

            ' Releasing the COM reference and forcing a collection frees the runtime wrapper so
            ' the hidden Excel process can exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            GC.Collect()

            Threading.Thread.CurrentThread.CurrentCulture = current_culture
        End Try

    End Sub
End Module
