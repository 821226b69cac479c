' Builds one project file per row of the DLC41 sheet of an Excel workbook, starting from a
' template project file. The template text is read once, given fixed calculation, wind, wave,
' current and tide settings through dlc_p helpers, then edited for each row and written to that
' row's own folder. The same string is edited row after row, so any setting a row does not
' overwrite keeps the previous row's value. Excel is quit and the thread culture restored in the
' Finally block, whether or not the loop completes.
Imports Microsoft.Office.Interop

Module dlc41_iec_3_swt

    Public Sub process_dlc41_iec_3_swt(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)

        'set to local dependent switch
        Dim OriginalCultureInfo As System.Globalization.CultureInfo
        ' The caller's culture is saved so the Finally block can restore it. Under en-US, numbers
        ' converted to text for the project file use a period as the decimal separator.
        OriginalCultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = _
          New System.Globalization.CultureInfo("en-US")


        'prepare
        Dim run_name, pj_string As String
        Dim parameter_string, parameter_new As String
        Dim parameter As String

        Dim i_excel As Excel.Application = CreateObject("Excel.Application")
        Dim i_book As Excel.Workbook
        Dim i_sheet As Excel.Worksheet
        Try
            i_excel.Visible = False
            ' If the workbook or the DLC41 sheet cannot be opened, the call throws and the Finally
            ' cleanup still runs.
            i_book = i_excel.Workbooks.Open(excel_go)
            i_sheet = i_book.Sheets("DLC41")

            pj_string = IO.File.ReadAllText(pj_go)

            parameter_string = pj_string
            parameter = "CALCULATION"
            parameter_new = "10"
            ' This first replacement passes position 1, while the per-row calls below pass the
            ' index of a section marker.
            dlc_p.process_replace_para(parameter_string, parameter, parameter_new, 1)

            Dim wind_model As String = 1
            dlc_p.process_wind_model(parameter_string, wind_model)

            dlc_p.process_wave_model(parameter_string, 0)

            dlc_p.process_current_model(parameter_string)
            dlc_p.process_tide_model(parameter_string)


            'load run name

            'setup test count, for loop
            Dim k As Integer = 15
            ' The seed value is non-empty so the loop body runs at least once. Rows are read from
            ' 15 and stop at the first row whose column 3 is empty, because an empty cell reads as
            ' Nothing, which equals "" in VB.
            run_name = "run_name"
            Do Until run_name = ""
                run_name = i_book.Sheets("DLC41").cells(k, 3).value
                If Not run_name = "" Then
                    parameter = "USPD"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 4).value
                    ' The marker is searched for again on each call, so the index reflects edits
                    ' made by earlier replacements. IndexOf gives -1 when the marker is absent.
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART WINDSEL"))

                    parameter = "FLINC"
                    ' The cell value is scaled by a fixed factor before it becomes text; for
                    ' example, 90 becomes about 1.570795.
                    parameter_new = i_book.Sheets("DLC41").cells(k, 5).value * 0.01745327777777778
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART WINDSEL"))

                    parameter = "WSHEAR"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 6).value
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART WINDV"))

                    parameter = "IDUM"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 7).value
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART WAVE"))

                    parameter = "HS"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 8).value
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART WAVE"))

                    parameter = "TP"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 9).value
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART WAVE"))

                    parameter = "GAMMA"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 10).value
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART WAVE"))

                    parameter = "TIDE"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 11).value
                    ' TIDE goes through its own helper, which takes no section index.
                    dlc_p.process_tide_update(parameter_string, parameter, parameter_new)

                    parameter = "WDIR"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 13).value * 0.01745327777777778
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART WINDSEL"))

                    parameter = "MUW"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 14).value * 0.01745327777777778
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART WAVE"))

                    parameter = "OUTSTR"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 15).value
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART SIMCON"))

                    parameter = "TIMER1::Threshold"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 16).value
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("Subcomponent parameters"))

                    parameter = "TIMER1::Output"
                    ' This value is constant and is written the same for every row.
                    parameter_new = "StopCommand=50"
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("Subcomponent parameters"))

                    parameter = "ENDT"
                    parameter_new = i_book.Sheets("DLC41").cells(k, 17).value
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("MSTART SIMCON"))

                    parameter = "WspSimAvg::Constant"
                    ' Column 4 is read again, so this value always equals the row's USPD.
                    parameter_new = i_book.Sheets("DLC41").cells(k, 4).value
                    dlc_p.process_replace_para(parameter_string, parameter, parameter_new, parameter_string.IndexOf("Subcomponent parameters"))

                    IO.Directory.CreateDirectory(out_go & "\run\DLC41\" & run_name)
                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites. Two rows with the same run name therefore leave only the later
                    ' row's file.
                    IO.File.WriteAllText(out_go & "\run\DLC41\" & run_name & "\" & run_name & ".$PJ", parameter_string)
                End If
                k += 1
            Loop

        Finally
            ' Alerts are turned off so Quit does not stop at a save prompt. The COM reference is
            ' then released and a garbage collection forced.
            i_excel.DisplayAlerts = False
            i_excel.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(i_excel)
            i_excel = Nothing
            i_book = Nothing
            i_sheet = Nothing
            GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = OriginalCultureInfo
        End Try

    End Sub

End Module
