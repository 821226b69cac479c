' Generates one project file per spreadsheet row from a single template. The template text is read
' from pj_go, and its CALCULATION value and wind model are set once. Then each row of sheet
' "DLCT13b", starting at row 11, supplies values that are replaced into that same text. The result
' is written to out_go\run\DLCT13b\<run_name>\<run_name>.$PJ. Excel is quit and the thread culture
' restored in Finally, even when a step throws.
Imports Microsoft.Office.Interop
Imports System.Threading
Imports System.IO
Imports System.Globalization
Imports System.Runtime.InteropServices
Module dlct13b_iec_1
    Public Sub process_dlct13b_iec_1(pj_go As String, excel_go As String, out_go As String)
        'Load desired culture'
        Dim prev_culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' en-US makes numbers converted to strings use a period as the decimal separator, whatever
        ' the machine locale is.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        Dim run_name, para_t, para_c, para_f, wind_model As String
        Dim para_n As Integer

        Dim app As Excel.Application = CreateObject("Excel.Application")
        Dim wb As Excel.Workbook
        Dim sheet As Excel.Worksheet
        Try
            app.Visible = False

            wb = app.Workbooks.Open(excel_go)
            sheet = wb.Sheets("DLCT13b")
            ' Every row's replacements are applied to this one string in turn, so each output
            ' reflects edits from earlier rows plus the current row.
            para_t = System.IO.File.ReadAllText(pj_go)

            para_c = "CALCULATION"
            para_f = "14"
            Call process_replace_para(para_t, para_c, para_f, 1)

            wind_model = 4
            Call process_wind_model(para_t, wind_model)

            para_n = 11
            ' This non-empty placeholder lets the loop body run at least once.
            run_name = "run_name"

            Do While run_name <> ""
                ' The loop ends after the first row whose column 3 is empty; that row is read but
                ' no file is written for it.
                run_name = wb.Sheets("DLCT13b").cells(para_n, 3).value
                If run_name <> "" Then

                    para_c = "WSSTRT"
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 4).value
                    ' The section marker's index is recomputed from the current text before each
                    ' call, because earlier replacements can change the text's length.
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART WINDSEL"))

                    para_c = "DIRAMP"
                    ' The cell value is multiplied by a fixed factor before being stored as text;
                    ' for example, 30 becomes 0.5235983333333334.
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 8).value * 0.01745327777777778
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART WINDSEL"))

                    para_c = "DIRTYPE"
                    para_f = "H"
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART WINDSEL"))

                    para_c = "DIRTIMEP"
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 10).value
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART WINDSEL"))

                    para_c = "DIRSTIME"
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 11).value
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART WINDSEL"))

                    para_c = "FLINC"
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 12).value * 0.01745327777777778
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART WINDSEL"))

                    para_c = "DIRSTRT"
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 13).value * 0.01745327777777778
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART WINDSEL"))

                    para_c = "WSHEAR"
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 14).value
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART WINDV"))

                    para_f = wb.Sheets("DLCT13b").cells(para_n, 15).value * 0.01745327777777778
                    Call process_azimuth_initial(para_t, para_f)

                    ' The scaled value gets ", 0, 0" appended, so a cell value of 30 yields
                    ' "0.5235983333333334, 0, 0".
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 16).value * 0.01745327777777778 & ", 0, 0"
                    Call process_pitch_seizure(para_t, para_f)

                    para_c = "OUTSTR"
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 17).value
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART SIMCON"))

                    para_c = "ENDT"
                    para_f = wb.Sheets("DLCT13b").cells(para_n, 18).value
                    Call process_replace_para(para_t, para_c, para_f, para_t.IndexOf("MSTART SIMCON"))

                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites a file of the same name.
                    Directory.CreateDirectory(out_go & "\run\DLCT13b\" & run_name)
                    File.WriteAllText(out_go & "\run\DLCT13b\" & run_name & "\" & run_name & ".$PJ", para_t)
                End If
                para_n += 1
            Loop

        Finally
            'Releasing Excel'
            app.DisplayAlerts = False
            app.Quit()
            Marshal.ReleaseComObject(app)

            app = Nothing
            wb = Nothing
            sheet = Nothing
            GC.Collect()

            'Reset Culture'
            Thread.CurrentThread.CurrentCulture = prev_culture
        End Try
    End Sub
End Module
