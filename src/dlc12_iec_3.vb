''' <summary>
''' Generates one pair of Bladed run files per row of the "DLC12" worksheet from a template project
''' file and its sibling IN file. Both templates are read once and given the shared settings
''' (calculation 10, wind model 3, wave model 0, current and tide models). Then each row from 15
''' down starts from those base texts, gets its wind, wave, tide and simulation values overwritten,
''' and is written to its own folder under the output root. The loop stops at the first row whose
''' run-name cell is empty. Culture is forced to en-US for the whole run and restored in the Finally
''' block, which also shuts Excel down.
''' </summary>
Module dlc12_iec_3
    ''' <summary>
    ''' pj_go is the template project file, excel_go the workbook, wind_go the root of the wind-file
    ''' tree, and out_go the root under which "\run\DLC12\&lt;run&gt;" folders are created.
    ''' </summary>
    Public Sub process_dlc12_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        ' this subroutine is used for generating Bladed run files for DLC12
        Dim in_go As String
        Dim IN_txt As String
        ' Kept so the Finally block can put the thread's culture back even when an exception ends
        ' the run.
        Dim old_pc As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' para_value is a String, so numeric results such as TI/100 or the radian conversions are
        ' turned into text with the current culture; en-US makes them use "." as the decimal
        ' separator on any machine.
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim PJ_txt As String
        Dim f_name As String
        Dim PJ_txt_new As String
        Dim IN_txt_new As String
        Dim para_name As String
        Dim para_value As String
        Dim wind_model As String
        Dim num As Integer
        ' Created before the Try, so the Finally block always has an instance to quit and release
        ' once the workbook work starts.
        Dim ex As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application") '--open the application
        Try
            ex.Visible = False
            Dim wb As Microsoft.Office.Interop.Excel.Workbook = ex.Workbooks.Open(excel_go)
            Dim sht As Microsoft.Office.Interop.Excel.Worksheet = wb.Sheets("DLC12")
            PJ_txt = System.IO.File.ReadAllText(pj_go)
            PJ_txt_new = PJ_txt
            ' The IN path replaces the last three characters of the project path, e.g.
            ' "C:\m\t.$PJ" (10 chars) keeps "C:\m\t." and becomes "C:\m\t.IN".
            in_go = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            IN_txt = System.IO.File.ReadAllText(in_go)
            IN_txt_new = IN_txt
            para_name = "CALCULATION"
            para_value = "10"
            ' The fourth argument is a text position: 1 here, and in the loop the index of an
            ' "MSTART ..." section header.
            Call process_replace_para(PJ_txt_new, para_name, para_value, 1)
            Call process_calculation_type(PJ_txt_new, para_value)
            para_name = "CALCN"
            para_value = "10"
            Call process_replace_para(IN_txt_new, para_name, para_value, 1)
            Call process_calculation_type(IN_txt_new, para_value)
            ' wind_model is a String, so the value is passed as "3".
            wind_model = 3
            Call process_wind_model(PJ_txt_new, wind_model)
            Call process_wind_model_in(IN_txt_new, wind_model)
            Call process_wave_model(PJ_txt_new, 0)
            Call process_wave_model_in(IN_txt_new, 0)
            Call process_current_model(PJ_txt_new)
            Call process_current_model_in(IN_txt_new)
            Call process_tide_model(PJ_txt_new)
            Call process_tide_model_in(IN_txt_new)
            ' From here PJ_txt and IN_txt are the per-run base texts that already carry the shared
            ' model settings.
            PJ_txt = PJ_txt_new
            IN_txt = IN_txt_new
            ' Data rows begin at row 15, and column 3 holds the run name. f_name starts non-empty
            ' only so the loop is entered.
            num = 15
            f_name = "run_name"

            Do While Not f_name = ""
                ' An empty cell yields Nothing, which VB compares equal to "", so that row writes
                ' nothing and ends the loop.
                f_name = wb.Sheets("DLC12").cells(num, 3).value
                ' Each row restarts from the base texts so no value from the previous row carries
                ' over.
                PJ_txt_new = PJ_txt
                IN_txt_new = IN_txt
                Call process_run_name(PJ_txt_new, f_name)
                Call process_run_name(IN_txt_new, f_name)
                If Not f_name = "" Then
                    para_name = "UBAR"
                    para_value = wb.Sheets("DLC12").cells(num, 4).value
                    ' If the section header is missing, IndexOf returns -1 and that value is what
                    ' gets passed on.
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WINDSEL"))

                    para_name = "TI"
                    ' Columns 6 to 8 hold percentages written as fractions, e.g. 16 becomes 0.16.
                    para_value = wb.Sheets("DLC12").cells(num, 6).value / 100
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = wb.Sheets("DLC12").cells(num, 7).value / 100
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = wb.Sheets("DLC12").cells(num, 8).value / 100
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    ' Degrees become radians with 3.14159/180, e.g. 8 gives about 0.139626.
                    para_value = wb.Sheets("DLC12").cells(num, 9).value * (3.14159 / 180)
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WINDSEL"))

                    para_name = "WINDF"
                    ' The wind file is found by mean speed and file name, e.g. wind_go "D:\w",
                    ' column 4 = 12, column 10 = "s1" gives "D:\w\DLC12(13_72)\12\s1.wnd". Column
                    ' 4 is the same cell used for UBAR.
                    para_value = wind_go & "\DLC12(13_72)\" & wb.Sheets("DLC12").cells(num, 4).value & "\" & wb.Sheets("DLC12").cells(num, 10).value & ".wnd"
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = wb.Sheets("DLC12").cells(num, 11).value
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WINDV"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WINDV"))

                    para_name = "IDUM"
                    para_value = wb.Sheets("DLC12").cells(num, 12).value
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WAVE"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WAVE"))

                    para_name = "HS"
                    para_value = wb.Sheets("DLC12").cells(num, 13).value
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WAVE"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WAVE"))

                    para_name = "TP"
                    para_value = wb.Sheets("DLC12").cells(num, 14).value
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WAVE"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WAVE"))

                    para_name = "GAMMA"
                    para_value = wb.Sheets("DLC12").cells(num, 15).value
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WAVE"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WAVE"))

                    para_name = "TIDE"
                    para_value = wb.Sheets("DLC12").cells(num, 16).value
                    ' Tide goes through its own routines for each file type instead of the generic
                    ' replacement.
                    Call process_tide_update(PJ_txt_new, para_name, para_value)
                    Call process_tide_update_in(IN_txt_new, para_name, para_value)

                    para_name = "WDIR"
                    ' Wind direction comes from column 18 and wave direction from column 19, both
                    ' converted from degrees like FLINC. Column 17 is not read.
                    para_value = wb.Sheets("DLC12").cells(num, 18).value * (3.14159 / 180)
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WINDSEL"))

                    para_name = "MUW"
                    para_value = wb.Sheets("DLC12").cells(num, 19).value * (3.14159 / 180)
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART WAVE"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART WAVE"))

                    para_name = "OUTSTR"
                    para_value = wb.Sheets("DLC12").cells(num, 20).value
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = wb.Sheets("DLC12").cells(num, 21).value
                    Call process_replace_para(PJ_txt_new, para_name, para_value, PJ_txt_new.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(IN_txt_new, para_name, para_value, IN_txt_new.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are set only in the IN text, searched from position 1, and
                    ' point at the same folder the files are written to.
                    Call process_replace_para(IN_txt_new, "PATH", out_go & "\run\DLC12\" & f_name, 1)
                    Call process_replace_para(IN_txt_new, "RUNNAME", f_name, 1)

                    ' CreateDirectory does nothing if the folder exists, and WriteAllText
                    ' overwrites, so a rerun replaces the files of a run with the same name.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC12\" & f_name)
                    ' The project file takes the run name, while the IN file always has the fixed
                    ' name dtbladed.IN.
                    System.IO.File.WriteAllText(out_go & "\run\DLC12\" & f_name & "\" & f_name & ".$PJ", PJ_txt_new)
                    System.IO.File.WriteAllText(out_go & "\run\DLC12\" & f_name & "\dtbladed.IN", IN_txt_new)

                End If
                num = num + 1
            Loop
        Finally
            ' Alerts are turned off so Quit closes the unsaved workbook without a save prompt.
            ' Releasing the COM object and collecting lets the hidden Excel process exit.
            ex.DisplayAlerts = False
            ex.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(ex)
            System.GC.Collect()
            Threading.Thread.CurrentThread.CurrentCulture = old_pc
        End Try
    End Sub
End Module
