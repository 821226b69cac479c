' Builds one pair of simulation input files per row of the "DLC11" sheet in an Excel workbook. It
' reads a project file and its companion ".IN" file once and runs shared edits on both: a
' calculation code, wind model 3 and the n4 helpers. The edited texts become templates. Each
' non-empty row from row 11 down then gets fresh copies of the templates. Parameter values from
' the row are written into sections located by their "MSTART" headers, and the pair is saved under
' out_go\run\DLC11\<run name>. Excel is quit and the thread culture is restored in the Finally
' block, even if a row fails.
Imports Microsoft.Office.Interop

Module dlc11_iec_1

    ''' <summary>
    ''' iec标准11工况1
    ''' </summary>
    Public Sub process_dlc11_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)

        ' Saves the caller's culture so the Finally block can put it back after the temporary
        ' switch below.
        Dim culture As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

        ' Under en-US, the implicit Double-to-String conversions below (for example the /100 and
        ' angle results) always use "." as the decimal separator, whatever the machine locale is.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim oapp As Excel.Application
        Dim oworkbook As Excel.Workbook
        Dim osheet As Excel.Worksheet

        Dim run_name As String
        Dim wind_file As String
        Dim pj_file As String
        Dim in_file As String
        Dim qpj_file As String
        Dim qin_file As String
        Dim para As String
        Dim value As String
        Dim windmodel As String
        Dim row As Integer


        ' Excel is started outside the Try, so the Finally cleanup runs only once an application
        ' object exists.
        oapp = CreateObject("Excel.Application")
        Try
            oapp.Visible = False
            oworkbook = oapp.Workbooks.Open(excel_go)
            ' Opening the sheet by name throws if the workbook has no "DLC11" sheet; the Finally
            ' block still quits Excel.
            osheet = oworkbook.Sheets("DLC11")

            pj_file = System.IO.File.ReadAllText(pj_go)
            qpj_file = pj_file

            ' Swaps the last three characters of the project path for "IN", so "C:\m\model.$PJ"
            ' becomes "C:\m\model.IN". This assumes a three-character extension, and Substring
            ' throws for a path shorter than three characters.
            in_file = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            qin_file = System.IO.File.ReadAllText(in_file)

            para = "CALCULATION"
            value = "10"
            process_replace_para(qpj_file, para, value, 1)

            para = "CALCN"
            value = "10"
            process_replace_para(qin_file, para, value, 1)

            ' windmodel is a String, so the integer 3 is implicitly converted to "3" before it is
            ' passed on.
            windmodel = 3
            process_wind_model(qpj_file, windmodel)
            process_wind_model_in(qin_file, windmodel)

            process_n4_off(qpj_file)
            process_n4_off_in(qin_file)  ' 关闭容差收敛

            ' Whatever the shared edits left in qpj_file and qin_file becomes the base template
            ' that every row starts from.
            pj_file = qpj_file
            in_file = qin_file

            row = 11
            run_name = "run_name"
            ' run_name is seeded with a non-empty value only to enter the loop. An empty cell in
            ' column 3 reads as Nothing, which VB treats as equal to "", so the first blank row
            ' ends the loop and any rows after it are never read.
            While run_name <> ""
                run_name = oworkbook.Sheets("DLC11").cells(row, 3).value
                ' Each row restarts from the untouched templates, so one row's values never carry
                ' into the next row's files.
                qpj_file = pj_file
                qin_file = in_file
                If run_name <> "" Then
                    para = "UBAR"
                    value = oworkbook.Sheets("DLC11").cells(row, 4).value
                    ' Each search starts at the "MSTART WINDSEL" header, so the parameter is
                    ' matched inside that section and not at an earlier occurrence of the same
                    ' name. The position is looked up separately in each text because the two
                    ' files differ.
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART WINDSEL"))

                    para = "TI"
                    ' The sheet holds turbulence intensities as percentages, so a cell value of 12
                    ' is written as 0.12.
                    value = oworkbook.Sheets("DLC11").cells(row, 6).value / 100
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART WINDSEL"))

                    para = "TI_V"
                    value = oworkbook.Sheets("DLC11").cells(row, 7).value / 100
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART WINDSEL"))

                    para = "TI_W"
                    value = oworkbook.Sheets("DLC11").cells(row, 8).value / 100
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART WINDSEL"))

                    para = "FLINC"
                    ' The cell value is scaled by a fixed factor, so 8 becomes 8 ×
                    ' 0.01745327777777778 = 0.13962622222222224, formatted with "." because of the
                    ' culture set above.
                    value = oworkbook.Sheets("DLC11").cells(row, 9).value * 0.01745327777777778
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART WINDSEL"))

                    para = "WDIR"
                    value = oworkbook.Sheets("DLC11").cells(row, 10).value * 0.01745327777777778
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART WINDSEL"))

                    para = "WINDF"
                    wind_file = wind_go + "\DLC11\"
                    ' The path is built from column 4, the same value used for UBAR, and from
                    ' column 11. With wind_go "D:\wind", 12 and "s1", it becomes
                    ' "D:\wind\DLC11\12\s1.wnd".
                    value = wind_file & oworkbook.Sheets("DLC11").cells(row, 4).value & "\" & oworkbook.Sheets("DLC11").cells(row, 11).value & ".wnd"
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART WINDSEL"))

                    para = "WSHEAR"
                    value = oworkbook.Sheets("DLC11").cells(row, 12).value
                    ' WSHEAR is searched from the "MSTART WINDV" header, unlike the WINDSEL
                    ' parameters above.
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART WINDV"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART WINDV"))

                    para = "OUTSTR"
                    value = oworkbook.Sheets("DLC11").cells(row, 13).value
                    ' OUTSTR and ENDT are taken from columns 13 and 14 and searched from the
                    ' "MSTART SIMCON" header.
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART SIMCON"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART SIMCON"))

                    para = "ENDT"
                    value = oworkbook.Sheets("DLC11").cells(row, 14).value
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART SIMCON"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART SIMCON"))

                    para = "BMFLAP"
                    ' The following output parameters in the "MSTART OUTPUT" section are all set
                    ' to 0 in both files, for every row, regardless of the sheet.
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "BMEDGE"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "SFFLAP"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "SFEDGE"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "BMOUPL"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "BMINPL"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "SFOUPL"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "SFINPL"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "RADIAL"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "PITMOM"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "UNTWIST"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "BL_AERO"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))

                    para = "BL_USER"
                    value = 0
                    process_replace_para(qpj_file, para, value, qpj_file.IndexOf("MSTART OUTPUT"))
                    process_replace_para(qin_file, para, value, qin_file.IndexOf("MSTART OUTPUT"))


                    ' PATH and RUNNAME are written only into the .IN text, searching from position
                    ' 1. PATH matches the folder created below, so each run's files sit in their
                    ' own directory.
                    process_replace_para(qin_file, "PATH", out_go & "\run\DLC11\" & run_name, 1)

                    process_replace_para(qin_file, "RUNNAME", run_name, 1)


                    ' CreateDirectory does nothing if the folder already exists. WriteAllText then
                    ' overwrites earlier files, so rerunning the same run name replaces its
                    ' previous output.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC11\" & run_name)

                    System.IO.File.WriteAllText(out_go & "\run\DLC11\" & run_name & "\" & run_name & ".$PJ", qpj_file)
                    System.IO.File.WriteAllText(out_go & "\run\DLC11\" & run_name & "\dtbladed.IN", qin_file)
                End If


                ' The row advances even after a blank run name, but the loop condition has already
                ' stopped the loop at that point.
                row = row + 1
            End While

        Finally
            ' The workbook is never saved or closed. Turning alerts off lets Quit exit without a
            ' save prompt, and the edits made only to the texts are unaffected.
            oapp.DisplayAlerts = False
            oapp.Quit()
            ' Releasing the COM reference and forcing a collection helps the Excel process exit
            ' once Quit has been called.
            Runtime.InteropServices.Marshal.ReleaseComObject(oapp)
            System.GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Module
