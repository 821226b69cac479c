' Builds one set of simulation input files per row of the DLC82b worksheet. The project text and
' its companion .IN text are read once and given fixed calculation and wind-model settings. The
' loop then walks the sheet from row 11, writing that row's wind, simulation-control and
' parked-azimuth values into both texts. Each row's pair of texts is saved into its own run folder
' under the output path. Excel runs hidden through COM, and the Finally block quits it and
' restores the thread culture.
Imports Microsoft.Office.Interop

Module dlc82b_iec_1
    Public Sub process_dlc82b_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim old_culture As System.Globalization.CultureInfo
        old_culture = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Forces en-US so that Doubles turned into strings, such as a TI of 0.12, are written with
        ' a dot rather than a locale comma like "0,12". The caller's culture is put back in the
        ' Finally block.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim new_text_PJ, new_text_IN As String
        Dim para_name, para_value, run_name As String
        Dim para_wind_model As String
        Dim i_row As Integer

        Dim myApp As Excel.Application = CreateObject("Excel.Application")
        Try
            myApp.Visible = False
            Dim myWB As Excel.Workbook = myApp.Workbooks.Open(excel_go)
            Dim myWS As Excel.Worksheet = myWB.Sheets("DLC82b")

            new_text_PJ = System.IO.File.ReadAllText(pj_go)
            ' The working texts are never reset between rows. Each row overwrites the same parameters,
            ' so anything a row does not set keeps the value from the row before.
            ' Dropping the last three characters and adding "IN" turns "case.$PJ" into "case.IN".
            Dim in_path As String = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            new_text_IN = System.IO.File.ReadAllText(in_path)

            para_name = "CALCULATION"
            para_value = "15"
            ' The last argument is a position in the text. Further down it is the index of an
            ' MSTART header, looked up again before every call, because each earlier replacement
            ' can shift offsets and the two texts are laid out differently.
            Call process_replace_para(new_text_PJ, para_name, para_value, 1)
            para_name = "CALCN"
            para_value = "15"
            Call process_replace_para(new_text_IN, para_name, para_value, 1)

            ' Assigning the integer 3 to a String variable stores "3".
            para_wind_model = 3
            Call process_wind_model(new_text_PJ, para_wind_model)
            Call process_wind_model_in(new_text_IN, para_wind_model)

            i_row = 11
            run_name = "run_name"
            ' The seed value only makes the first pass run. The loop ends on the first row whose
            ' column 3 is empty, since an empty cell reads as Nothing and VB treats Nothing as
            ' equal to "".
            Do While run_name <> ""

                run_name = myWB.Sheets("DLC82b").cells(i_row, 3).value

                If run_name <> "" Then

                    para_name = "UBAR"
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 4).value

                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART WINDSEL"))

                    para_name = "TI"
                    ' Columns 6 to 8 hold percentages, so 12 becomes 0.12.
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 6).value / 100
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 7).value / 100
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 8).value / 100
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    ' Degrees are converted to radians with pi taken as 3.14159. For example, 8
                    ' degrees gives 8 × 0.0174533 ≈ 0.1396.
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 9).value * (2 * 3.14159 / 360)
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 10).value * (2 * 3.14159 / 360)
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART WINDSEL"))

                    para_name = "WINDF"
                    ' The wind file is found by wind speed and column 11. For example, UBAR 10
                    ' with "s1" in column 11 gives wind_go\DLC63(71_82)\10\s1.wnd.
                    Dim wind_path As String = wind_go & "\DLC63(71_82)\"
                    para_value = wind_path & myWB.Sheets("DLC82b").cells(i_row, 4).value & "\" & myWB.Sheets("DLC82b").cells(i_row, 11).value & ".wnd"
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART WINDSEL"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 12).value
                    ' Shear is replaced from the WINDV header, not WINDSEL, and OUTSTR and ENDT
                    ' below are replaced from SIMCON.
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART WINDV"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART WINDV"))

                    para_name = "OUTSTR"
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 14).value
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 15).value
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART SIMCON"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART SIMCON"))

                    para_name = "PARKAZIM"
                    ' Column 13 is read after columns 14 and 15. It is converted from degrees to
                    ' radians like the other angles and written under the PLOAD header.
                    para_value = myWB.Sheets("DLC82b").cells(i_row, 13).value * (2 * 3.14159 / 360)
                    Call process_replace_para(new_text_PJ, para_name, para_value, new_text_PJ.IndexOf("MSTART PLOAD"))
                    Call process_replace_para(new_text_IN, para_name, para_value, new_text_IN.IndexOf("MSTART PLOAD"))

                    ' PATH and RUNNAME go only into the IN text and are searched from position 1.
                    Call process_replace_para(new_text_IN, "PATH", out_go + "\run\DLC82b\" + run_name, 1)
                    Call process_replace_para(new_text_IN, "RUNNAME", run_name, 1)

                    ' CreateDirectory does nothing if the folder exists, and WriteAllText then
                    ' overwrites any earlier files. As a result, rerunning the same sheet replaces
                    ' old run inputs.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC82b\" + run_name)

                    ' The project file takes the run name plus ".$PJ", while the IN file is always
                    ' named dtbladed.IN.
                    System.IO.File.WriteAllText(out_go + "\run\DLC82b\" + run_name + "\" & run_name + ".$PJ", new_text_PJ)
                    System.IO.File.WriteAllText(out_go + "\run\DLC82b\" + run_name + "\dtbladed.IN", new_text_IN)

                End If

                i_row = i_row + 1

            Loop

        Finally
            ' Turning off alerts stops Quit from prompting about the opened workbook, which is
            ' closed without saving.
            myApp.DisplayAlerts = False
            myApp.Quit()
            ' Releasing the COM reference and collecting lets the hidden Excel process end instead
            ' of lingering after the sub returns.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(myApp)
            System.GC.Collect()

            System.Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Sub
End Module
