' Builds one pair of simulation input texts for each filled row of the DLC62a worksheet. A project
' text and its matching IN text are read once, given shared edits, then copied afresh for each
' row, filled with that row's values and written into a folder named after the run. The module's
' one routine drives Excel through COM, walks rows from 15 down until the run-name column is
' blank, and shuts Excel down in a Finally block even when an exception is thrown. Apart from PATH
' and RUNNAME, every edit is applied to both texts in the same order.
Imports Microsoft.Office.Interop

Module dlc62a_iec_3
    Sub process_dlc62a_iec_3(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        '  ==========读模板=============
        Dim in_name_cp As String
        'change Decimal Separator of System to '.'
        Dim cul As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers converted to strings below, such as the TI values divided by 100, pick up the
        ' thread culture, so en-US forces a dot as decimal separator whatever the machine's
        ' setting; the saved culture is put back in the Finally block.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Dim para_value As String
        Dim pj_new, in_new As String
        '===================================================

        Dim pj_text, in_text, paraname, paraname_2 As String
        Dim run_name As String

        Dim irow_new As Integer
        ' Excel is created before the Try, so the Finally block that quits it only covers work
        ' from the Visible assignment onward.
        Dim xlApp_get As Excel.Application = CreateObject("Excel.Application")
        Try
            xlApp_get.Visible = False

            Dim xlwb_get As Excel.Workbook = xlApp_get.Workbooks.Open(excel_go)
            Dim xlSht_get As Excel.Worksheet
            ' Only column values from this sheet are used; the sheet name must exist in the
            ' workbook or the indexer throws and control goes straight to the Finally block.
            xlSht_get = xlwb_get.Sheets("DLC62a")

            pj_text = IO.File.ReadAllText(pj_go)
            pj_new = pj_text


            ' The IN path is the project path with its last three characters swapped for "IN",
            ' e.g. "D:\m\base.$PJ" becomes "D:\m\base.IN", so both files must sit side by side
            ' with the same base name.
            in_name_cp = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            in_text = IO.File.ReadAllText(in_name_cp)
            in_new = in_text

            '  ==========改为湍流========
            paraname = "CALCULATION"
            para_value = "14"
            ' The project text uses the key CALCULATION and the IN text uses CALCN; both get the
            ' same value, and the start index 1 searches from near the top rather than from a
            ' section marker.
            dlc_p.process_replace_para(pj_new, paraname, para_value, 1)
            process_calculation_type(pj_new, para_value)

            paraname = "CALCN"
            para_value = "14"
            dlc_p.process_replace_para(in_new, paraname, para_value, 1)
            process_calculation_type(in_new, para_value)


            '  ==========依次修改====================

            Dim DLC_windmodel As String
            ' The integer 3 is converted implicitly to the string "3" before being handed to both
            ' wind-model routines.
            DLC_windmodel = 3
            process_wind_model(pj_new, DLC_windmodel)
            process_wave_model(pj_new, 1)
            process_current_model(pj_new)
            process_tide_model(pj_new)

            process_wind_model_in(in_new, DLC_windmodel)
            process_wave_model_in(in_new, 1)
            process_current_model_in(in_new)
            process_tide_model_in(in_new)

            ' 修改调用nearshore的默认参数
            process_bladedamping_nearshore(pj_new, excel_go)
            ' Both texts receive the workbook path rather than the open workbook object, so the
            ' helper works from the path alone.
            process_bladedamping_nearshore(in_new, excel_go)
            ' 修改 run 名及各工况参数(从excel读入), PATH(生成文件夹)
            pj_text = pj_new
            in_text = in_new
       
            ' Data rows start at row 15; the placeholder run name only makes the first loop test
            ' fail so the body runs at least once.
            irow_new = 15
            run_name = "run_name"
            Do Until run_name = ""
                ' An empty cell gives Nothing, which VB compares equal to "", so the first blank
                ' in column 3 ends the loop after that pass; that pass still resets the texts and
                ' calls process_run_name, but the If below skips writing.
                run_name = xlwb_get.Sheets("DLC62a").cells(irow_new, 3).value 'run_name
                pj_new = pj_text
                in_new = in_text

                process_run_name(pj_new, run_name)
                process_run_name(in_new, run_name)


                If run_name <> "" Then
                    '  ==========changewind===============
                    'UBAR
                    paraname = "UBAR"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 4).value
                    ' Each call passes the index of its section marker, found again in the current
                    ' text at every call because earlier replacements change its length; if a
                    ' marker is missing, IndexOf returns -1 and that is what the helper receives.
                    ' Columns 4 to 30 of the row map to the parameters below in the order they
                    ' appear, with column 23 unused.
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WINDSEL"))
                    'TI
                    paraname = "TI"
                    ' Dividing by 100 turns a sheet entry of 12 into 0.12, which the en-US culture
                    ' writes as "0.12".
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 6).value / 100
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WINDSEL"))
                    'TI_V
                    paraname = "TI_V"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 7).value / 100
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WINDSEL"))
                    'TI_W
                    paraname = "TI_W"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 8).value / 100
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WINDSEL"))
                    'FLINC
                    paraname = "FLINC"
                    ' The cell value is multiplied by a fixed factor, e.g. 30 becomes about
                    ' 0.5236; WDIR and the MUW, MUCW, MUCS and MUCN values below are scaled by the
                    ' same factor.
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 9).value * 0.01745327777777778
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WINDSEL"))
                    'WINDF
                    paraname = "WINDF"
                    ' The wind file path joins wind_go, the fixed folder DLC61(62), the column 4
                    ' value (the same one used for UBAR) and the column 10 name plus ".wnd", e.g.
                    ' wind_go\DLC61(62)\10\seed1.wnd.
                    paraname_2 = wind_go + "\DLC61(62)\" & xlwb_get.Sheets("DLC62a").cells(irow_new, 4).value & "\" & xlwb_get.Sheets("DLC62a").cells(irow_new, 10).value & ".wnd"
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WINDSEL"))
                    'WSHEAR
                    paraname = "WSHEAR"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 11).value
                    ' Of the row's values, only WSHEAR is searched from the WINDV section.
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WINDV"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WINDV"))
                    'IDUM
                    paraname = "IDUM"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 12).value
                    ' IDUM and the sea-state values through TC are all searched from the WAVE
                    ' section.
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WAVE"))
                    'HS
                    paraname = "HS"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 13).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WAVE"))
                    'TP
                    paraname = "TP"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 14).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WAVE"))
                    'GAMMA
                    paraname = "GAMMA"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 15).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WAVE"))
                    'HC
                    paraname = "HC"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 16).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WAVE"))
                    'TNW
                    paraname = "TNW"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 17).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WAVE"))
                    'TC
                    paraname = "TC"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 18).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WAVE"))

                    ' ==========change current===============
                    'ICURRW
                    paraname = "ICURRW"
                    ' ICURRW, ICURRS and ICURRN are always set to "1" regardless of the sheet.
                    paraname_2 = "1"
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    'NSVEL
                    paraname = "NSVEL"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 19).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    'NSDEPTH
                    paraname = "NSDEPTH"
                    ' NSDEPTH comes from the fixed cell in row 10, column 13, not from the current
                    ' row, so every run gets the same depth.
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(10, 13).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    'ICURRS
                    paraname = "ICURRS"
                    paraname_2 = "1"
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    'US0Z0
                    paraname = "US0Z0"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 20).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    'ICURRN
                    paraname = "ICURRN"
                    paraname_2 = "1"
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    'NSCURRN
                    paraname = "NSCURRN"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 21).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    ''============change tide==========================================
                    'TIDE
                    paraname = "TIDE"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 22).value
                    ' Tide goes through its own pair of routines instead of the generic replace,
                    ' with one version for each text format.
                    process_tide_update(pj_new, paraname, paraname_2)
                    process_tide_update_in(in_new, paraname, paraname_2)

                    ''============change windsel===============
                    'WDIR
                    paraname = "WDIR"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 24).value * 0.01745327777777778
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WINDSEL"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WINDSEL"))
                    'MUW
                    paraname = "MUW"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 25).value * 0.01745327777777778
                    ' MUW is read with the wind-direction group but written into the WAVE section,
                    ' while MUCW, MUCS and MUCN go to CURRENT.
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART WAVE"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART WAVE"))
                    'MUCW
                    paraname = "MUCW"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 26).value * 0.01745327777777778
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    'MUCS
                    paraname = "MUCS"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 27).value * 0.01745327777777778
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    'MUCN
                    paraname = "MUCN"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 28).value * 0.01745327777777778
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART CURRENT"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART CURRENT"))
                    'OUTSTR
                    paraname = "OUTSTR"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 29).value
                    ' OUTSTR and ENDT are the only row values searched from the SIMCON section.
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART SIMCON"))
                    'ENDT
                    paraname = "ENDT"
                    paraname_2 = xlwb_get.Sheets("DLC62a").cells(irow_new, 30).value
                    process_replace_para(pj_new, paraname, paraname_2, pj_new.IndexOf("MSTART SIMCON"))
                    process_replace_para(in_new, paraname, paraname_2, in_new.IndexOf("MSTART SIMCON"))

                    ' PATH and RUNNAME are written only into the IN text; PATH points at the run
                    ' folder created just below, so the two must stay in step.
                    process_replace_para(in_new, "PATH", out_go + "\run\DLC62a\" + run_name, 1)
                    process_replace_para(in_new, "RUNNAME", run_name, 1)


                    '  出工况文件夹内各文件==================
                    IO.Directory.CreateDirectory(out_go + "\run\DLC62a\" & run_name)
                    ' The project file takes the run name, while the IN file always has the fixed
                    ' name dtbladed.IN, so each run needs its own folder to keep them apart.
                    IO.File.WriteAllText(out_go + "\run\DLC62a\" & run_name & "\" & run_name & ".$PJ", pj_new)

                    IO.File.WriteAllText(out_go + "\run\DLC62a\" & run_name & "\" & "dtbladed.IN", in_new)

                End If
                ' The row advances even after the write, and the Until test at the top then checks
                ' the new row's run name only after it has been read in the next pass.
                irow_new = irow_new + 1
            Loop
        Finally
            ' Turning alerts off lets Quit close the still-open workbook without a save prompt
            ' that would block the hidden Excel instance.
            xlApp_get.DisplayAlerts = False
            xlApp_get.Quit()
            ' Releasing the COM reference and forcing a collection lets the Excel process exit
            ' instead of lingering after Quit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp_get)
            GC.Collect()
            'reset culture
            System.Threading.Thread.CurrentThread.CurrentCulture = cul
        End Try
    End Sub
End Module
