' Generates one pair of simulation input files per row of the "DLC42" sheet in an Excel workbook.
' It reads a .$PJ text and its companion .IN text, sets fixed calculation, wind-model and nstop
' settings once, and keeps that result as a base. For each row it restarts from the base, writes
' the row's wind, shear, azimuth and timing values into named sections, and saves the result under
' out_go\run\DLC42\<run name>. Excel is always quit and released, and the thread culture is
' restored, even when a step throws.
Imports System.IO
Imports Microsoft.Office.Interop

Module dlc42_iec_1
    Public Sub process_dlc42_iec_1(pj_go As String, excel_go As String, wind_go As String, out_go As String)
        ' The en-US culture makes numbers convert to text with "." as the decimal separator, so
        ' values such as 0.16 reach the files in that form whatever the machine's locale.
        Dim old_culture As System.Globalization.CultureInfo = _
        System.Threading.Thread.CurrentThread.CurrentCulture()
        System.Threading.Thread.CurrentThread.CurrentCulture = _
            New System.Globalization.CultureInfo("en-US")

        Dim objXL As Excel.Application
        Dim objWB As Excel.Workbook


        Dim line_read As String
        Dim row_r As Integer


        Dim in_path As String
        Dim pj_data, in_data As String
        Dim name_para, value_para As String


        ' Excel is started before the Try, so if CreateObject throws, the Finally block does not
        ' run.
        objXL = CreateObject("Excel.Application")
        Try
            objXL.Visible = False
            'open excel with out path 
            objWB = objXL.Workbooks.Open(excel_go)

            Dim objWS1 As Excel.Worksheet
            objWS1 = objWB.Sheets("DLC42")

            ' EXTRACT PJ PARAMETERS AND VALUES '

            pj_data = File.ReadAllText(pj_go)

            'READ THE IN FILE'
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            in_data = File.ReadAllText(in_path)

            'write calculation
            name_para = "CALCULATION"
            value_para = "11"
            Call process_replace_para(pj_data, name_para, value_para, 1)
            name_para = "CALCN"
            value_para = "11"
            Call process_replace_para(in_data, name_para, value_para, 1)

            'wind model and nstop
            Dim wind_model As String
            ' The integer 3 is implicitly converted to the string "3".
            wind_model = 3
            Call process_wind_model(pj_data, wind_model)
            Call process_wind_model_in(in_data, wind_model)
            Call process_nstop_model(pj_data)
            Call process_nstop_model_in(in_data)

            'PROCESSING EXCEL SHEET
            Dim original_pj, original_in As String

            ' Snapshots of the base texts; each row is applied to a fresh copy, so one row's
            ' values never leak into the next row's files.
            original_pj = pj_data
            original_in = in_data
            row_r = 11
            ' Seeded with a non-empty value only so the loop body runs once; data rows start at
            ' row 11, and column 3 holds the run name.
            line_read = "run_name"
            ' The loop stops at the first row whose column 3 is empty; an empty cell yields
            ' Nothing, which compares equal to "".
            Do While (line_read <> "")
                line_read = objWB.Sheets("DLC42").cells(row_r, 3).value

                pj_data = original_pj
                in_data = original_in
                If (line_read <> "") Then
                    name_para = "UBAR"
                    value_para = objWB.Sheets("DLC42").cells(row_r, 4).value
                    ' Each wind value is passed the position of "MSTART WINDSEL" in its own text,
                    ' so the two files are searched from their own section markers; a missing
                    ' marker gives -1.
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART WINDSEL"))

                    name_para = "TI"
                    ' Columns 6–8 are percentages, so 16 becomes 0.16.
                    value_para = objWB.Sheets("DLC42").cells(row_r, 6).value / 100
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART WINDSEL"))

                    name_para = "TI_V"
                    value_para = objWB.Sheets("DLC42").cells(row_r, 7).value / 100
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART WINDSEL"))

                    name_para = "TI_W"
                    value_para = objWB.Sheets("DLC42").cells(row_r, 8).value / 100
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART WINDSEL"))

                    name_para = "FLINC"
                    ' Columns 9, 10 and 13 are multiplied by the fixed factor 0.01745327777777778,
                    ' so 8 becomes about 0.1396.
                    value_para = objWB.Sheets("DLC42").cells(row_r, 9).value * 0.01745327777777778
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART WINDSEL"))

                    name_para = "WDIR"
                    value_para = objWB.Sheets("DLC42").cells(row_r, 10).value * 0.01745327777777778
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART WINDSEL"))

                    name_para = "WINDF"
                    ' The folder comes from column 4, the same cell used for UBAR. With wind_go
                    ' "W", column 4 = 12 and column 11 = "s1", the path is
                    ' "W\DLC13(21_22_24_51)\12\s1.wnd".
                    value_para = wind_go + "\DLC13(21_22_24_51)\" & objWB.Sheets("DLC42").cells(row_r, 4).value & "\" & _
                        objWB.Sheets("DLC42").cells(row_r, 11).value & ".wnd"
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART WINDSEL"))

                    name_para = "WSHEAR"
                    value_para = objWB.Sheets("DLC42").cells(row_r, 12).value
                    ' WSHEAR is located from the "MSTART WINDV" section rather than the WINDSEL
                    ' section used above.
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART WINDV"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART WINDV"))

                    value_para = objWB.Sheets("DLC42").cells(row_r, 13).value * 0.01745327777777778
                    Call process_azimuth_initial(pj_data, value_para)
                    Call process_azimuth_initial_in(in_data, value_para)

                    name_para = "T_STOP"
                    value_para = objWB.Sheets("DLC42").cells(row_r, 14).value
                    ' T_STOP, OUTSTR and ENDT are all placed relative to "MSTART SIMCON".
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART SIMCON"))

                    name_para = "OUTSTR"
                    value_para = objWB.Sheets("DLC42").cells(row_r, 15).value
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART SIMCON"))

                    name_para = "ENDT"
                    value_para = objWB.Sheets("DLC42").cells(row_r, 16).value
                    Call process_replace_para(pj_data, name_para, value_para, pj_data.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_data, name_para, value_para, in_data.IndexOf("MSTART SIMCON"))

                    'write final pj file for each row in excel
                    Call process_replace_para(in_data, "PATH", out_go & "\run\DLC42\" & line_read, 1)
                    Call process_replace_para(in_data, "RUNNAME", line_read, 1)
                    ' CreateDirectory succeeds if the folder already exists, and WriteAllText
                    ' overwrites, so a repeated run name leaves only the later row's files.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC42\" & line_read)

                    File.WriteAllText(out_go & "\run\DLC42\" & line_read & "\" & _
                        line_read & ".$PJ", pj_data)
                    File.WriteAllText(out_go & "\run\DLC42\" & line_read & "\dtbladed.IN", in_data)

                End If
                row_r = row_r + 1
            Loop

        Finally
            ' Suppressing alerts keeps Quit from stopping on a prompt; releasing the COM object
            ' and collecting lets the Excel process end.
            objXL.DisplayAlerts = False
            objXL.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objXL)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = _
                old_culture
        End Try

    End Sub
End Module
