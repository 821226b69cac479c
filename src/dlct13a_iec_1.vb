''' <summary>
''' Produces one project file per load-case row of the "DLCT13a" worksheet, using a template project
''' text. The template is read once, then a CALCULATION value and a wind model are applied to it. A
''' loop walks the sheet from row 11 and, for each named run, passes the project text with that
''' row's values to helpers that rewrite parameters in the WINDSEL, WINDV and SIMCON sections and
''' the initial azimuth. Each result is written to its own run folder. Excel is shut down and the
''' thread culture restored in a Finally block, even when a step throws.
''' </summary>
Module dlct13a_iec_1
    Sub process_dlct13a_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        ' Set number format regional to US
        Dim oldCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers computed below become strings under the current culture, so en-US keeps a "."
        ' decimal separator whatever the machine's regional settings.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim pj, run_name, para_to_replace, para_value, wind_model As String
        Dim cl As Integer

        'open excel file
        Dim xlApp As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet
        Try
            xlApp.Visible = False
            xlBook = xlApp.Workbooks.Open(excel_go)
            xlSheet = xlBook.Sheets("DLCT13a")

            ' call pj
            pj = IO.File.ReadAllText(pj_go)

            ' process the "CALCULATION" card
            para_to_replace = "CALCULATION"
            para_value = "14"
            ' Set once before the loop, so it applies to every run written.
            Call process_replace_para(pj, para_to_replace, para_value, 1)

            'process the "wind field definition"
            wind_model = 4
            ' The Integer 4 is implicitly converted to the string "4" when assigned to wind_model.
            Call process_wind_model(pj, wind_model)

            ' process the "WINDSEL" 
            cl = 11
            run_name = "run_name"
            ' run_name starts as a non-empty placeholder so the loop runs at least once. It stops
            ' after the first row whose column C is empty: with names in rows 11 to 13, three
            ' files are written and row 14 ends the loop.
            Do While (run_name <> "")
                run_name = xlBook.Sheets("DLCT13a").cells(cl, 3).value
                If (run_name <> "") Then
                    para_to_replace = "WSSTRT"
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 4).value
                    ' The section start is searched again on every call, so a position taken from
                    ' text changed by an earlier replacement is never reused.
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART WINDSEL"))

                    para_to_replace = "DIRAMP"
                    ' The cell value is multiplied by the same factor used for FLINC, DIRSTRT and
                    ' the initial azimuth, and the product is turned into text with the en-US
                    ' format.
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 8).value * 0.01745327777777778
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART WINDSEL"))

                    para_to_replace = "DIRTYPE"
                    para_value = "H"
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART WINDSEL"))

                    para_to_replace = "DIRTIMEP"
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 10).value
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART WINDSEL"))

                    para_to_replace = "DIRSTIME"
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 11).value
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART WINDSEL"))

                    para_to_replace = "FLINC"
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 12).value * 0.01745327777777778
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART WINDSEL"))

                    para_to_replace = "DIRSTRT"
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 13).value * 0.01745327777777778
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART WINDSEL"))

                    para_to_replace = "WSHEAR"
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 14).value
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART WINDV"))

                    ' process azimute initial 
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 15).value * 0.01745327777777778
                    Call process_azimuth_initial(pj, para_value)

                    para_to_replace = "OUTSTR"
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 16).value
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART SIMCON"))

                    para_to_replace = "ENDT"
                    para_value = xlBook.Sheets("DLCT13a").cells(cl, 17).value
                    Call process_replace_para(pj, para_to_replace, para_value, pj.IndexOf("MSTART SIMCON"))

                    ' export the .$PJ file
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLCT13a\" & run_name)
                    ' Run "A1" under out_go "C:\o" is written to C:\o\run\DLCT13a\A1\A1.$PJ, and
                    ' CreateDirectory has already created any missing folders.
                    System.IO.File.WriteAllText(out_go & "\run\DLCT13a\" & run_name & "\" & run_name & ".$PJ", pj)
                End If
                cl += 1
            Loop

        Finally
            'release the excel file
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            xlApp = Nothing
            xlBook = Nothing
            xlSheet = Nothing
            ' A forced collection frees the COM wrappers so the Excel process can exit.
            GC.Collect()

            ' Release number format regional to defaults
            System.Threading.Thread.CurrentThread.CurrentCulture = oldCI
        End Try
    End Sub
End Module
