''' <summary>
''' Creates one simulation case per spreadsheet row. It reads a project file and its companion .IN
''' file, and sets the calculation type and wind model once. Then, for each row of the DLC91 sheet,
''' it writes that row's wind, turbulence, angle, shear and timing values into both texts and saves
''' them to a folder named after the run. The same two texts are reused from row to row, so each
''' row's values replace the previous row's. Excel runs hidden and is shut down in Finally.
''' </summary>
Module dlc91_iec_1
    Sub process_dlc91_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        'Change Language to English
        Dim savedCultureInfo As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers become text using the current culture, so en-US ensures a decimal point (for
        ' example 0.16, not 0,16). The original culture is restored in Finally.
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        Dim l As Integer

        Dim pj_text As String
        Dim in_text As String
        Dim in_path As String

        Dim para As String
        Dim value As String

        Dim w_mod As String
        Dim run_name As String

        ' This is created before the Try, so if it fails, Finally does not run.
        Dim app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try

            app.Visible = False
            Dim book As Microsoft.Office.Interop.Excel.Workbook
            Dim sheet As Microsoft.Office.Interop.Excel.Worksheet
            book = app.Workbooks.Open(excel_go)
            sheet = book.Sheets("DLC91")

            'copy for out main
            pj_text = System.IO.File.ReadAllText(pj_go)
            'copy for DTbladed.IN
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            in_text = System.IO.File.ReadAllText(in_path)

            para = "CALCULATION"
            ' value is a String, so 10 is stored as "10". Starting position 1 searches from the
            ' top of the text.
            value = 10
            process_replace_para(pj_text, para, value, 1)

            para = "CALCN"
            value = 10
            process_replace_para(in_text, para, value, 1)

            ' The same model number is applied to both texts, through a separate routine for each.
            w_mod = 3

            process_wind_model(pj_text, w_mod)
            process_wind_model_in(in_text, w_mod)

            ' Data starts at row 11. run_name starts non-empty so the loop is entered, and the
            ' loop stops at the first row whose column 3 is empty.
            l = 11
            run_name = "run_name"

            While run_name <> ""
                run_name = book.Sheets("DLC91").cells(l, 3).value
                If run_name <> "" Then

                    para = "UBAR"
                    value = book.Sheets("DLC91").cells(l, 4).value
                    ' Each search starts at its section marker, so a parameter with the same name
                    ' in another section is not matched first.
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART WINDSEL"))

                    para = "TI"
                    ' Converts a percentage to a fraction. For example, 16 becomes 0.16.
                    value = book.Sheets("DLC91").cells(l, 6).value / 100
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART WINDSEL"))

                    para = "TI_V"
                    value = book.Sheets("DLC91").cells(l, 7).value / 100
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART WINDSEL"))

                    para = "TI_W"
                    value = book.Sheets("DLC91").cells(l, 8).value / 100
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART WINDSEL"))

                    para = "FLINC"
                    ' Converts degrees to radians using 3.14159/180. For example, 8 degrees gives
                    ' about 0.1396.
                    value = book.Sheets("DLC91").cells(l, 9).value * (3.14159 / 180)
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART WINDSEL"))

                    para = "WDIR"
                    value = book.Sheets("DLC91").cells(l, 10).value * (3.14159 / 180)
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART WINDSEL"))

                    para = "WINDF"
                    ' Builds the wind file path from the speed (column 4) and the file name
                    ' (column 11). For example, 12 and "w1" give wind_go\DLC12(91_95)\12\w1.wnd.
                    value = wind_go & "\DLC12(91_95)\" & book.Sheets("DLC91").cells(l, 4).value & "\" & book.Sheets("DLC91").cells(l, 11).value & ".wnd"
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART WINDSEL"))

                    para = "WSHEAR"
                    value = book.Sheets("DLC91").cells(l, 12).value
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDV"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART WINDV"))

                    para = "OUTSTR"
                    value = book.Sheets("DLC91").cells(l, 13).value
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART SIMCON"))

                    para = "ENDT"
                    value = book.Sheets("DLC91").cells(l, 14).value
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_text, para, value, in_text.IndexOf("MSTART SIMCON"))

                    ' Only the .IN text receives the output folder and run name.
                    process_replace_para(in_text, "PATH", out_go & "\run\DLC91\" & run_name, 1)
                    process_replace_para(in_text, "RUNNAME", run_name, 1)

                    ' CreateDirectory succeeds if the folder already exists, and WriteAllText
                    ' overwrites earlier files of the same run.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC91\" & run_name)

                    System.IO.File.WriteAllText(out_go & "\run\DLC91\" & run_name & "\" & run_name & ".$PJ", pj_text)
                    System.IO.File.WriteAllText(out_go & "\run\DLC91\" & run_name & "\" & "dtbladed.IN", in_text)
                End If
                l = l + 1
            End While

        Finally
            ' Turning off alerts lets Quit close the unsaved workbook without a prompt.
            app.DisplayAlerts = False
            app.Quit()
            Runtime.InteropServices.Marshal.ReleaseComObject(app)
            GC.Collect()

            'Reset Language to whatever
            System.Threading.Thread.CurrentThread.CurrentCulture = savedCultureInfo
        End Try

    End Sub
End Module
