''' <summary>
''' Generates one pair of simulation input files per spreadsheet row for the DLC14 sheet. The sub
''' reads a $PJ text file and its sibling .IN file and applies shared edits once: the calculation
''' code and wind model. It then walks the sheet from row 11 downward, applying the row's wind,
''' shear, azimuth and time values to fresh copies of both texts. Each row's result is written into
''' its own run folder under out_go. The Finally block quits Excel and restores the caller's thread
''' culture.
''' </summary>
Module dlc14_iec_1
    Public Sub process_dlc14_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        'set current culture
        Dim currentCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers from the sheet become text when they are passed on, so fixing en-US makes that
        ' text use a dot decimal separator; the original culture is saved first so Finally can put
        ' it back.
        Dim newCulture As New System.Globalization.CultureInfo("en-US")
        System.Threading.Thread.CurrentThread.CurrentCulture = newCulture

        ' declaration
        Dim PJ As String
        Dim IN_dtbladed As String
        Dim run_name As String
        Dim in_path As String
        Dim PJ_out As String
        Dim IN_out As String
        Dim last_row As Integer
        Dim wind_model As String

        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xlworkbook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlWorksheet As Microsoft.Office.Interop.Excel.Worksheet
        ' Excel is started before the Try, so the Finally that quits it covers only the work after
        ' this line.
        xlApp = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            xlworkbook = xlApp.Workbooks.Open(excel_go)
            xlWorksheet = xlworkbook.Sheets.Item("DLC14")


            ' copy 
            PJ = System.IO.File.ReadAllText(pj_go)
            PJ_out = PJ
            ' The .IN path is the $PJ path with its last three characters swapped for "IN", e.g.
            ' "C:\w\job.$PJ" becomes "C:\w\job.IN".
            in_path = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            IN_dtbladed = System.IO.File.ReadAllText(in_path)
            IN_out = IN_dtbladed

            ' calculation 
            Call process_replace_para(PJ_out, "CALCULATION", "10", 1)
            Call process_replace_para(IN_out, "CALCN", "10", 1)

            ' wind model
            wind_model = 4
            Call process_wind_model(PJ_out, wind_model)
            Call process_wind_model_in(IN_out, wind_model)

            ' The globally edited texts become the templates; the loop resets PJ_out and IN_out
            ' from them on every row, so one row's edits never leak into the next.
            PJ = PJ_out
            IN_dtbladed = IN_out
            last_row = 11
            run_name = "run_name"

            ' The seed value only lets the loop start; the real stop test is the run name read
            ' inside the loop.
            Do While run_name <> ""
                ' Column 3 holds the run name, and the first empty cell ends the loop after that
                ' iteration.
                run_name = xlworkbook.Sheets("DLC14").cells(last_row, 3).value
                PJ_out = PJ
                IN_out = IN_dtbladed


                If run_name <> "" Then

                    ' wind velocity
                    Call process_replace_para(PJ_out, "WSSTRT", xlworkbook.Sheets("DLC14").cells(last_row, 4).value, PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "WSSTRT", xlworkbook.Sheets("DLC14").cells(last_row, 4).value, IN_out.IndexOf("MSTART WINDSEL"))

                    Call process_replace_para(PJ_out, "WSAMP", xlworkbook.Sheets("DLC14").cells(last_row, 5).value, PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "WSAMP", xlworkbook.Sheets("DLC14").cells(last_row, 5).value, IN_out.IndexOf("MSTART WINDSEL"))

                    ' Column 9 supplies both the speed start time here and the direction start
                    ' time below.
                    Call process_replace_para(PJ_out, "WSSTIME", xlworkbook.Sheets("DLC14").cells(last_row, 9).value, PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "WSSTIME", xlworkbook.Sheets("DLC14").cells(last_row, 9).value, IN_out.IndexOf("MSTART WINDSEL"))

                    ' Column 8 likewise feeds both the speed period and the direction period.
                    Call process_replace_para(PJ_out, "WSTIMEP", xlworkbook.Sheets("DLC14").cells(last_row, 8).value, PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "WSTIMEP", xlworkbook.Sheets("DLC14").cells(last_row, 8).value, IN_out.IndexOf("MSTART WINDSEL"))

                    Call process_replace_para(PJ_out, "WSTYPE", "H", PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "WSTYPE", "H", IN_out.IndexOf("MSTART WINDSEL"))

                    ' Sheet angle columns 11, 6, 10 and 13 are all multiplied by the same constant
                    ' before use.
                    Call process_replace_para(PJ_out, "DIRSTRT", xlworkbook.Sheets("DLC14").cells(last_row, 11).value * 0.01745327777777778, PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "DIRSTRT", xlworkbook.Sheets("DLC14").cells(last_row, 11).value * 0.01745327777777778, IN_out.IndexOf("MSTART WINDSEL"))

                    Call process_replace_para(PJ_out, "DIRAMP", xlworkbook.Sheets("DLC14").cells(last_row, 6).value * 0.01745327777777778, PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "DIRAMP", xlworkbook.Sheets("DLC14").cells(last_row, 6).value * 0.01745327777777778, IN_out.IndexOf("MSTART WINDSEL"))

                    Call process_replace_para(PJ_out, "DIRSTIME", xlworkbook.Sheets("DLC14").cells(last_row, 9).value, PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "DIRSTIME", xlworkbook.Sheets("DLC14").cells(last_row, 9).value, IN_out.IndexOf("MSTART WINDSEL"))

                    Call process_replace_para(PJ_out, "DIRTIMEP", xlworkbook.Sheets("DLC14").cells(last_row, 8).value, PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "DIRTIMEP", xlworkbook.Sheets("DLC14").cells(last_row, 8).value, IN_out.IndexOf("MSTART WINDSEL"))

                    Call process_replace_para(PJ_out, "DIRTYPE", "H", PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "DIRTYPE", "H", IN_out.IndexOf("MSTART WINDSEL"))

                    ' flow inflination angle
                    Call process_replace_para(PJ_out, "FLINC", xlworkbook.Sheets("DLC14").cells(last_row, 10).value * 0.01745327777777778, PJ_out.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(IN_out, "FLINC", xlworkbook.Sheets("DLC14").cells(last_row, 10).value * 0.01745327777777778, IN_out.IndexOf("MSTART WINDSEL"))

                    ' clean wind
                    Call process_replace_para(PJ_out, "WSHEAR", xlworkbook.Sheets("DLC14").cells(last_row, 12).value, PJ_out.IndexOf("MSTART WINDV"))
                    Call process_replace_para(IN_out, "WSHEAR", xlworkbook.Sheets("DLC14").cells(last_row, 12).value, IN_out.IndexOf("MSTART WINDV"))
                    Call process_azimuth_initial(PJ_out, xlworkbook.Sheets("DLC14").cells(last_row, 13).value * 0.01745327777777778)
                    Call process_azimuth_initial_in(IN_out, xlworkbook.Sheets("DLC14").cells(last_row, 13).value * 0.01745327777777778)

                    ' out and simulation time
                    Call process_replace_para(PJ_out, "OUTSTR", xlworkbook.Sheets("DLC14").cells(last_row, 14).value, PJ_out.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(IN_out, "OUTSTR", xlworkbook.Sheets("DLC14").cells(last_row, 14).value, IN_out.IndexOf("MSTART SIMCON"))

                    Call process_replace_para(PJ_out, "ENDT", xlworkbook.Sheets("DLC14").cells(last_row, 15).value, PJ_out.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(IN_out, "ENDT", xlworkbook.Sheets("DLC14").cells(last_row, 15).value, IN_out.IndexOf("MSTART SIMCON"))

                    ' Only the .IN text carries the run path and run name; the $PJ text gets
                    ' neither.
                    Call process_replace_para(IN_out, "PATH", out_go & "\run\DLC14\" & run_name, 1)
                    Call process_replace_para(IN_out, "RUNNAME", run_name, 1)

                    ' CreateDirectory does nothing if the folder already exists, and the
                    ' WriteAllText calls below replace any existing files.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC14\" & run_name)

                    ' output
                    System.IO.File.WriteAllText(out_go & "\run\DLC14\" & run_name & "\" & run_name & ".$PJ", PJ_out)
                    System.IO.File.WriteAllText(out_go & "\run\DLC14\" & run_name & "\dtbladed.IN", IN_out)
                End If

                ' The row advances even when it was empty, though by then the loop condition ends
                ' the walk.
                last_row = last_row + 1
            Loop

        Finally
            ' Turning alerts off lets Quit close the opened workbook without a save prompt, since
            ' the workbook is never saved or closed explicitly.
            xlApp.DisplayAlerts = False
            xlApp.Quit()
            ' Releasing the COM reference and forcing a collection lets the Excel process exit
            ' instead of staying alive in the background.
            Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            GC.Collect()

            ' reset culture
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
        End Try

    End Sub

End Module
