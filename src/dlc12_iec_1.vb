''' <summary>
''' For each row of the "DLC12" worksheet in an Excel workbook, starting at row 11 and stopping at
''' the first blank run name in column 3, this module builds a pair of Bladed-style input texts, a
''' .$PJ project and its matching .IN file. The calculation code and wind model are set once in base
''' copies of both texts. Each row then starts from fresh copies, gets its wind, turbulence, shear
''' and simulation values written under the WINDSEL, WINDV and SIMCON sections, and is saved to
''' out_go\run\DLC12\&lt;run name&gt;. The thread culture is switched to en-US for the whole run and
''' restored in the Finally block, together with shutting down Excel.
''' </summary>
Module dlc12_iec_1
    Public Sub process_dlc12_iec_1(ByVal pj_go As String, _
                              ByVal excel_go As String, _
                              ByVal wind_go As String, _
                              ByVal out_go As String)

        Dim txt_pattern, txt_replace As String
        Dim culture As System.Globalization.CultureInfo
        ' Keeps the caller's culture so the Finally block can put it back, even when an exception
        ' is thrown.
        culture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Under en-US, numbers turned into text (for example 16 / 100 becomes "0.16") use a dot as
        ' the decimal mark, whatever the machine's regional setting.
        System.Threading.Thread.CurrentThread.CurrentCulture = _
        New System.Globalization.CultureInfo("en-US")

        Dim run_name, pj_file, in_file, tmp1, tmp2, in_path, wind_model As String
        Dim cell_start As Integer

        ' Excel is started before the Try, so if starting it fails, the Finally cleanup does not
        ' run.
        Dim apl As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            apl.Visible = False
            Dim wbk As Microsoft.Office.Interop.Excel.Workbook
            wbk = apl.Workbooks.Open(excel_go)

            Dim wst As Microsoft.Office.Interop.Excel.Worksheet
            ' The workbook must contain a sheet named "DLC12". The loop below reads that sheet
            ' again through wbk.Sheets rather than through wst.
            wst = wbk.Sheets("DLC12")

            pj_file = IO.File.ReadAllText(pj_go)
            tmp1 = pj_file
            ' Drops the last three characters of the path and appends "IN", so "C:\p\run.$PJ"
            ' becomes "C:\p\run.IN". This relies on pj_go ending in a three-character extension.
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN" '--changing $PJ to .IN
            in_file = IO.File.ReadAllText(in_path)
            tmp2 = in_file

            txt_pattern = "CALCULATION"
            txt_replace = "10"
            ' These two calls search from position 1, while the per-row calls below start from a
            ' section marker.
            process_replace_para(tmp1, txt_pattern, txt_replace, 1)  'enable writing tower, blade and hub root moments
            txt_pattern = "CALCN"
            txt_replace = "10"
            process_replace_para(tmp2, txt_pattern, txt_replace, 1)

            ' wind_model is a String, so the integer 3 is stored as "3".
            wind_model = 3 'Class III
            process_wind_model(tmp1, wind_model)  'write wind model
            process_wind_model_in(tmp2, wind_model)

            ' The edited copies become the base texts that every row starts from.
            pj_file = tmp1
            in_file = tmp2

            cell_start = 11 'First 10 cells were names
            run_name = "run_name"
            Do While run_name <> ""

                ' An empty cell compares equal to "" in Visual Basic, so the first blank row in
                ' column 3 ends the loop. Rows below that blank are never read.
                run_name = wbk.Sheets("DLC12").cells(cell_start, 3).value 'Create a new run name; this row's value is processed further
                ' Starting again from the base texts keeps one row's substitutions from carrying
                ' over into the next row.
                tmp1 = pj_file
                tmp2 = in_file

                If run_name <> "" Then


                    txt_pattern = "UBAR"
                    txt_replace = wbk.Sheets("DLC12").cells(cell_start, 4).value 'Rated wind speed
                    ' The start position is the index of the section marker in each text, so the
                    ' same name is looked up within the WINDSEL section.
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART WINDSEL")) ' in .$PJ file under WINDSEL track
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART WINDSEL")) ' in .IN file under WINDSEL track

                    txt_pattern = "TI"
                    ' The sheet holds percentages, so a cell value of 16 is written as 0.16.
                    txt_replace = wbk.Sheets("DLC12").cells(cell_start, 6).value / 100    'Turbulence intensity
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART WINDSEL"))

                    txt_pattern = "TI_V"
                    txt_replace = wbk.Sheets("DLC12").cells(cell_start, 7).value / 100    'Turbulence intensity
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART WINDSEL"))

                    txt_pattern = "TI_W"
                    txt_replace = wbk.Sheets("DLC12").cells(cell_start, 8).value / 100    'Turbulence intensity
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART WINDSEL"))

                    txt_pattern = "FLINC"
                    ' The cell value is multiplied by the fixed factor, so 8 becomes about 0.1396.
                    txt_replace = wbk.Sheets("DLC12").cells(cell_start, 9).value * 0.01745327777777778   'Flow inclination
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART WINDSEL"))

                    txt_pattern = "WDIR"
                    txt_replace = wbk.Sheets("DLC12").cells(cell_start, 10).value * 0.01745327777777778   'Wind direction
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART WINDSEL"))

                    txt_pattern = "WINDF"
                    ' Column 4, the same wind speed used for UBAR, names the subfolder. With
                    ' wind_go "C:\w", speed 11 and name "a1", the result is
                    ' "C:\w\DLC12(91_95)\11\a1.wnd".
                    txt_replace = wind_go & "\DLC12(91_95)\" & wbk.Sheets("DLC12").cells(cell_start, 4).value & "\" & _
                                  wbk.Sheets("DLC12").cells(cell_start, 11).value & ".wnd" 'path/file of the .wnd file
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART WINDSEL"))
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART WINDSEL"))

                    txt_pattern = "WSHEAR"
                    txt_replace = wbk.Sheets("DLC12").cells(cell_start, 12).value 'Wind shear
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART WINDV"))
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART WINDV"))


                    txt_pattern = "OUTSTR"
                    txt_replace = wbk.Sheets("DLC12").cells(cell_start, 13).value 'Output time step
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART SIMCON"))
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART SIMCON"))

                    txt_pattern = "ENDT"
                    txt_replace = wbk.Sheets("DLC12").cells(cell_start, 14).value 'Length of the applied turbulent time series
                    process_replace_para(tmp1, txt_pattern, txt_replace, _
                                         tmp1.IndexOf("MSTART SIMCON"))
                    process_replace_para(tmp2, txt_pattern, txt_replace, _
                                         tmp2.IndexOf("MSTART SIMCON"))


                    '--> writing the output path and run name to the .IN file

                    process_replace_para(tmp2, "PATH", out_go & "\run\DLC12\" & run_name, 1)
                    ' Only the .IN text receives the output PATH and RUNNAME. Both are set from
                    ' position 1, and PATH is the same folder the files are written to below.
                    process_replace_para(tmp2, "RUNNAME", run_name, 1)


                    '--> Writing the run.$PJ + dtbladed.IN for the current run
                    IO.Directory.CreateDirectory(out_go & "\run\DLC12\" & run_name)
                    ' The directory is created first so these writes have a folder to go into.
                    ' Files already there for the same run name are overwritten.
                    IO.File.WriteAllText(out_go & "\run\DLC12\" & run_name & "\" & run_name & ".$PJ", tmp1)
                    IO.File.WriteAllText(out_go & "\run\DLC12\" & run_name & "\dtbladed.IN", tmp2)
                End If

                ' Moves to the next row, whether or not the current one was written.
                cell_start = cell_start + 1
            Loop


        Finally
            ' The workbook is closed without saving. Turning alerts off keeps Quit from stopping
            ' on a prompt.
            apl.DisplayAlerts = False
            apl.Quit()

            ' Releasing the COM reference and then forcing a collection lets the hidden Excel
            ' process exit rather than linger.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(apl)
            GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = culture '--local computer decimal marking
        End Try

    End Sub
End Module
