' Generates one pair of simulation input texts per spreadsheet row. It reads a project file and
' its matching .IN file and applies fixed edits to both. Then, for each run row on the DLC81c
' sheet, it copies that baseline, writes the row's wind, turbulence, angle and timing values into
' both texts, and saves them under a per-run folder. All text edits go through the dlc_p helpers,
' with the two texts edited in step. Excel runs hidden and is shut down in the Finally block,
' which also restores the thread culture changed at the start.
Imports Microsoft.Office.Interop

Module dlc81c_iec_1
    Public Sub process_dlc81c_iec_1(ByVal pj_go As String, _
                                   ByVal excel_go As String, _
                                   ByVal wind_go As String, _
                                   ByVal out_go As String)

        ' Keeps the caller's culture so the Finally block can put it back.
        Dim storedCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' With en-US, the Double-to-String conversions below write a dot as the decimal separator
        ' whatever the machine locale, so 0.12 is written rather than 0,12.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

        ' Excel is created before the Try, so any failure from here on still reaches the Finally
        ' block that quits it.
        Dim xlAPP As Excel.Application = CreateObject("Excel.Application")
        Try
            xlAPP.Visible = False
            Dim xlWB As Excel.Workbook = xlAPP.Workbooks.Open(excel_go)
            Dim xlSH As Excel.Worksheet = xlWB.Sheets("DLC81c")

            Dim read_text_in, read_text_pj, write_text_in, write_text_pj As String
            Dim path_in, old_o As String
            read_text_pj = System.IO.File.ReadAllText(pj_go)
            write_text_pj = read_text_pj
            ' Derives the .IN path by dropping the last three characters and appending IN, so
            ' "C:\m\turb.$PJ" becomes "C:\m\turb.IN".
            path_in = pj_go.Substring(0, Len(pj_go) - 3) & "IN"
            read_text_in = System.IO.File.ReadAllText(path_in)
            write_text_in = read_text_in

            'REDEFINE
            old_o = "CALCULATION"
            ' The same value goes under CALCULATION in the project text and under CALCN in the IN
            ' text, keeping both files consistent.
            Dim old_val As String = "15"
            dlc_p.process_replace_para(write_text_pj, old_o, old_val, 1)
  
            old_o = "CALCN"
            old_val = "15"
            dlc_p.process_replace_para(write_text_in, old_o, old_val, 1)

            ' The integer literal 3 becomes the string "3", and the same wind model is handed to
            ' both helpers.
            Dim wind_mod As String = 3
            dlc_p.process_wind_model(write_text_pj, wind_mod)
            dlc_p.process_wind_model_in(write_text_in, wind_mod)

            dlc_p.process_maxbrake(write_text_pj)
            dlc_p.process_maxbrake(write_text_in)

            'LOAD DATA EXCEL
            read_text_pj = write_text_pj
            read_text_in = write_text_in
            ' Run rows start at row 11, with the run name in column 3.
            Dim un As Integer = 11
            Dim run_name As String = "run_name"

            ' The loop stops at the first row whose column-3 cell is empty. An empty cell reads as
            ' Nothing, which VB compares equal to "", so rows after a gap are never processed.
            Do Until run_name = ""
                run_name = xlWB.Sheets("DLC81c").cells(un, 3).value
                ' Resetting to the baseline keeps one row's values from carrying into the next.
                write_text_pj = read_text_pj
                write_text_in = read_text_in

                If run_name <> "" Then

                    '================================================
                    ' UBAR
                    '================================================
                    old_o = "UBAR"
                    old_val = xlWB.Sheets("DLC81c").cells(un, 4).value
                    ' The last argument is the position of the "MSTART WINDSEL" header, found
                    ' separately in each text because the offsets differ between the two files.
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART WINDSEL")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART WINDSEL")))
                    '================================================
                    ' TI
                    '=================================================
                    old_o = "TI"
                    ' Column 6 holds a percentage, so 12 becomes 0.12; TI_V and TI_W below are
                    ' scaled the same way.
                    old_val = xlWB.Sheets("DLC81c").cells(un, 6).value / 100
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART WINDSEL")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART WINDSEL")))

                    '================================================
                    ' TI_V
                    '=================================================
                    old_o = "TI_V"
                    old_val = xlWB.Sheets("DLC81c").cells(un, 7).value / 100
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART WINDSEL")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART WINDSEL")))

                    '================================================
                    ' TI_W
                    '=================================================
                    old_o = "TI_W"
                    old_val = xlWB.Sheets("DLC81c").cells(un, 8).value / 100
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART WINDSEL")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART WINDSEL")))

                    '================================================
                    ' FLINC
                    '=================================================
                    old_o = "FLINC"
                    ' Converts degrees to radians using 3.14159 for pi, so 8 degrees becomes 8 ×
                    ' 0.0174533 ≈ 0.13963; WDIR, PARKAZIM and the seizure angle use the same
                    ' factor.
                    old_val = xlWB.Sheets("DLC81c").cells(un, 9).value * ((2 * 3.14159) / 360)
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART WINDSEL")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART WINDSEL")))

                    '================================================
                    ' WDIR
                    '=================================================
                    old_o = "WDIR"
                    old_val = xlWB.Sheets("DLC81c").cells(un, 10).value * ((2 * 3.14159) / 360)
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART WINDSEL")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART WINDSEL")))

                    '================================================
                    ' WINDF
                    '=================================================
                    old_o = "WINDF"
                    ' Column 4 serves both as UBAR and as a folder name. With wind_go "D:\w",
                    ' speed 10 and file "t1", the path is D:\w\DLC81\10\t1.wnd.
                    old_val = wind_go & "\DLC81\" & xlWB.Sheets("DLC81c").cells(un, 4).value & "\" & xlWB.Sheets("DLC81c").cells(un, 11).value & ".wnd"
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART WINDSEL")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART WINDSEL")))

                    '================================================
                    ' WSHEAR
                    '=================================================
                    old_o = "WSHEAR"
                    old_val = xlWB.Sheets("DLC81c").cells(un, 12).value
                    ' WSHEAR is anchored at the MSTART WINDV section rather than WINDSEL.
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART WINDV")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART WINDV")))

                    '================================================
                    ' OUTSTR
                    '=================================================
                    old_o = "OUTSTR"
                    old_val = xlWB.Sheets("DLC81c").cells(un, 15).value
                    ' OUTSTR and ENDT are both anchored at the MSTART SIMCON section.
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART SIMCON")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART SIMCON")))

                    '================================================
                    ' ENDT
                    '=================================================
                    old_o = "ENDT"
                    old_val = xlWB.Sheets("DLC81c").cells(un, 16).value
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART SIMCON")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART SIMCON")))


                    'MSTART PLOAD
                    '================================================
                    ' PARKAZIM
                    '=================================================
                    old_o = "PARKAZIM"
                    ' Column 13 holds the parked azimuth in degrees, and this value is anchored at
                    ' the MSTART PLOAD section.
                    old_val = xlWB.Sheets("DLC81c").cells(un, 13).value * ((2 * 3.14159) / 360)
                    dlc_p.process_replace_para(write_text_pj, old_o, old_val, (write_text_pj.IndexOf("MSTART PLOAD")))
                    dlc_p.process_replace_para(write_text_in, old_o, old_val, (write_text_in.IndexOf("MSTART PLOAD")))

                    '================================================
                    ' PITCH SEIZURE
                    '=================================================
                    old_val = xlWB.Sheets("DLC81c").cells(un, 14).value * ((2 * 3.14159) / 360) & ", 0, 0"
                    ' The value is the column-14 angle in radians followed by ", 0, 0", so 5
                    ' degrees gives "0.0872664, 0, 0". Each text has its own helper for this
                    ' value.
                    dlc_p.process_pitch_seizure(write_text_pj, old_val)
                    dlc_p.process_pitch_seizure_in(write_text_in, old_val)

                    '================================================
                    ' PATH 
                    '=================================================
                    dlc_p.process_replace_para(write_text_in, "PATH", out_go & "\run\DLC81c\" & run_name, 1)
                    ' Only the IN text receives RUNNAME, and the line above gives it a PATH
                    ' pointing at the run folder created next.
                    dlc_p.process_replace_para(write_text_in, "RUNNAME", run_name, 1)

                    ' CreateDirectory also builds out_go\run\DLC81c if it is missing and does not
                    ' fail when the folder exists, so a rerun overwrites the earlier files.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLC81c\" + run_name)

                    ' The project file is named after the run, while the IN file is always
                    ' dtbladed.IN, giving out\run\DLC81c\r01\r01.$PJ and
                    ' out\run\DLC81c\r01\dtbladed.IN.
                    System.IO.File.WriteAllText(out_go & "\run\DLC81c\" & run_name & "\" & run_name & ".$PJ", write_text_pj)
                    System.IO.File.WriteAllText(out_go & "\run\DLC81c\" & run_name & "\dtbladed.IN", write_text_in)
                End If
                ' Also advances past the empty row, after which the loop condition ends the loop.
                un = un + 1
            Loop

        Finally
            ' With alerts off, Quit closes the unsaved workbook without a prompt.
            xlAPP.DisplayAlerts = False
            xlAPP.Quit()
            ' Releasing the COM reference and forcing a collection lets the Excel process exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlAPP)
            GC.Collect()
            ' The culture is restored here, so it is reset even when a row throws.
            Threading.Thread.CurrentThread.CurrentCulture = storedCulture
        End Try
    End Sub

End Module
