' Generates one pair of simulation input files per spreadsheet row for the DLC42 load case.
' process_dlc42_iec_3 reads a project text file and its companion IN file and applies the
' case-wide settings once through the dlc_p helpers. It then walks the "DLC42" worksheet from row
' 15 downward. For each row, it copies the prepared templates, overwrites named parameters inside
' their MSTART sections with that row's cells, and writes both texts into a folder named after the
' run. Excel is started through COM and is always shut down, and the thread culture is always
' restored, in the Finally block.
Imports System.Threading
Imports Microsoft.Office.Interop.Excel
Imports System.Globalization
Imports System.IO

Module dlc42_iec_3

    ''' <summary>
    ''' pj_go is the path of the project file, and its IN companion is found next to it. excel_go is
    ''' the workbook that must contain a sheet named "DLC42". out_go is the root under which
    ''' run\DLC42\&lt;run name&gt; folders are created.
    ''' </summary>
    Sub process_dlc42_iec_3(ByVal pj_go As String, _
                  ByVal excel_go As String, _
                  ByVal wind_go As String, _
                  ByVal out_go As String)

        ' The caller's culture is saved here so the Finally block can put it back, even when
        ' reading the files or the workbook throws.
        Dim old_culture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' The string conversions below, such as degrees times a Double assigned to para2, format
        ' numbers with the current culture. Forcing en-US keeps a dot as the decimal separator, so
        ' 1.570795 is never written as 1,570795.
        System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")


        '----------------decleration of variable-------------------------
        Dim pj_text As String
        Dim in_go As String
        Dim in_string As String

        Dim pj_full As String
        Dim in_full As String

        Dim iRow As Integer
        '-----------------declaration of excel obj-----------------------------
        Dim excelApp As Microsoft.Office.Interop.Excel.Application = CType(CreateObject("Excel.Application"), Microsoft.Office.Interop.Excel.Application)
        Try
            excelApp.Visible = False
            Dim excelBook As Workbook = excelApp.Workbooks.Open(excel_go)
            ' Only the workbook is kept. The per-row reads below go through
            ' excelBook.Sheets("DLC42") each time rather than through excelSheet.
            Dim excelSheet As Worksheet = CType(excelBook.Sheets("DLC42"), Microsoft.Office.Interop.Excel.Worksheet)


            Dim run_name As String
            Dim para1 As String
            Dim para2 As String
            '----------------------------------------------------------------------    

            pj_text = System.IO.File.ReadAllText(pj_go)
            pj_full = pj_text
            ' Swaps the last three characters of the project path for "IN". For example,
            ' "case.$PJ" becomes "case.IN", so the project path is expected to end in a
            ' three-character extension.
            in_go = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            in_string = System.IO.File.ReadAllText(in_go)
            in_full = in_string

            Dim wind_model As String

            ' Case-wide edits start here. They are applied once to pj_full and in_full before the
            ' row loop, so every run inherits them. The last argument of process_replace_para is
            ' the position the search starts from, and 1 is used for parameters that are not tied
            ' to a section.
            para1 = "CALCULATION"
            para2 = "11"
            Call dlc_p.process_replace_para(pj_full, para1, para2, 1)
            Call dlc_p.process_calculation_type(pj_full, para2)

            ' The IN file names the calculation parameter CALCN, while the project file names it
            ' CALCULATION. Each file is therefore edited with its own key and the same value "11".
            para1 = "CALCN"
            para2 = "11"
            Call dlc_p.process_replace_para(in_full, para1, para2, 1)
            Call dlc_p.process_calculation_type(in_full, para2)

            ' wind_model is a String, so the integer 4 is stored as the text "4" before it is
            ' passed to both wind model helpers.
            wind_model = 4
            Call dlc_p.process_wind_model(pj_full, wind_model)
            Call dlc_p.process_wind_model_in(in_full, wind_model)
            ' Each model helper has a separate _in variant, because the project and IN texts are
            ' edited separately. Both texts must receive the same settings for a run to stay
            ' consistent.
            Call dlc_p.process_wave_model(pj_full, 0)
            Call dlc_p.process_wave_model_in(in_full, 0)
            Call dlc_p.process_current_model(pj_full)
            Call dlc_p.process_current_model_in(in_full)
            Call dlc_p.process_tide_model(pj_full)
            Call dlc_p.process_tide_model_in(in_full)
            Call dlc_p.process_nstop_model(pj_full)
            Call dlc_p.process_nstop_model_in(in_full)

            ' pj_text and in_string now hold the prepared templates that every row starts from.
            pj_text = pj_full
            in_string = in_full

            ' Data rows start at 15, and column 3 holds the run name. The loop ends at the first
            ' row whose run name cell is empty. Rows below a gap are never processed.
            iRow = 15
            run_name = "run_name"
            Do While run_name <> ""
                run_name = excelBook.Sheets("DLC42").cells(iRow, 3).value

                ' Restoring both texts from the templates at the start of every row stops one
                ' row's values from carrying into the next.
                pj_full = pj_text
                in_full = in_string

                ' The run name is applied before the empty check. When the loop reaches its final
                ' empty row, this edit happens but nothing is written, because the If below is
                ' skipped.
                Call dlc_p.process_run_name(pj_full, run_name)
                Call dlc_p.process_run_name(in_full, run_name)

                If run_name <> "" Then

                    '-------------------wind speed model------------------------------
                    para1 = "WSSTRT"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 4).value
                    ' IndexOf on the section marker makes the search start at the MSTART WINDSEL
                    ' block, so a key with the same name elsewhere in the text is not touched. If
                    ' the marker is absent, the start position passed is -1.
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WINDSEL"))

                    para1 = "WSAMP"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 8).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WINDSEL"))

                    ' The wind type is fixed to "X" for every row. The surrounding WINDSEL values
                    ' come from columns 4, 8, 10 and 11.
                    para1 = "WSTYPE"
                    para2 = "X"
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WINDSEL"))

                    para1 = "WSTIMEP"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 10).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WINDSEL"))

                    para1 = "WSSTIME"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 11).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WINDSEL"))

                    '---------------------wind direction-----------------------------------
                    para1 = "FLINC"
                    ' The sheet holds degrees, and multiplying by 3.14159/180 converts them to
                    ' radians. For example, 90 degrees becomes 90 × 0.0174532778 ≈ 1.570795.
                    ' Columns 14, 23, 24, 25 and 26 use the same factor.
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 12).value * (3.14159 / 180)
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WINDSEL"))


                    '-----------------------------------------------------------------------


                    para1 = "WSHEAR"
                    ' Shear is placed in the MSTART WINDV section rather than WINDSEL.
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 13).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WINDV"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WINDV"))

                    ' The initial azimuth is converted to radians and handed to dedicated helpers
                    ' instead of process_replace_para.
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 14).value * (3.14159 / 180)
                    Call dlc_p.process_azimuth_initial(pj_full, para2)
                    Call dlc_p.process_azimuth_initial_in(in_full, para2)

                    '------------------seastate--------------------------------------------

                    para1 = "IDUM"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 15).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WAVE"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WAVE"))

                    para1 = "HS"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 16).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WAVE"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WAVE"))

                    para1 = "TP"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 17).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WAVE"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WAVE"))

                    para1 = "GAMMA"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 18).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WAVE"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WAVE"))

                    '----------------------current model-----------------------------------
                    para1 = "ICURRW"
                    para2 = "1"
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART CURRENT"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART CURRENT"))


                    para1 = "NSVEL"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 19).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART CURRENT"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART CURRENT"))

                    para1 = "NSDEPTH"
                    ' The depth is read from the fixed cell at row 10, column 13, not from iRow,
                    ' so every run shares the same value.
                    para2 = excelBook.Sheets("DLC42").cells(10, 13).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART CURRENT"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART CURRENT"))

                    para1 = "ICURRN"
                    para2 = "1"
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART CURRENT"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART CURRENT"))

                    para1 = "NSCURRN"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 20).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART CURRENT"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART CURRENT"))

                    '-----------------tide model------------------
                    para1 = "TIDE"
                    ' Tide goes through its own update helpers, which take the key name as well as
                    ' the value from column 21.
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 21).value
                    Call dlc_p.process_tide_update(pj_full, para1, para2)
                    Call dlc_p.process_tide_update_in(in_full, para1, para2)

                    '------------------wind direction angle-------------------------------------------------
                    para1 = "DIRSTRT"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 23).value * (3.14159 / 180)
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WINDSEL"))


                    '----------------------wave direction angle-----------------------
                    para1 = "MUW"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 24).value * (3.14159 / 180)
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART WAVE"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART WAVE"))

                    '------------------------------------------------------------------------------

                    '---------------------current direction angle--------------------------------------------
                    para1 = "MUCW"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 25).value * (3.14159 / 180)
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART CURRENT"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART CURRENT"))

                    para1 = "MUCN"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 26).value * (3.14159 / 180)
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART CURRENT"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART CURRENT"))

                    '-------------------------------------------------------------------------------

                    para1 = "OUTSTR"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 27).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART SIMCON"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART SIMCON"))

                    para1 = "T_STOP"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 28).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART SIMCON"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART SIMCON"))

                    para1 = "ENDT"
                    para2 = excelBook.Sheets("DLC42").cells(iRow, 29).value
                    Call dlc_p.process_replace_para(pj_full, para1, para2, pj_full.IndexOf("MSTART SIMCON"))
                    Call dlc_p.process_replace_para(in_full, para1, para2, in_full.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are set only in the IN text. PATH points at the same folder
                    ' the files are written to below, so the run's output lands beside its inputs.
                    Call dlc_p.process_replace_para(in_full, "PATH", out_go & "\run\DLC42\" & run_name, 1)
                    Call dlc_p.process_replace_para(in_full, "RUNNAME", run_name, 1)

                    ' CreateDirectory also creates any missing parent folders. Running the tool
                    ' again overwrites earlier files, because WriteAllText replaces existing
                    ' content.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC42\" & run_name)
                    ' The project file is named after the run with a .$PJ extension. The IN file
                    ' always uses the fixed name dtbladed.IN.
                    System.IO.File.WriteAllText(out_go & "\run\DLC42\" & run_name & "\" & run_name & ".$PJ", pj_full)
                    System.IO.File.WriteAllText(out_go & "\run\DLC42\" & run_name & "\" & "dtbladed.IN", in_full)

                End If
                iRow = iRow + 1
            Loop


        Finally
            ' Turning alerts off lets Quit close Excel without a prompt about the open workbook.
            excelApp.DisplayAlerts = False
            excelApp.Quit()
            ' Releasing the COM reference and then forcing a collection lets the external Excel
            ' process exit. Without this step, the process can stay running in the background.
            Runtime.InteropServices.Marshal.ReleaseComObject(excelApp)
            GC.Collect()
            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try

    End Sub


End Module
