''' <summary>
''' Builds one simulation run folder for each row of the "DLC62" sheet in an Excel workbook,
''' starting from a project file and the IN file beside it. Settings common to every run
''' (calculation code, wind model, blade damping) are applied once to both texts, and the results
''' are kept as templates. For each row, fresh copies of the templates get that row's wind,
''' turbulence, direction, shear and output values, and both are written under
''' out_go\run\DLC62\&lt;run name&gt;. All text edits go through the dlc_p helpers, which receive a
''' search position, usually the index of a section marker. The thread culture and the Excel
''' instance are restored and released in the Finally block even if a step fails.
''' </summary>
Module dlc62_iec_1
    Public Sub process_dlc62_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        Dim in_path As String
        Dim in_text As String
        ' The caller's culture is saved here and restored in the Finally block. en-US makes
        ' numbers converted to strings for para_value use a dot decimal separator.
        Dim ci = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim txt_pj_in As String
        Dim run_name As String
        Dim txt_pj_out As String
        Dim txt_in_out As String
        Dim para_name As String
        Dim para_value As String
        Dim wind_model As String
        Dim i As Integer
        'Create Excel object
        Dim app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            app.Visible = False

            Dim book As Microsoft.Office.Interop.Excel.Workbook = app.Workbooks.Open(excel_go)
            Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = book.Sheets("DLC62")
            'Read original PJ file
            txt_pj_in = IO.File.ReadAllText(pj_go)
            txt_pj_out = txt_pj_in
            ' The IN file is found by swapping the last three characters of the project path. For
            ' example, "C:\w\job.$PJ" becomes "C:\w\job.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            'Read original IN file
            in_text = IO.File.ReadAllText(in_path)
            txt_in_out = in_text

            para_name = "CALCULATION"
            para_value = "14"
            ' The same value is written under a different key in each file: CALCULATION in the
            ' project text and CALCN in the IN text.
            dlc_p.process_replace_para(txt_pj_out, para_name, para_value, 1)
            para_name = "CALCN"
            para_value = "14"
            dlc_p.process_replace_para(txt_in_out, para_name, para_value, 1)

            ' wind_model is a String, so the integer 3 is stored as "3".
            wind_model = 3
            'Window model classification in PJ 
            dlc_p.process_wind_model(txt_pj_out, wind_model)
            'Windows model classification in INput file
            dlc_p.process_wind_model_in(txt_in_out, wind_model)

            'Damping

            dlc_p.process_bladedamping(txt_pj_out, excel_go)

            dlc_p.process_bladedamping(txt_in_out, excel_go)
            ' The texts with the common edits become templates. Each row restores them at the top
            ' of the loop so that one row's values never leak into the next.
            txt_pj_in = txt_pj_out
            in_text = txt_in_out
            i = 11  ' The first case  
            run_name = "run_name"
            Do While run_name <> ""
                run_name = book.Sheets("DLC62").cells(i, 3).value
                txt_pj_out = txt_pj_in
                txt_in_out = in_text
                If run_name = "" Then

                Else
                    '****Uk****
                    para_name = "UBAR"
                    para_value = book.Sheets("DLC62").cells(i, 4).value
                    ' For the wind keys, the search position is the index of the "MSTART WINDSEL"
                    ' marker in each text. That index is taken separately in the project text and
                    ' the IN text because they differ.
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART WINDSEL"))
                    '****TI%****
                    para_name = "TI"
                    ' The sheet holds percentages, which become fractions here. For example, 16 in
                    ' column 6 gives 0.16, formatted as "0.16" under en-US.
                    para_value = book.Sheets("DLC62").cells(i, 6).value / 100
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = book.Sheets("DLC62").cells(i, 7).value / 100
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = book.Sheets("DLC62").cells(i, 8).value / 100
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART WINDSEL"))

                    '****  in txt FLINC 
                    para_name = "FLINC"
                    para_value = book.Sheets("DLC62").cells(i, 9).value * 0.01745327777777778
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART WINDSEL"))

                    '****WDIR, WINDSIMULATION IN TXT, TXT, change WDIR IN INFILE
                    para_name = "WDIR"
                    para_value = book.Sheets("DLC62").cells(i, 10).value * 0.01745327777777778
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART WINDSEL"))

                    '****  Windows fild path in txt
                    para_name = "WINDF"
                    ' Column 4 serves both as UBAR and as a folder name. For example, column 4 =
                    ' 50 and column 11 = "s1" gives wind_go\DLC61(62)\50\s1.wnd.
                    para_value = wind_go & "\DLC61(62)\" & book.Sheets("DLC62").cells(i, 4).value & _
                    "\" & book.Sheets("DLC62").cells(i, 11).value & ".wnd"
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART WINDSEL"))

                    '****windsimulation in txt
                    para_name = "WSHEAR"
                    para_value = book.Sheets("DLC62").cells(i, 12).value
                    ' WSHEAR is searched from the "MSTART WINDV" marker instead of WINDSEL.
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART WINDV"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART WINDV"))

                    '****Output Path in txt
                    ' in OUTPUT start
                    para_name = "OUTSTR"
                    para_value = book.Sheets("DLC62").cells(i, 13).value
                    ' OUTSTR and ENDT are searched from the "MSTART SIMCON" marker.
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART SIMCON"))

                    ' in simulation, End time
                    para_name = "ENDT"
                    para_value = book.Sheets("DLC62").cells(i, 14).value
                    dlc_p.process_replace_para(txt_pj_out, para_name, para_value, _
                                               txt_pj_out.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(txt_in_out, para_name, para_value, _
                                               txt_in_out.IndexOf("MSTART SIMCON"))
                    '****OUTPUT PJ.IN
                    dlc_p.process_replace_para(txt_in_out, "PATH", _
                                               out_go & "\run\DLC62\" & _
                                               run_name, 1)
                    dlc_p.process_replace_para(txt_in_out, "RUNNAME", _
                                               run_name, 1)

                    ' CreateDirectory also creates any missing parent folders, and it succeeds
                    ' when the folder already exists. A rerun therefore overwrites the earlier
                    ' files.
                    IO.Directory.CreateDirectory(out_go & "\run\DLC62\" & run_name)

                    ' The project file takes the run name with a .$PJ extension. The IN file is
                    ' always named dtbladed.IN inside the run folder.
                    IO.File.WriteAllText(out_go & "\run\DLC62\" & run_name & "\" & _
                                         run_name & ".$PJ", txt_pj_out)
                    IO.File.WriteAllText(out_go & "\run\DLC62\" & run_name & "\dtbladed.IN" _
                                         , txt_in_out)
                End If
                i = i + 1

            Loop
        Finally
            ' DisplayAlerts is turned off so that Quit closes the still-open workbook without a
            ' prompt.
            app.DisplayAlerts = False
            app.Quit()

            ' The COM reference is released and a collection is forced so that the Excel process
            ' is not left running in the background.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(app)
            System.GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = ci
        End Try
    End Sub
End Module
