''' <summary>
''' Turns one row of the "DLC22b" sheet of an Excel workbook into one run folder holding a $PJ file
''' and a dtbladed.IN file. The $PJ text and the matching .IN file beside it are read once, given
''' fixed edits, and then kept as a template. Each row from 11 downward copies that template and
''' writes its cell values into it through process_replace_para and the other process_* helpers. The
''' loop stops at the first row with an empty run name. Excel is quit and released, and the thread
''' culture is restored, even if an error occurs.
''' </summary>
Module dlc22b_iec_1
    Sub process_dlc22b_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        'Set the current culture to en-US
        Dim currentCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Number-to-string conversions below, such as the /100 results assigned to para_value, use
        ' the current culture, so en-US makes them use '.' as the decimal separator.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        ' Excel is created before the Try, so the Finally block only runs once there is an
        ' instance to quit.
        Dim xlapp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application", "")
        Try
            Dim xlworkbook As Microsoft.Office.Interop.Excel.Workbook
            Dim xlworksheet As Microsoft.Office.Interop.Excel.Worksheet
            xlapp.Visible = False
            xlworkbook = xlapp.Workbooks.Open(excel_go)
            xlworksheet = xlworkbook.Sheets("dlc22b")

            Dim pj, pj1, inp, inp1, IN_PATH As String
            Dim run_name As String
            'read PJ and IN
            pj = System.IO.File.ReadAllText(pj_go)
            pj1 = pj
            ' The last three characters are swapped for "IN", so "C:\jobs\a.$PJ" becomes
            ' "C:\jobs\a.IN"; a path shorter than three characters makes Substring throw.
            IN_PATH = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            inp = System.IO.File.ReadAllText(IN_PATH)
            inp1 = inp
            Dim para_name, para_value As String
            Dim i As Integer
            para_name = "CALCULATION"
            para_value = "10"
            Call process_replace_para(pj1, para_name, para_value, 1)
            para_name = "CALCN"
            para_value = "10"
            Call process_replace_para(inp1, para_name, para_value, 1)
            ' The integer 3 is converted implicitly to the string "3".
            Dim wind_model As String = 3
            Call process_wind_model(pj1, wind_model)
            Call process_wind_model_in(inp1, wind_model)
            i = 11
            run_name = "run_name"
            ' The globally edited texts become the template that each row starts from.
            pj = pj1
            inp = inp1
            Do While run_name <> ""
                ' An empty cell yields Nothing, which VB treats as equal to "", so the Do While
                ' test ends the loop at the first blank run name in column 3.
                run_name = xlworkbook.Sheets("DLC22b").cells(i, 3).value
                ' Starting from the template on every row keeps one row's edits from carrying into
                ' the next.
                pj1 = pj
                inp1 = inp

                If run_name <> "" Then
                    'Modify PJ parameters
                    'IV
                    para_name = "UBAR"
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 4).value
                    ' The section marker is looked up separately in each text because the two
                    ' texts differ; IndexOf gives -1 if the marker is absent.
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART WINDSEL"))
                    'TI
                    para_name = "TI"
                    ' Percent cells become fractions, so a cell holding 16 gives 0.16.
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 6).value / 100
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART WINDSEL"))
                    'TI_V
                    para_name = "TI_V"
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 7).value / 100
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART WINDSEL"))
                    'TI_W
                    para_name = "TI_W"
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 8).value / 100
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART WINDSEL"))
                    'FLINC
                    para_name = "FLINC"
                    ' The cell is scaled by a fixed factor, so 8 gives about 0.1396.
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 9).value * 0.01745327777777778
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART WINDSEL"))
                    'WDIR
                    para_name = "WDIR"
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 10).value * 0.01745327777777778
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART WINDSEL"))
                    'WINDF
                    para_name = "WINDF"
                    ' Column 4 also names the folder, so UBAR cell 11 with file cell "s1" gives
                    ' wind_go\DLC13(21_22_24_51)\11\s1.wnd.
                    para_value = wind_go & "\DLC13(21_22_24_51)\" & xlworkbook.Sheets("DLC22b").cells(i, 4).value & "\" & xlworkbook.Sheets("DLC22b").cells(i, 11).value & ".wnd"
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART WINDSEL"))
                    'WSHEAR
                    para_name = "WSHEAR"
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 12).value
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART WINDV"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART WINDV"))
                    'INITAZ
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 13).value * 0.01745327777777778
                    ' Column 13 is scaled by the same factor as FLINC and WDIR before the azimuth
                    ' helpers receive it.
                    Call process_azimuth_initial(pj1, para_value)
                    Call process_azimuth_initial_in(inp1, para_value)
                    'OUTSTR
                    para_name = "OUTSTR"
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 14).value
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART SIMCON"))
                    'ENDT
                    para_name = "ENDT"
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 16).value
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART SIMCON"))
                    'Pitch
                    Call process_pitch_spseizure(pj1)
                    Call process_pitch_spseizure_in(inp1)
                    'Fault time
                    para_name = "FAILTIME"
                    para_value = xlworkbook.Sheets("DLC22b").cells(i, 15).value
                    ' The $PJ text is searched from its PITCHFAIL section, while the .IN text is
                    ' searched from its RTOL section.
                    Call process_replace_para(pj1, para_name, para_value, pj1.IndexOf("MSTART PITCHFAIL"))
                    Call process_replace_para(inp1, para_name, para_value, inp1.IndexOf("MSTART RTOL"))

                    'put the path of the run folder here
                    Call process_replace_para(inp1, "PATH", out_go & "\run\DLC22b\" & run_name, 1)
                    ' PATH and RUNNAME are set only in the .IN text.
                    Call process_replace_para(inp1, "RUNNAME", run_name, 1)

                    ' CreateDirectory also creates missing parent folders and does nothing if the
                    ' folder exists, and WriteAllText overwrites earlier output of the same run
                    ' name.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC22b\" & run_name)
                    'create .pj file
                    System.IO.File.WriteAllText(out_go & "\run\DLC22b\" & run_name & "\" & run_name & ".$PJ", pj1)
                    'create dtbladed.IN file
                    System.IO.File.WriteAllText(out_go & "\run\DLC22b\" & run_name & "\dtbladed.IN", inp1)
                End If
                i = i + 1
            Loop
        Finally
            ' Turning alerts off stops Quit from waiting on a save prompt.
            xlapp.DisplayAlerts = False   ' Disable Alert Before Closing 
            xlapp.Quit()
            ' Releasing the COM reference and then collecting lets the Excel process end.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
            GC.Collect()

            'Set the current culture to previous
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
        End Try
    End Sub

End Module
