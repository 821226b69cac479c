' Generates one simulation run folder per spreadsheet row for the DLC64 load case. The project
' file and its companion input file are read once, set to calculation type 14 and wind model 3,
' and kept as base texts. Each row of the "DLC64" sheet from row 11 then starts from those base
' texts, replaces wind, turbulence, angle, shear and timing parameters inside named sections, and
' writes both files into out_go\run\DLC64\<run name>. Excel is driven through COM, and the thread
' culture is forced to en-US for the whole run; the Finally block quits Excel and restores the
' culture.
Imports Microsoft.Office.Interop

Module dlc64_iec_1
    Public Sub process_dlc64_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim row As Integer
        Dim run_name As String

        Dim name1 As String
        Dim info1 As String

        Dim PJ_content As String
        Dim INPUT_content As String
        Dim PJ_C As String
        Dim INPUT_C As String

        Dim wind As String


        Dim currentCulture As System.Globalization.CultureInfo
        currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' The caller's culture is saved first so Finally can put it back; en-US makes CStr of the
        ' computed doubles use a dot as the decimal separator.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        'define
        Dim objExcel As Excel.Application = CreateObject("Excel.Application")
        ' Finally still quits Excel and restores the culture if opening the workbook, reading the
        ' files or writing a run fails.
        Try
            objExcel.Visible = False
            Dim objBook As Excel.Workbook
            objBook = objExcel.Workbooks.Open(excel_go)
            Dim objSheet As Excel.Worksheet
            objSheet = objBook.Sheets("DLC64")

            'define and start read the pj file and save
            PJ_content = IO.File.ReadAllText(pj_go)
            PJ_C = PJ_content

            'define read the input file and save
            Dim in_go As String
            ' The last three characters of the project path are swapped for "IN", so
            ' "C:\a\job.$PJ" becomes "C:\a\job.IN"; this relies on a three-character extension.
            in_go = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            INPUT_content = IO.File.ReadAllText(in_go)
            INPUT_C = INPUT_content

            '1 above iec choose
            name1 = "CALCULATION"
            info1 = "14"
            process_replace_para(PJ_C, name1, info1, 1)
            name1 = "CALCN"
            info1 = "14"
            process_replace_para(INPUT_C, name1, info1, 1)

            'define wind model
            wind = 3

            'define wind model
            process_wind_model(PJ_C, wind)
            process_wind_model_in(INPUT_C, wind)

            'reget PJ info
            PJ_content = PJ_C
            ' These texts become the template, so edits made for one row never carry into the
            ' next.
            INPUT_content = INPUT_C

            'define run name
            row = 11
            run_name = "run_name"
            ' run_name starts non-empty only so the loop is entered. The loop ends at the first
            ' row whose column 3 is empty, and the If below skips that row.
            While (run_name <> "")
                run_name = CStr(objBook.Sheets("DLC64").cells(row, 3).value)
                PJ_C = PJ_content
                INPUT_C = INPUT_content
                If (run_name <> "") Then
                    'here can change if no condition needed
                    If 1 Then
                        'start process
                        name1 = "UBAR"
                        info1 = CStr(objBook.Sheets("DLC64").cells(row, 4).value)
                        ' Each search starts at the position of a section header, which aims the
                        ' replacement at the parameter inside that section; IndexOf gives -1 if
                        ' the header is absent.
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART WINDSEL"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART WINDSEL"))

                        name1 = "TI"
                        ' Columns 6 to 8 hold percentages, so a cell value of 16 is written as
                        ' 0.16.
                        info1 = CStr((objBook.Sheets("DLC64").cells(row, 6).value) / 100)
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART WINDSEL"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART WINDSEL"))

                        name1 = "TI_V"
                        info1 = CStr((objBook.Sheets("DLC64").cells(row, 7).value) / 100)
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART WINDSEL"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART WINDSEL"))

                        name1 = "TI_W"
                        info1 = CStr((objBook.Sheets("DLC64").cells(row, 8).value) / 100)
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART WINDSEL"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART WINDSEL"))

                        name1 = "FLINC"
                        ' Columns 9 and 10 are degrees converted to radians with a factor of about
                        ' pi/180; 8 degrees becomes about 0.1396.
                        info1 = CStr((objBook.Sheets("DLC64").cells(row, 9).value) * 0.01745327777777778)
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART WINDSEL"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART WINDSEL"))

                        name1 = "WDIR"
                        info1 = CStr((objBook.Sheets("DLC64").cells(row, 10).value) * 0.01745327777777778)
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART WINDSEL"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART WINDSEL"))

                        name1 = "WINDF"
                        ' The path is built from the wind folder, the column 4 value also written
                        ' as UBAR, and the column 11 file name plus ".wnd".
                        info1 = wind_go & "\DLC64\" & objBook.Sheets("DLC64").cells(row, 4).value & "\" & objBook.Sheets("DLC64").cells(row, 11).value & ".wnd"
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART WINDSEL"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART WINDSEL"))

                        name1 = "WSHEAR"
                        info1 = CStr(objBook.Sheets("DLC64").cells(row, 12).value)
                        ' WSHEAR is looked up from the WINDV section, and OUTSTR and ENDT from the
                        ' SIMCON section.
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART WINDV"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART WINDV"))

                        name1 = "OUTSTR"
                        info1 = CStr(objBook.Sheets("DLC64").cells(row, 13).value)
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART SIMCON"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART SIMCON"))

                        name1 = "ENDT"
                        info1 = CStr(objBook.Sheets("DLC64").cells(row, 14).value)
                        process_replace_para(PJ_C, name1, info1, PJ_C.IndexOf("MSTART SIMCON"))
                        process_replace_para(INPUT_C, name1, info1, INPUT_C.IndexOf("MSTART SIMCON"))

                        'change processed path for bladed
                        ' Only the input file gets the run folder path and run name.
                        process_replace_para(INPUT_C, "PATH", out_go & "\run\DLC64\" & run_name, 1)

                        process_replace_para(INPUT_C, "RUNNAME", run_name, 1)
                        ' The folder must exist before the two writes below; CreateDirectory also
                        ' creates missing parent folders and does nothing if the folder already
                        ' exists.
                        System.IO.Directory.CreateDirectory(out_go & "\run\DLC64\" & run_name)

                        'write file
                        System.IO.File.WriteAllText(out_go & "\run\DLC64\" & run_name & "\" & run_name & ".$PJ", PJ_C)
                        ' The project file is named after the run, but the input file is always
                        ' dtbladed.IN; WriteAllText overwrites files left from an earlier run.
                        System.IO.File.WriteAllText(out_go & "\run\DLC64\" & run_name & "\dtbladed.IN", INPUT_C)

                    End If

                End If
                row = row + 1
            End While

        Finally
            'close excel
            objExcel.DisplayAlerts = False
            ' With alerts off, Quit closes without prompting about the still-open workbook.
            objExcel.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
            ' Forcing a collection lets the runtime release the remaining COM references to the
            ' workbook and sheet.
            System.GC.Collect()

            'change back
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
        End Try

    End Sub
End Module
