Module DLC21a_iec_1
    Sub process_dlc21a_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim in_path As String
        Dim in_text As String
        Dim original_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Force en-US so numbers written into the files use "." as the decimal separator. The
        ' original culture is restored at the end of the sub.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        'Declare Variables
        Dim pj_text As String
        Dim RUN_NAME As String
        Dim dtblade_o As String
        Dim dtblade_i As String
        '''''''''''''''''''''''''''''''
        Dim C_PAR_O As String
        Dim C_PAR_V As String
        Dim wind_model As String
        Dim row_k As Integer
        Dim app_e As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            app_e.Visible = False
            Dim book_e As Microsoft.Office.Interop.Excel.Workbook
            book_e = app_e.Workbooks.Open(excel_go)
            Dim sheet_e As Microsoft.Office.Interop.Excel.Worksheet
            sheet_e = book_e.Sheets("DLC21a") '''''''''''''''''''ATTENTION TO THE NOTIONS''''''''''''''''''''''
            pj_text = System.IO.File.ReadAllText(pj_go)
            dtblade_o = pj_text
            ' Derives the input file from the project file by dropping the last three characters. For
            ' example, "case.$PJ" becomes "case.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            in_text = System.IO.File.ReadAllText(in_path)
            dtblade_i = in_text
            ''''''''''''''''''
            C_PAR_O = "CALCULATION"
            C_PAR_V = "10"
            ' Edits made before the loop go into the template, so every run inherits them.
            process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, 1)
            C_PAR_O = "CALCN"
            C_PAR_V = "10"
            process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, 1)
            wind_model = 3
            process_wind_model(dtblade_o, wind_model)
            process_wind_model_in(dtblade_i, wind_model)
            ' Run data starts at sheet row 11. Column 3 holds the run name.
            row_k = 11
            ' A non-empty seed value makes the loop read its first row.
            RUN_NAME = "run_name"
            ' Snapshot the edited templates, so each row can start from them again.
            pj_text = dtblade_o
            in_text = dtblade_i
            Do While RUN_NAME <> "" 'Attention: run anem wind cannot define the wind file path after modelling. Choose original model wind.
                ' An empty cell gives Nothing, which VB treats as equal to "", so the first blank run
                ' name ends the loop.
                RUN_NAME = book_e.Sheets("DLC21a").cells(row_k, 3).value
                ' Reset to the template, so edits from the previous row never carry into this one.
                dtblade_o = pj_text
                dtblade_i = in_text
                If RUN_NAME <> "" Then
                    '''''''''''''''''''''''''''process wind_spectral_model
                    C_PAR_O = "UBAR"
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 4).value
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART WINDSEL"))
                    'because kaimal spectrum in blade module should be %  tower Module should multiply 100
                    C_PAR_O = "TI"
                    ' The sheet gives percent, so 12 becomes 0.12.
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 6).value / 100
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART WINDSEL"))
                    C_PAR_O = "TI_V"
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 7).value / 100
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART WINDSEL"))
                    C_PAR_O = "TI_W"
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 8).value / 100
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART WINDSEL"))
                    ''''''''''''''''''''''''''''''''process wind_type''''''''''''''''''''''''''''''''''
                    C_PAR_O = "FLINC"
                    ' Degrees to radians. For example, 8 * (3.14159 / 180) ≈ 0.1396.
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 9).value * (3.14159 / 180)
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART WINDSEL"))
                    C_PAR_O = "WDIR"
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 10).value * (3.14159 / 180)
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART WINDSEL"))
                    ''''''''''''''''''''Rotating Wind File Name property for both run anem and wind file''''''''''
                    ''''''''''''''process Wind_file_path and filename\wind_file_type
                    'after using the run anem tool, you cannot change the wind file locaton. So we choose the original and real path (on server) of wind.
                    '''''''There is version update of TurbSim 2.00 saving the bladed format, but file structure changed (for loop should be added).
                    'if you want to use the new turbsim,so my way will not work. There were .3dw file under \ etm folders.
                    C_PAR_O = "WINDF"
                    ' The wind speed in column 4 also names the subfolder, and column 11 names the
                    ' file. The result is wind_go\DLC13(21_22_24_51)\<speed>\<name>.wnd.
                    C_PAR_V = wind_go & "\DLC13(21_22_24_51)\" & book_e.Sheets("DLC21a").cells(row_k, 4).value & "\" & book_e.Sheets("DLC21a").cells(row_k, 11).value & ".wnd"
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART WINDSEL"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART WINDSEL"))
                    '''''process shear_inclination and rotate''''''
                    C_PAR_O = "WSHEAR"
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 12).value
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART WINDV"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART WINDV"))
                    ' Column 13 azimuth, converted from degrees to radians.
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 13).value * (3.14159 / 180)
                    process_azimuth_initial(dtblade_o, C_PAR_V)
                    process_azimuth_initial_in(dtblade_i, C_PAR_V)
                    C_PAR_O = "OUTSTR"
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 14).value
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART SIMCON"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART SIMCON"))
                    C_PAR_O = "ENDT"
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 16).value
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART SIMCON"))
                    process_replace_para(dtblade_i, C_PAR_O, C_PAR_V, dtblade_i.IndexOf("MSTART SIMCON"))
                    '''''''''''''''Setting: fault control  id turbine \Control\SimCont.dat'''''''''''''''
                    C_PAR_O = "FAULTENABLED"
                    C_PAR_V = "True"
                    ' The fault keys are written only into the project file. The input file gets its
                    ' fault through process_overspeed_in.
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART CONTROLFAIL"))
                    C_PAR_O = "FAULTTIME"
                    C_PAR_V = book_e.Sheets("DLC21a").cells(row_k, 15).value
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART CONTROLFAIL"))
                    ' Must run before C_PAR_V is overwritten, because it still holds the column 15
                    ' fault time here. The "7" matches FAULTVAL below.
                    process_overspeed_in(dtblade_i, C_PAR_V, "7")
                    C_PAR_O = "FAULTVAL"
                    C_PAR_V = "7"
                    process_replace_para(dtblade_o, C_PAR_O, C_PAR_V, dtblade_o.IndexOf("MSTART CONTROLFAIL"))
                    '''''''''''''''''moving the run path or run file to anyfile setting by code* doesnn't work for blade '''''
                    'Process dtblade.in: direct to C_MACRO or C_DLC\anyop\run (need check the run folder whether have)
                    'PATH: run's path; New Stationary Turbulence Field File Name and Format->Kaimal: dtbladed.N21a.xyz.run name.wnd
                    'run name: N21a.xyz.run name;save pj file path
                    process_replace_para(dtblade_i, "PATH", out_go & "\run\DLC21a\" & RUN_NAME, 1)
                    process_replace_para(dtblade_i, "RUNNAME", RUN_NAME, 1)
                    'create directory
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC21a\" & RUN_NAME)
                    System.IO.File.WriteAllText(out_go & "\run\DLC21a\" & RUN_NAME & "\" & RUN_NAME & ".$PJ", dtblade_o)
                    System.IO.File.WriteAllText(out_go & "\run\DLC21a\" & RUN_NAME & "\dtbladed.IN", dtblade_i)
                End If
                row_k += 1
            Loop
        Finally
            ' Stops Excel from prompting on Quit, because the workbook is never saved.
            app_e.DisplayAlerts = False
            app_e.Quit()
            ' Releases the COM reference so the hidden Excel process can exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(app_e)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = original_culture
        End Try
    End Sub
End Module
