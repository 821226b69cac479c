' Builds one simulation input pair per spreadsheet row for the DLC14 case. A project text and its
' companion .IN text are read once, given shared settings, and then for each row of the "DLC14"
' sheet are copied, patched with that row's values and written to a folder for that run. Both
' texts receive the same edits, which is why the helper routines come in pairs, one taking the
' project text and one the .IN text. The thread culture is switched to en-US for the whole job and
' restored at the end, and Excel runs hidden and is shut down in the Finally block however the Try
' block ends.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports System.Reflection

Module dlc14_iec_3

    ''' <summary>
    ''' pj_go is the project file path, excel_go the workbook holding the "DLC14" sheet, and out_go
    ''' the root under which run\DLC14\&lt;run name&gt; folders are created.
    ''' </summary>
    Sub process_dlc14_iec_3(pj_go As String, excel_go As String, out_go As String)
        Dim in_file As String
        Dim pj_text As String
        Dim in_text As String

        Dim ci As CultureInfo
        ci = Thread.CurrentThread.CurrentCulture
        ' Values such as the products at 92 become strings through the current culture; en-US
        ' makes 1.5 come out as "1.5" rather than "1,5" in the written files. The previous
        ' culture, saved at 17, is put back at 235.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        Dim in_run As String
        Dim data As String
        Dim run_name As String
        Dim tablename As String
        Dim tablevalue As String
        Dim wind_model As String
        Dim sim_number As Integer

        Dim excel_app As Microsoft.Office.Interop.Excel.Application
        excel_app = CreateObject("Excel.Application")
        Try
            excel_app.Visible = False
            Dim Mbook As Microsoft.Office.Interop.Excel.Workbook = _
                    excel_app.Workbooks.Open(excel_go)
            Dim MySheet As Microsoft.Office.Interop.Excel.Worksheet
            MySheet = Mbook.Sheets("DLC14")

            pj_text = System.IO.File.ReadAllText(pj_go)
            data = pj_text

            ' The companion file is found by dropping the last three characters of the project
            ' path and appending "IN", so "model.$PJ" becomes "model.IN"; this relies on the
            ' project extension being exactly three characters.
            in_file = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            in_text = System.IO.File.ReadAllText(in_file)
            in_run = in_text

            ' The calculation type is set to "10" under the name CALCULATION in the project text
            ' and under CALCN in the .IN text, because the two formats name it differently.
            tablename = "CALCULATION"
            tablevalue = "10"
            Call process_replace_para(data, tablename, tablevalue, 1)
            Call process_calculation_type(data, tablevalue)

            tablename = "CALCN"
            tablevalue = "10"
            Call process_replace_para(in_run, tablename, tablevalue, 1)
            Call process_calculation_type(in_run, tablevalue)

            ' wind_model is a String, so the integer 4 is stored as "4" by implicit conversion
            ' before being handed to both wind helpers.
            wind_model = 4
            Call process_wind_model(data, wind_model)
            Call process_wind_model_in(in_run, wind_model)
            Call process_wave_model(data, 0)
            Call process_wave_model_in(in_run, 0)
            Call process_current_model(data)
            Call process_current_model_in(in_run)
            Call process_tide_model(data)
            Call process_tide_model_in(in_run)
            ' The globally edited texts become the templates, and every loop pass starts from them
            ' again at 74-75, so edits made for one row never leak into the next.
            pj_text = data
            in_text = in_run

            ' Runs are read from row 15 down, with column 3 holding the run name. The loop stops at
            ' the first row whose name cell is blank. run_name starts non-empty only so that the first
            ' row gets read.
            sim_number = 15
            run_name = "run_name"
            Do While run_name <> ""
                ' A blank cell yields Nothing, which VB's string comparison treats as equal to "",
                ' so this row ends the loop. process_run_name still runs on that row at 77-78, but
                ' its result is discarded because the If at 80 skips all writing.
                run_name = Mbook.Sheets("DLC14").cells(sim_number, 3).value

                data = pj_text
                in_run = in_text

                Call process_run_name(data, run_name)
                Call process_run_name(in_run, run_name)

                If run_name <> "" Then
                    tablename = "WSSTRT"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 4).value
                    ' Each name is paired with the offset of the section header it belongs to.
                    ' That offset is recomputed from the already edited text on every call, so
                    ' length changes from earlier replacements are taken into account.
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "WSAMP"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 5).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "DIRAMP"
                    ' Angle columns are multiplied by one fixed constant; a cell holding 90 gives
                    ' about 1.570795. The same factor is applied to columns 10, 12, 21, 22, 23 and
                    ' 24.
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 6).value * 0.01745327777777777777777777777778
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "WSTYPE"
                    ' WSTYPE and DIRTYPE are fixed to "H" for every row and do not come from the
                    ' sheet.
                    tablevalue = "H"
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "DIRTYPE"
                    tablevalue = "H"
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "WSTIMEP"
                    ' Column 8 feeds both WSTIMEP and DIRTIMEP, and column 9 feeds both WSSTIME
                    ' and DIRSTIME, so speed and direction share the same timing values.
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 8).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "DIRTIMEP"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 8).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "WSSTIME"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 9).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "DIRSTIME"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 9).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "FLINC"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 10).value * 0.01745327777777777777777777777778
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "WSHEAR"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 11).value
                    ' WSHEAR belongs to the MSTART WINDV section, not WINDSEL like the entries
                    ' above it.
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDV"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDV"))

                    ' The initial azimuth goes through its own pair of helpers rather than a named
                    ' replacement, and tablename is left as "WSHEAR" because it is not used here.
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 12).value * 0.01745327777777777777777777777778
                    Call process_azimuth_initial(data, tablevalue)
                    Call process_azimuth_initial_in(in_run, tablevalue)

                    tablename = "IDUM"
                    ' Columns 13 to 16 fill IDUM, HS, TP and GAMMA inside the MSTART WAVE section.
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 13).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WAVE"))

                    tablename = "HS"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 14).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WAVE"))

                    tablename = "TP"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 15).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WAVE"))

                    tablename = "GAMMA"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 16).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WAVE"))

                    tablename = "ICURRW"
                    tablevalue = "1"
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART CURRENT"))

                    tablename = "NSVEL"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 17).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART CURRENT"))

                    tablename = "NSDEPTH"
                    ' NSDEPTH always comes from the fixed cell at row 10, column 13, so every run
                    ' gets the same depth whichever row is being processed.
                    tablevalue = Mbook.Sheets("DLC14").cells(10, 13).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART CURRENT"))

                    tablename = "ICURRN"
                    tablevalue = "1"
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART CURRENT"))

                    tablename = "NSCURRN"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 18).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART CURRENT"))

                    tablename = "TIDE"
                    ' The tide value from column 19 is applied through dedicated helpers that take
                    ' both the name and the value.
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 19).value
                    Call process_tide_update(data, tablename, tablevalue)
                    Call process_tide_update_in(in_run, tablename, tablevalue)

                    tablename = "DIRSTRT"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 21).value * 0.01745327777777777777777777777778
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WINDSEL"))

                    tablename = "MUW"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 22).value * 0.01745327777777777777777777777778
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART WAVE"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART WAVE"))

                    tablename = "MUCW"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 23).value * 0.01745327777777777777777777777778
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART CURRENT"))

                    tablename = "MUCN"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 24).value * 0.01745327777777777777777777777778
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART CURRENT"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART CURRENT"))

                    tablename = "OUTSTR"
                    ' Columns 25 and 26 set OUTSTR and ENDT in the MSTART SIMCON section.
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 25).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART SIMCON"))

                    tablename = "ENDT"
                    tablevalue = Mbook.Sheets("DLC14").cells(sim_number, 26).value
                    Call process_replace_para(data, tablename, tablevalue, data.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(in_run, tablename, tablevalue, in_run.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are written only into the .IN text, at position 1. PATH is
                    ' the same folder the files are written to at 223-225.
                    Call process_replace_para(in_run, "PATH", out_go & "\run\DLC14\" & run_name, 1)
                    Call process_replace_para(in_run, "RUNNAME", run_name, 1)

                    ' CreateDirectory builds any missing parent folders and does nothing if the
                    ' folder exists. WriteAllText overwrites existing files, so a run name
                    ' repeated in the sheet replaces the earlier row's output.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC14\" & run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLC14\" & run_name & "\" & run_name & ".$PJ", data)
                    System.IO.File.WriteAllText(out_go & "\run\DLC14\" & run_name & "\" & "dtbladed.IN", in_run)
                End If
                ' The next pass reads the row below; there is no upper limit other than the first
                ' blank name cell.
                sim_number = sim_number + 1
            Loop

        Finally
            ' With alerts off, Quit does not stop on a save prompt for the workbook opened at 32.
            excel_app.DisplayAlerts = False
            excel_app.Quit()
            ' Releasing the COM reference and forcing a collection drops the .NET side's hold on
            ' Excel so its process can exit after Quit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(excel_app)
            GC.Collect()
            Thread.CurrentThread.CurrentCulture = ci
        End Try
    End Sub

End Module
