''' <summary>
''' Builds one project file per spreadsheet row by reading a template project file, setting the
''' calculation, wind model and stop model once, then overwriting wind, shear, azimuth and
''' simulation-control parameters from columns of the "DLCT2" sheet. Rows are read from row 11 down
''' until the run-name column is empty. The same text buffer is edited for every row and written out
''' each time. Excel is started through COM and shut down in the Finally block, which also restores
''' the thread culture.
''' </summary>
Module dlct2_iec_1
    Public Sub process_dlct2_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        Dim old_culture As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers are converted to strings when assigned to val, and en-US makes those strings use
        ' a period as the decimal separator; the caller's culture is restored in Finally.
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim str_pj, run_name, str1, para, val, wind_model As String
        Dim i_row As Integer
        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        oExcel = CreateObject("Excel.Application")
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet
        Try
            oExcel.Visible = False
            oBook = oExcel.Workbooks.Open(excel_go)
            oSheet = oBook.Sheets("DLCT2")
            str_pj = IO.File.ReadAllText(pj_go)
            ' str1 is never reset from str_pj, so each row edits the text left by the previous
            ' row. A parameter that a row does not set keeps the earlier value.
            str1 = str_pj

            para = "CALCULATION"
            val = "11"
            process_replace_para(str1, para, val, 1)

            ' The integer is converted to the string "4" because wind_model is a String.
            wind_model = 4
            process_wind_model(str1, wind_model)
            process_nstop_model(str1)
            '-------------------------------------
            '------------DLCT2-9--
            '--------------------------------------
            i_row = 11
            ' This non-empty seed lets the loop run its first pass; the real value is read at the
            ' top of the loop.
            run_name = "run_name"

            Do Until run_name = ""
                ' An empty cell gives Nothing, which equals "" in a VB string comparison, so the
                ' first blank run name in column 3 ends the loop.
                run_name = oBook.Sheets("DLCT2").cells(i_row, 3).value
                If run_name <> "" Then
                    '----------------------------------------
                    para = "WSSTRT"
                    val = oBook.Sheets("DLCT2").cells(i_row, 4).value
                    ' The last argument is where the section marker starts in the current text. It
                    ' is looked up again for each call because earlier replacements can shift
                    ' positions.
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART WINDSEL"))


                    para = "WSAMP"
                    val = oBook.Sheets("DLCT2").cells(i_row, 8).value
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART WINDSEL"))

                    para = "WSTYPE"
                    val = "X"
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART WINDSEL"))

                    para = "WSTIMEP"
                    val = oBook.Sheets("DLCT2").cells(i_row, 10).value
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART WINDSEL"))

                    para = "WSSTIME"
                    val = oBook.Sheets("DLCT2").cells(i_row, 11).value
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART WINDSEL"))

                    para = "FLINC"
                    ' The angle columns (12, 13 and 15) are all multiplied by the same fixed
                    ' factor before they are written.
                    val = oBook.Sheets("DLCT2").cells(i_row, 12).value * 0.01745327777777778
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART WINDSEL"))

                    para = "DIRSTRT"
                    val = oBook.Sheets("DLCT2").cells(i_row, 13).value * 0.01745327777777778
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART WINDSEL"))

                    para = "WSHEAR"
                    val = oBook.Sheets("DLCT2").cells(i_row, 14).value
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART WINDV"))

                    val = oBook.Sheets("DLCT2").cells(i_row, 15).value * 0.01745327777777778
                    process_azimuth_initial(str1, val)

                    para = "T_STOP"
                    val = oBook.Sheets("DLCT2").cells(i_row, 16).value
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART SIMCON"))

                    para = "OUTSTR"
                    val = oBook.Sheets("DLCT2").cells(i_row, 17).value
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART SIMCON"))

                    para = "ENDT"
                    val = oBook.Sheets("DLCT2").cells(i_row, 18).value
                    process_replace_para(str1, para, val, str1.IndexOf("MSTART SIMCON"))

                    '---------------------------------------------------
                    IO.Directory.CreateDirectory(out_go & "\run\DLCT2\" & run_name)
                    ' For run name "R1" this writes out_go\run\DLCT2\R1\R1.$PJ. CreateDirectory
                    ' does nothing if the folder exists, and WriteAllText overwrites an existing
                    ' file.
                    IO.File.WriteAllText(out_go & "\run\DLCT2\" & run_name & "\" & run_name & ".$PJ", str1)
                End If
                i_row = i_row + 1
            Loop
        Finally
            '--------------------------------------------------
            oExcel.DisplayAlerts = False
            oExcel.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            oExcel = Nothing
            oBook = Nothing
            oSheet = Nothing
            GC.Collect()
            Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub
End Module
