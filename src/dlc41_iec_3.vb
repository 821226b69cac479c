' Generates one pair of simulation input files per spreadsheet row, from a template project file
' and its companion IN file. Both templates are read once, given fixed settings by the helper
' calls, and kept as base texts. Each row of the DLC41 sheet, from row 15 down to the first blank
' run name, then starts from fresh copies of those bases. It writes that row's values into named
' parameters inside given sections and saves both copies under a folder named for the run. Excel
' is driven through COM and is shut down, with the thread culture restored, in the Finally block.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Module dlc41_iec_3

    ''' <summary>
    ''' pj_go is the template project path, excel_go the workbook holding sheet "DLC41", and out_go
    ''' the root under which run\DLC41\&lt;run name&gt; folders are made; an existing folder is
    ''' reused, and files already in it are overwritten by File.WriteAllText.
    ''' </summary>
    Sub process_dlc41_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)

        ' Numbers read from cells become the String para_value implicitly, which uses the current
        ' culture, so en-US is set to get a point as decimal separator whatever the machine
        ' locale; the old culture is put back in Finally.
        Dim old_culture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        'change it to en-US
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        'change bladed .pj to IN file and change to.pj
        Dim in_go As String
        Dim pj_text, in_text As String

        'define the para to be write
        Dim run_name As String
        Dim main_line As Integer
        Dim para_be_write As String
        Dim para_value As String

        'define other para
        Dim main_text As String
        Dim in_text_temp As String
        ' Declared as String, so the assignment of 1 below stores "1".
        Dim extreme_model As String

        'open excel file
        Dim Excel_condition As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Try
            Excel_condition.Visible = False
            ' Wb_condition is not closed on its own; it closes when Excel quits in Finally, with
            ' alerts turned off so no save prompt can block.
            Dim Wb_condition As Workbook = Excel_condition.Workbooks.Open(excel_go)
            Dim Ws_condition As Worksheet = Wb_condition.Sheets("DLC41")

            '' change the string
            pj_text = File.ReadAllText(pj_go)
            main_text = pj_text
            ' Drops the last three characters and appends "IN", so "C:\job\a.$PJ" becomes
            ' "C:\job\a.IN"; the IN file must sit beside the project file with the same base name.
            in_go = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_text = File.ReadAllText(in_go)
            in_text_temp = in_text
            ' change the extreme model
            para_be_write = "CALCULATION"
            para_value = "11"
            ' These fixed edits start at position 1, whereas the row values below are searched
            ' from the start of their MSTART section, so a name that occurs in several blocks is
            ' matched in the intended one.
            Call process_replace_para(main_text, para_be_write, para_value, 1)
            Call process_calculation_type(main_text, para_value)

            para_be_write = "CALCN"
            para_value = "11"
            Call process_replace_para(in_text_temp, para_be_write, para_value, 1)
            Call process_calculation_type(in_text_temp, para_value)

            extreme_model = 1
            Call process_wind_model(main_text, extreme_model)
            Call process_wind_model_in(in_text_temp, extreme_model)
            Call process_wave_model(main_text, 0)
            Call process_wave_model_in(in_text_temp, 0)
            Call process_current_model(main_text)
            Call process_current_model_in(in_text_temp)
            Call process_tide_model(main_text)
            Call process_tide_model_in(in_text_temp)
            Call process_nstop_model(main_text)
            Call process_nstop_model_in(in_text_temp)

            '' process the excel file, change the parameters...
            pj_text = main_text
            in_text = in_text_temp
            main_line = 15
            run_name = "run_name"

            ' run_name is seeded with a non-empty dummy so the loop runs at least once; it ends
            ' after the first row whose column 3 is blank, since an empty cell reads as Nothing,
            ' which VB compares equal to "".
            While run_name <> ""
                run_name = Wb_condition.Sheets("DLC41").cells(main_line, 3).value
                main_text = pj_text
                in_text_temp = in_text

                ' Called before the blank check, so the blank row is also processed, but its texts
                ' are discarded because nothing is written for it.
                Call process_run_name(main_text, run_name)
                Call process_run_name(in_text_temp, run_name)

                If run_name <> "" Then
                    para_be_write = "USPD"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 4).value
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART WINDSEL"))
                    ''header incidence 
                    para_be_write = "FLINC"
                    ' Column 5 is scaled by the same factor used for WDIR and MUW; a cell value of
                    ' 30 gives 30 × 0.01745327777777778 = 0.5235983333333334, stored as text in
                    ' en-US form.
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 5).value * 0.01745327777777778
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART WINDSEL"))

                    '' change the shear
                    para_be_write = "WSHEAR"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 6).value
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART WINDV"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART WINDV"))

                    '' change the random seed
                    para_be_write = "IDUM"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 7).value
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART WAVE"))

                    'cange IEC wave parameters
                    '' change the hs
                    para_be_write = "HS"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 8).value
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART WAVE"))

                    '' change the Tp
                    para_be_write = "TP"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 9).value
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART WAVE"))

                    ''change the gamma
                    para_be_write = "GAMMA"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 10).value
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART WAVE"))

                    '' change the Tide
                    para_be_write = "TIDE"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 11).value
                    ' Tide goes through its own helpers rather than process_replace_para, one for
                    ' each file format.
                    Call process_tide_update(main_text, para_be_write, para_value)
                    Call process_tide_update_in(in_text_temp, para_be_write, para_value)

                    ''change the wind direction
                    para_be_write = "WDIR"
                    ' Column 12 is never read; wind direction comes from column 13.
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 13).value * 0.01745327777777778
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART WINDSEL"))

                    ''change current direction
                    para_be_write = "MUW"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 14).value * 0.01745327777777778
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART WAVE"))


                    'change run control
                    para_be_write = "OUTSTR"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 15).value
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART SIMCON"))

                    ''change t_stop
                    para_be_write = "T_STOP"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 16).value
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART SIMCON"))

                    ''change endt
                    para_be_write = "ENDT"
                    para_value = Wb_condition.Sheets("DLC41").cells(main_line, 17).value
                    Call process_replace_para(main_text, para_be_write, para_value, main_text.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_text_temp, para_be_write, para_value, in_text_temp.IndexOf("MSTART SIMCON"))


                    ' PATH and RUNNAME are set only in the IN text, pointing the run at the folder
                    ' created just below.
                    Call process_replace_para(in_text_temp, "PATH", out_go + "\run\DLC41\" + run_name, 1)
                    Call process_replace_para(in_text_temp, "RUNNAME", run_name, 1)

                    Directory.CreateDirectory(out_go + "\run\DLC41\" + run_name)
                    ' The project copy is named after the run with a .$PJ extension, while the IN
                    ' copy always gets the fixed name dtbladed.IN inside that folder.
                    File.WriteAllText(out_go + "\run\DLC41\" + run_name + "\" + run_name + ".$PJ", main_text)
                    File.WriteAllText(out_go + "\run\DLC41\" + run_name + "\" + "dtbladed.IN", in_text_temp)

                End If

                main_line = main_line + 1

            End While


        Finally
            'close the Excel file
            Excel_condition.DisplayAlerts = False
            ' Quit, ReleaseComObject and a forced collection drop the COM reference so the hidden
            ' Excel process can exit; this runs even if reading or writing throws.
            Excel_condition.Quit()
            Marshal.ReleaseComObject(Excel_condition)
            GC.Collect()

            ' Restored last, so the culture stays en-US until every conversion above is done.
            Thread.CurrentThread.CurrentCulture = old_culture
        End Try

    End Sub
End Module
