' Builds one Bladed run per spreadsheet row for load case DLC24c, from a template project file and
' its matching .IN file. Settings shared by every run are written into both texts once, and the
' results are kept as templates. The loop then reads the DLC24c sheet from row 11 and, for each
' row, restores both templates, writes that row's wind, shear, output and end-time values into
' them, and saves them to a folder named after the run. Excel and the thread culture are acquired
' at the start and released in the Finally block.
Imports Microsoft.Office.Interop

Module dlc24c_iec_1
    Public Sub process_dlc24c_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        Dim pj_go_IN As String
        Dim pj_text As String
        Dim pj_text_IN As String

        Dim cultureInfo As System.Globalization.CultureInfo
        cultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Doubles such as the TI fractions become Strings through implicit conversion, which uses
        ' the current culture. Forcing en-US makes the decimal separator a period. The caller's
        ' culture is restored in Finally.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim run_name As String
        Dim para As String
        Dim value As String
        Dim wind_flag As String

        Dim row_count As Integer
        Dim excel_app As Excel.Application
        Dim excel_book As Excel.Workbook
        Dim excel_sheet As Excel.Worksheet

        ' Excel is started before the Try, so the Finally block can always quit it, even when
        ' opening the workbook fails.
        excel_app = CreateObject("Excel.Application")
        Try
            excel_app.Visible = False
            excel_book = excel_app.Workbooks.Open(excel_go)
            excel_sheet = excel_book.Sheets("DLC24c")

            'read the whole PJ
            pj_text = System.IO.File.ReadAllText(pj_go)

            'trim
            pj_go_IN = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            pj_text_IN = System.IO.File.ReadAllText(pj_go_IN)

            'define items
            'CALCULATION
            para = "CALCULATION"
            value = "10"
            process_replace_para(pj_text, para, value, 1)

            'CALCN
            para = "CALCN"
            value = "10"
            process_replace_para(pj_text_IN, para, value, 1)

            ' These edits go into both texts before the templates are copied, so every run shares
            ' them.
            wind_flag = 3
            process_wind_model(pj_text, wind_flag)
            process_wind_model_in(pj_text_IN, wind_flag)

            process_statemachinetime(pj_text)
            process_statemachinetime(pj_text_IN)



            'start from row 11
            row_count = 11
            run_name = "run_name"

            ' These copies hold the shared settings. Each row starts from them, so one row's
            ' values never carry over into the next.
            Dim pj_tex As String
            Dim pj_text_INx As String
            pj_tex = pj_text
            pj_text_INx = pj_text_IN

            ' run_name starts non-empty so the loop is entered. The loop ends at the first row
            ' whose column 3 cell is empty.
            Do While run_name <> ""
                run_name = excel_book.Sheets("DLC24c").cells(row_count, 3).value

                pj_text = pj_tex
                pj_text_IN = pj_text_INx


                If run_name <> "" Then
                    'UBAR
                    para = "UBAR"
                    value = excel_book.Sheets("DLC24c").cells(row_count, 4).value
                    ' The fourth argument is the position of the section header in the current
                    ' text, which ties the parameter to its section. It is recomputed for each
                    ' text because the two files differ.
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART WINDSEL"))

                    'TI %
                    para = "TI"
                    ' The sheet holds percentages, and the division turns them into fractions. For
                    ' example, 16 becomes 0.16.
                    value = excel_book.Sheets("DLC24c").cells(row_count, 6).value / 100
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART WINDSEL"))

                    'TI_V %
                    para = "TI_V"
                    value = excel_book.Sheets("DLC24c").cells(row_count, 7).value / 100
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART WINDSEL"))

                    'TI_W %
                    para = "TI_W"
                    value = excel_book.Sheets("DLC24c").cells(row_count, 8).value / 100
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART WINDSEL"))

                    'FLINC
                    para = "FLINC"
                    ' The sheet value is multiplied by a fixed factor before it is written. Column
                    ' 10 for WDIR and column 13 for the shear direction use the same factor.
                    value = excel_book.Sheets("DLC24c").cells(row_count, 9).value * 0.01745327777777778
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART WINDSEL"))

                    'WDIR
                    para = "WDIR"
                    value = excel_book.Sheets("DLC24c").cells(row_count, 10).value * 0.01745327777777778
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART WINDSEL"))

                    'WINDF
                    para = "WINDF"
                    ' The wind file path is built from wind_go, a fixed subfolder, the UBAR cell
                    ' as a folder and the column 11 name. For example, wind_go "D:\w" with cells
                    ' 12 and "s1" gives "D:\w\DLC13(21_22_24_51)\12\s1.wnd".
                    value = wind_go + "\DLC13(21_22_24_51)\" & excel_book.Sheets("DLC24c").cells(row_count, 4).value & "\" & excel_book.Sheets("DLC24c").cells(row_count, 11).value & ".wnd"
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDSEL"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART WINDSEL"))


                    'WSHEAR
                    para = "WSHEAR"
                    value = excel_book.Sheets("DLC24c").cells(row_count, 12).value
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART WINDV"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART WINDV"))

                    'WSHDIR
                    value = excel_book.Sheets("DLC24c").cells(row_count, 13).value * 0.01745327777777778
                    process_azimuth_initial(pj_text, value)
                    process_azimuth_initial_in(pj_text_IN, value)

                    'OUTSTR
                    para = "OUTSTR"
                    value = excel_book.Sheets("DLC24c").cells(row_count, 14).value
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART SIMCON"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART SIMCON"))


                    'ENDT
                    para = "ENDT"
                    value = excel_book.Sheets("DLC24c").cells(row_count, 15).value
                    process_replace_para(pj_text, para, value, pj_text.IndexOf("MSTART SIMCON"))
                    process_replace_para(pj_text_IN, para, value, pj_text_IN.IndexOf("MSTART SIMCON"))


                    'write pj to predefined folder, PATH, RUNNAME
                    process_replace_para(pj_text_IN, "PATH", out_go & "\run\DLC24c\" & run_name, 1)
                    process_replace_para(pj_text_IN, "RUNNAME", run_name, 1)

                    ' CreateDirectory also creates any missing parent folders and does nothing if
                    ' the folder already exists. Rerunning therefore overwrites both files.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC24c\" & run_name)
                    System.IO.File.WriteAllText(out_go + "\run\DLC24c\" & run_name & "\" & run_name & ".$PJ", pj_text)
                    System.IO.File.WriteAllText(out_go + "\run\DLC24c\" & run_name & "\dtbladed.IN", pj_text_IN)

                End If
                row_count = row_count + 1

            Loop

        Finally
            ' Disabling alerts lets Quit close the unsaved workbook without showing a prompt on
            ' the hidden instance.
            excel_app.DisplayAlerts = False
            excel_app.Quit()
            ' The COM reference is released and a collection is forced so the Excel process can
            ' exit after the run.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = cultureInfo
        End Try
    End Sub

End Module
