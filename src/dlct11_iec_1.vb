''' <summary>
''' Builds one project file per load-case row of the "DLCT11" sheet of an Excel workbook, using a
''' template project file as the base. The template text is read once, and its CALCULATION value and
''' wind model are set before any row is read. From row 11 on, each row's values are written into
''' named parameters inside marked sections of that text. The result is saved under the output
''' folder, named after the row's run name. Excel is started hidden and is always shut down, and the
''' thread culture is always put back, even when an error occurs.
''' </summary>
Module dlct11_iec_1
    Sub process_dlct11_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)


        Dim c_old As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture


        ' A fixed en-US culture makes numbers that are turned into text, such as 0.12, use a dot
        ' as the decimal separator whatever the machine's settings are.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim para_name As String, my_str As String
        Dim wind_model As String, para_value As String
        Dim run_name As String

        ' open Excel
        Dim xlapp As Microsoft.Office.Interop.Excel.Application
        xlapp = CreateObject("Excel.Application")
        Dim book As Microsoft.Office.Interop.Excel.Workbook
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet
        Try
            xlapp.Visible = False
            book = xlapp.Workbooks.Open(excel_go)
            sheet = book.Sheets("DLCT11")

            'open pj
            my_str = System.IO.File.ReadAllText(pj_go)


            para_name = "CALCULATION"
            para_value = "14"
            process_replace_para(my_str, para_name, para_value, 1)


            'wind model
            wind_model = 3
            process_wind_model(my_str, wind_model)

            ' Load-case rows start at row 11; column 3 holds the run name.
            Dim k As Integer = 11

            ' This non-empty value is only there so the loop runs once; the real name is read at
            ' the top of the loop.
            run_name = "run_name"

            While run_name <> ""


                ' The first row whose run name is empty ends the loop after that pass, so any rows
                ' below a blank row are never read.
                run_name = book.Sheets("DLCT11").cells(k, 3).value


                If run_name <> "" Then


                    para_name = "UBAR"
                    para_value = book.Sheets("DLCT11").cells(k, 4).value
                    ' The position of the section marker is passed so each name is searched from
                    ' that point; if the marker is missing, IndexOf gives -1.
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART WINDSEL"))


                    para_name = "TI"
                    ' Percentages are turned into fractions: a cell value of 12 becomes 0.12.
                    para_value = book.Sheets("DLCT11").cells(k, 6).value / 100
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = book.Sheets("DLCT11").cells(k, 7).value / 100
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = book.Sheets("DLCT11").cells(k, 8).value / 100
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART WINDSEL"))


                    para_name = "FLINC"
                    ' The angle cell is multiplied by this constant, so 10 becomes
                    ' 0.1745327777777778.
                    para_value = book.Sheets("DLCT11").cells(k, 9).value * 0.01745327777777778
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = book.Sheets("DLCT11").cells(k, 10).value * 0.01745327777777778
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART WINDSEL"))

                    para_name = "WINDF"
                    ' With wind_go "W", column 4 "8" and column 11 "s1", this gives
                    ' "W\DLCT\8\s1.wnd".
                    para_value = wind_go & "\DLCT\" & book.Sheets("DLCT11").cells(k, 4).value & "\" & book.Sheets("DLCT11").cells(k, 11).value & ".wnd"
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = book.Sheets("DLCT11").cells(k, 12).value
                    ' WSHEAR is looked up from the WINDV section, and OUTSTR and ENDT from the
                    ' SIMCON section, not from WINDSEL.
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART WINDV"))

                    para_name = "OUTSTR"
                    para_value = book.Sheets("DLCT11").cells(k, 13).value
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART SIMCON"))


                    para_name = "ENDT"
                    para_value = book.Sheets("DLCT11").cells(k, 14).value
                    process_replace_para(my_str, para_name, para_value, my_str.IndexOf("MSTART SIMCON"))


                    ' CreateDirectory does nothing if the folder already exists, so runs can be
                    ' generated again.
                    IO.Directory.CreateDirectory(out_go & "\run\DLCT11\" & run_name)



                    ' WriteAllText replaces any file of the same name that was left by an earlier
                    ' run.
                    System.IO.File.WriteAllText(out_go & "\run\DLCT11\" & run_name & "\" & run_name & ".$PJ", my_str)
                End If

                k = k + 1

            End While

        Finally
            ' With alerts turned off, Quit does not stop to ask about the open workbook.
            xlapp.DisplayAlerts = False
            xlapp.Quit()

            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
            xlapp = Nothing
            book = Nothing
            sheet = Nothing

            GC.Collect()

            ' The caller's culture is put back here so the en-US setting does not leak out, even
            ' after an exception.
            System.Threading.Thread.CurrentThread.CurrentCulture = c_old
        End Try

    End Sub
End Module
