' Generates simulation input files for each row of the "DLC13" worksheet in an Excel workbook. A
' project file and its companion .IN file are read, fixed settings are applied once through the
' process_* helpers, and the results become base texts. For each row, both base texts are restored
' and per-row wind, turbulence, shear and output values are substituted after specific "MSTART"
' section markers, and then written to that row's own directory under out_go. The thread culture
' is en-US while this runs, and the Finally block restores it and shuts Excel down.
Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Math
Imports System.IO
Imports System.Threading

Module dlc13_iec_1
    Sub process_dlc13_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        'set language to english
        Dim pj_text As String
        Dim in_text As String
        Dim pj_file As String
        Dim in_file As String
        Dim in_data As String
        Dim culture_info As Globalization.CultureInfo
        ' The original culture is saved so the Finally block can restore it; en-US makes the
        ' number-to-text conversions below use a period as the decimal separator.
        culture_info = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        ' Excel is created before the Try, so the Finally cleanup only runs once an instance
        ' exists.
        Dim objExcel As Excel.Application = CreateObject("Excel.Application")
        Try
            Dim objWorkbook As Excel.Workbook
            Dim objWorksheet As Excel.Worksheet

            Dim row_count As Integer

            objExcel.Visible = False

            objWorkbook = objExcel.Workbooks.Open(excel_go)

            objWorksheet = objWorkbook.Sheets("DLC13")

            pj_text = File.ReadAllText(pj_go)
            pj_file = pj_text

            ' The last three characters of the project path are replaced with "IN", e.g.
            ' "C:\a\model.$PJ" becomes "C:\a\model.IN".
            in_file = pj_go.Substring(0, Len(pj_go) - 3) + "IN"

            in_text = File.ReadAllText(in_file)
            in_data = in_text

            Dim this_para As String
            Dim this_pow As String
            Dim wind_model As String

            Dim run_name As String
            Dim windf_path As String

            this_para = "CALCULATION"
            this_pow = "10"
            process_replace_para(pj_file, this_para, this_pow, 1)

            this_para = "CALCN"
            this_pow = "10"
            process_replace_para(in_data, this_para, this_pow, 1)

            'wind model
            wind_model = 3

            process_wind_model(pj_file, wind_model)
            process_wind_model_in(in_data, wind_model)

            process_statemachinetime(pj_file)
            process_statemachinetime(in_data)

            process_n4_off(pj_file)
            process_n4_off_in(in_data)
            pj_text = pj_file
            in_text = in_data
            ' Data rows begin at row 11. The loop stops at the first empty run name in column 3,
            ' so rows after a blank one are ignored. The seed value only lets the loop start.
            row_count = 11
            run_name = "run_name"

            Do While run_name <> ""

                ' An empty cell yields Nothing, which VB's string comparison treats as equal to
                ' "", ending the loop.
                run_name = objWorkbook.Sheets("DLC13").cells(row_count, 3).value

                pj_file = pj_text
                in_data = in_text

                If run_name <> "" Then

                    'UBAR
                    this_para = "UBAR"
                    this_pow = objWorkbook.Sheets("DLC13").cells(row_count, 4).value
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART WINDSEL"))


                    'Turb Int
                    this_para = "TI"
                    ' Turbulence intensities are stored as percentages, e.g. 16 becomes 0.16.
                    this_pow = objWorkbook.Sheets("DLC13").cells(row_count, 6).value / 100
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART WINDSEL"))


                    this_para = "TI_V"
                    this_pow = objWorkbook.Sheets("DLC13").cells(row_count, 7).value / 100
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART WINDSEL"))

                    this_para = "TI_W"
                    this_pow = objWorkbook.Sheets("DLC13").cells(row_count, 8).value / 100
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART WINDSEL"))

                    'FLINC
                    this_para = "FLINC"
                    ' Degrees are converted to radians, e.g. 8 × 3.14159 / 180 ≈ 0.139626.
                    this_pow = objWorkbook.Sheets("DLC13").cells(row_count, 9).value * (3.14159 / 180)
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART WINDSEL"))

                    'mean_wind_dree (WDIR)
                    this_para = "WDIR"
                    this_pow = objWorkbook.Sheets("DLC13").cells(row_count, 10).value * (3.14159 / 180)
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART WINDSEL"))

                    'WNDF full
                    this_para = "WINDF"
                    ' The path is built from the wind-speed value (column 4) as the subfolder and
                    ' the column 11 value as the file name, e.g.
                    ' wind_go\DLC12(91_95)\10\seed1.wnd.
                    windf_path = wind_go + "\DLC12(91_95)\"
                    this_pow = windf_path & objWorkbook.Sheets("DLC13").cells(row_count, 4).value & "\" & objWorkbook.Sheets("DLC13").cells(row_count, 11).value & ".wnd"
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART WINDSEL"))


                    'shear_coe  
                    this_para = "WSHEAR"
                    this_pow = objWorkbook.Sheets("DLC13").cells(row_count, 12).value
                    ' Shear is searched from the "MSTART WINDV" section instead of "MSTART
                    ' WINDSEL".
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART WINDV"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART WINDV"))



                    this_para = "OUTSTR"
                    this_pow = objWorkbook.Sheets("DLC13").cells(row_count, 13).value
                    ' The output and end-time values are searched from the "MSTART SIMCON"
                    ' section.
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART SIMCON"))


                    this_para = "ENDT"
                    this_pow = objWorkbook.Sheets("DLC13").cells(row_count, 14).value
                    process_replace_para(pj_file, this_para, this_pow, pj_file.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_data, this_para, this_pow, in_data.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are changed only in the .IN text. The run folder is
                    ' out_go\run\DLC13_ followed by the value of cell (7,9) and the run name.
                    process_replace_para(in_data, "PATH", out_go + "\run\DLC13_" & (objWorkbook.Sheets("DLC13").cells(7, 9).value) & "\" & run_name, 1)
                    process_replace_para(in_data, "RUNNAME", run_name, 1)

                    ' CreateDirectory does nothing if the folder exists, and WriteAllText
                    ' overwrites files, so rerunning replaces earlier output.
                    Directory.CreateDirectory(out_go + "\run\DLC13_" & (objWorkbook.Sheets("DLC13").cells(7, 9).value) & "\" & run_name)
                    File.WriteAllText(out_go + "\run\DLC13_" & (objWorkbook.Sheets("DLC13").cells(7, 9).value) & "\" & run_name & "\" & run_name & ".$PJ", pj_file)
                    File.WriteAllText(out_go + "\run\DLC13_" & (objWorkbook.Sheets("DLC13").cells(7, 9).value) & "\" & run_name & "\" & "dtbladed.IN", in_data)

                End If

                row_count = row_count + 1

            Loop

        Finally
            ' Alerts are turned off so Quit does not stop on a save prompt for the open workbook.
            objExcel.DisplayAlerts = False
            objExcel.Quit()
            ' The COM reference is released and a collection is forced so the Excel process can
            ' exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
            GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = culture_info
        End Try
    End Sub

End Module
