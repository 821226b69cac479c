''' <summary>
''' Generates one pair of simulation input files per row of the Excel sheet "DLC24a". It loads a
''' project template and its matching IN file, then applies the settings shared by every run once.
''' For each row from row 11 down, it copies those prepared templates, substitutes that row's values
''' through the dlc_p helpers, and writes the copies to out_go\run\DLC24a\&lt;run name&gt;. While it
''' runs, the thread culture is en-US and Excel is hidden; the Finally block quits Excel and
''' restores the culture even if a row fails.
''' </summary>
Module dlc24a_iec_1
    Public Sub process_dlc24a_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        ' Turn of any local language setting
        Dim currThread As System.Threading.Thread
        currThread = System.Threading.Thread.CurrentThread
        Dim currCulture As System.Globalization.CultureInfo
        currCulture = currThread.CurrentCulture
        ' Under en-US, the Double results assigned to the String value1 below are written with a
        ' dot, e.g. 16 / 100 becomes "0.16" and not "0,16", which a comma-decimal culture would
        ' produce.
        currThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        'initialize excel reading 
        Dim excel_app As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            excel_app.Visible = False
            Dim liste_run_workbook As Microsoft.Office.Interop.Excel.Workbook = excel_app.Workbooks.Open(excel_go)
            Dim liste_run_sheet As Microsoft.Office.Interop.Excel.Worksheet = liste_run_workbook.Sheets("DLC24a")

            ' reading from template 
            Dim data_pj_template As String = System.IO.File.ReadAllText(pj_go)
            Dim pj_temporary As String = data_pj_template

            ' The IN path comes from the project path by dropping its last three characters, e.g.
            ' "C:\t\model.$PJ" becomes "C:\t\model." + "IN" = "C:\t\model.IN", so pj_go needs a
            ' three-character extension.
            Dim data_IN_template As String = System.IO.File.ReadAllText(pj_go.Substring(0, Len(pj_go) - 3) + "IN")
            Dim IN_temporary As String = data_IN_template

            'default initialization
            Dim key As String = "CALCULATION"
            Dim value As String = "10"
            ' The fourth argument is a position in the text; later calls pass the index of an
            ' "MSTART ..." section header to target that section, while 1 here starts near the top
            ' of the text.
            dlc_p.process_replace_para(pj_temporary, key, value, 1)
            key = "CALCN"
            value = "10"
            dlc_p.process_replace_para(IN_temporary, key, value, 1)

            ' performe general wind model replace accordingly 
            dlc_p.process_wind_model(pj_temporary, 3)
            dlc_p.process_wind_model_in(IN_temporary, 3)

            Dim i As Integer = 11
            Dim run_name As String = "run_name"
            ' These prepared texts become the baseline restored at the start of each pass, so one
            ' row's substitutions never leak into the next row.
            data_pj_template = pj_temporary
            data_IN_template = IN_temporary

            ' run_name starts non-empty only to enter the loop; the loop ends at the first row
            ' whose column C is empty.
            While run_name <> ""

                ' An empty cell gives Nothing, and in Visual Basic Nothing compares equal to "",
                ' so a blank name stops the loop.
                run_name = liste_run_workbook.Sheets("DLC24a").cells(i, 3).value

                'reset, for next run
                pj_temporary = data_pj_template
                IN_temporary = data_IN_template

                If run_name <> "" Then
                    'read from excel again 
                    'from PJ part
                    Dim key1 As String = "UBAR"
                    ' Column D supplies UBAR here and also names the wind-file subfolder below.
                    Dim value1 As String = liste_run_workbook.Sheets("DLC24a").cells(i, 4).value
                    'from IN part
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART WINDSEL"))

                    key1 = "TI"
                    ' Columns F to H hold percentages, e.g. 16 becomes 0.16.
                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 6).value / 100
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART WINDSEL"))

                    key1 = "TI_V"
                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 7).value / 100
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART WINDSEL"))

                    key1 = "TI_W"
                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 8).value / 100
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART WINDSEL"))

                    key1 = "FLINC"
                    ' The factor scales column I, e.g. 10 gives 0.1745327777777778; the same
                    ' factor is used for columns J and M.
                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 9).value * 0.01745327777777778 ' if not needed in pj already handeled in IN -> idontcare .. 
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART WINDSEL"))


                    key1 = "WDIR"
                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 10).value * 0.01745327777777778
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART WINDSEL"))


                    key1 = "WINDF"
                    ' Example: column D 12 and column K "s1" give
                    ' wind_go\DLC13(21_22_24_51)\12\s1.wnd.
                    value1 = wind_go & "\DLC13(21_22_24_51)\" & liste_run_workbook.Sheets("DLC24a").cells(i, 4).value & "\" & liste_run_workbook.Sheets("DLC24a").cells(i, 11).value & ".wnd"
                    'from PJ part
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART WINDSEL"))
                    'from IN part
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART WINDSEL"))


                    key1 = "WSHEAR"
                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 12).value
                    ' dont know if neccessary in pj right 
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART WINDV"))
                    'from IN part
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART WINDV"))

                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 13).value * 0.01745327777777778
                    ' The column M value goes to separate helpers for the two files, since each
                    ' file has its own format.
                    dlc_p.process_azimuth_initial(pj_temporary, value1)
                    dlc_p.process_azimuth_initial_in(IN_temporary, value1)

                    key1 = "OUTSTR"
                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 14).value
                    'from PJ part
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART SIMCON"))
                    'from IN part
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART SIMCON"))

                    key1 = "ENDT"
                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 16).value
                    'from PJ part
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART SIMCON"))
                    'from IN part
                    dlc_p.process_replace_para(IN_temporary, key1, value1, IN_temporary.IndexOf("MSTART SIMCON"))

                    ' errors
                    key1 = "FAULTENABLED"
                    value1 = "True"
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART CONTROLFAIL"))

                    key1 = "FAULTTIME"
                    value1 = liste_run_workbook.Sheets("DLC24a").cells(i, 15).value
                    'from PJ part
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART CONTROLFAIL"))
                    'fromIN part
                    dlc_p.process_overspeed_in(IN_temporary, value1, "7") ' real number again 

                    key1 = "FAULTVAL"
                    value1 = "7"  ' setting real 7 
                    dlc_p.process_replace_para(pj_temporary, key1, value1, pj_temporary.IndexOf("MSTART CONTROLFAIL"))

                    'saving name of out/in/run
                    dlc_p.process_replace_para(IN_temporary, "PATH", out_go + "\run\DLC24a\" + run_name, 1)
                    dlc_p.process_replace_para(IN_temporary, "RUNNAME", run_name, 1)

                    'creating DLC24a files in run folder

                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC24a\" + run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLC24a\" + run_name + "\" + run_name + ".$PJ", pj_temporary)
                    System.IO.File.WriteAllText(out_go + "\run\DLC24a\" + run_name + "\" + "dtbladed.IN", IN_temporary)

                End If
                ' The row advances after every pass, including the final blank row that ends the
                ' loop.
                i = i + 1
            End While

        Finally
            'closing process and freeing memory
            excel_app.DisplayAlerts = False
            excel_app.Quit()
            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' exit instead of lingering after the method returns.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
            System.GC.Collect()

            ' The caller's culture is restored here, so the en-US switch stays local to this
            ' method even when a row throws.
            currThread.CurrentCulture = currCulture
        End Try

    End Sub
End Module
