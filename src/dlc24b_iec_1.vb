' Builds one Bladed run per spreadsheet row from a project template and its companion IN file. The
' method first applies the settings shared by every run (calculation 10 and wind model 3) to both
' texts and keeps the result as the base. It then walks the "DLC24b" sheet from row 11 until the
' run-name column is empty. For each row it sets wind, turbulence, angles, shear, azimuth, output,
' end time and safety timing, then writes both files into a folder named after the run. The thread
' culture is forced to en-US for the whole pass and restored at the end, and Excel is shut down at
' the end as well.
Imports Microsoft.Office.Interop
Imports System.IO

Module dlc24b_iec_1

    ''' <summary>
    ''' pj_go must end in a three-character extension, because the IN path is derived from it.
    ''' Output folders are created under out_go\run\DLC24b.
    ''' </summary>
    Public Sub process_dlc24b_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        'period coverting 
        Dim objCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' Numbers are turned into strings implicitly when they are stored in para_value, so this
        ' makes decimals come out with a period, for example 0.15 rather than 0,15.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim run_name, bladed, bladed_in, pj_run, in_run, para_name, para_value, model As String
        Dim row As Integer

        'declare the excel file
        Dim xlapp As Excel.Application = CreateObject("Excel.Application")
        Try
            Dim xlbook As Excel.Workbook
            Dim xlsheet As Excel.Worksheet

            xlapp.Visible = False
            xlbook = xlapp.Workbooks.Open(excel_go)
            xlsheet = xlbook.Sheets("DLC24b")

            'declare the template
            bladed = File.ReadAllText(pj_go)
            ' Swaps the last three characters for "IN", so "C:\t\a.$PJ" becomes "C:\t\a." plus
            ' "IN", giving "C:\t\a.IN".
            Dim IN_go As String = pj_go.Substring(0, Len(pj_go) - 3) + "IN"
            bladed_in = File.ReadAllText(IN_go)

            'default: blade control high
            pj_run = bladed
            in_run = bladed_in

            'switch on the blade control high
            para_name = "CALCULATION"
            para_value = "10"
            dlc_p.process_replace_para(pj_run, para_name, para_value, 1)
            para_name = "CALCN"
            para_value = "10"
            dlc_p.process_replace_para(in_run, para_name, para_value, 1)

            'shear control in/out == 1/2
            model = 3
            dlc_p.process_wind_model(pj_run, model)
            dlc_p.process_wind_model_in(in_run, model)

            'run simulation with different seeds
            row = 11
            ' This placeholder only makes the loop condition true on the first pass. The real name
            ' is read at the top of the loop.
            run_name = "run_name"
            ' The configured texts become the base, so each row starts from the shared settings
            ' and not from the previous row's edits.
            bladed = pj_run
            bladed_in = in_run
            While run_name <> ""
                'output the file name
                run_name = xlbook.Sheets("DLC24b").cells(row, 3).value

                'declare the template
                pj_run = bladed
                in_run = bladed_in

                If run_name <> "" Then
                    'simulation sttings
                    para_name = "UBAR"
                    para_value = xlbook.Sheets("DLC24b").cells(row, 4).value
                    ' The last argument is the position of the named section marker, which limits
                    ' the lookup to that block. IndexOf returns -1 if the marker is absent.
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI"
                    ' Column 6 holds a percentage, so 15 becomes 0.15. The same applies to columns
                    ' 7 and 8.
                    para_value = xlbook.Sheets("DLC24b").cells(row, 6).value / 100
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_V"
                    para_value = xlbook.Sheets("DLC24b").cells(row, 7).value / 100
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "TI_W"
                    para_value = xlbook.Sheets("DLC24b").cells(row, 8).value / 100
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "FLINC"
                    ' Converts degrees to radians using the factor 2*3.14159/360 (about
                    ' 0.0174533), so 8 becomes about 0.1396.
                    para_value = xlbook.Sheets("DLC24b").cells(row, 9).value * (2 * 3.14159 / 360)
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "WDIR"
                    para_value = xlbook.Sheets("DLC24b").cells(row, 10).value * (2 * 3.14159 / 360)
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    'wind path configuration
                    para_name = "WINDF"
                    ' Column 4 is the same value used for UBAR, so wind files are looked up in a
                    ' folder per wind-speed value, and column 11 gives the file name.
                    para_value = wind_go + "\DLC13(21_22_24_51)\" & xlbook.Sheets("DLC24b").cells(row, 4).value & "\" & xlbook.Sheets("DLC24b").cells(row, 11).value & ".wnd"
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDSEL"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDSEL"))

                    para_name = "WSHEAR"
                    para_value = xlbook.Sheets("DLC24b").cells(row, 12).value
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART WINDV"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART WINDV"))

                    ' The azimuth from column 13 is converted from degrees the same way, so 90
                    ' becomes 1.570795.
                    para_value = xlbook.Sheets("DLC24b").cells(row, 13).value * (2 * 3.14159 / 360)
                    dlc_p.process_azimuth_initial(pj_run, para_value)
                    dlc_p.process_azimuth_initial_in(in_run, para_value)

                    para_name = "OUTSTR"
                    para_value = xlbook.Sheets("DLC24b").cells(row, 14).value
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART SIMCON"))

                    para_name = "ENDT"
                    para_value = xlbook.Sheets("DLC24b").cells(row, 16).value
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART SIMCON"))
                    dlc_p.process_replace_para(in_run, para_name, para_value, in_run.IndexOf("MSTART SIMCON"))

                    'braking system
                    para_name = "TIMEON"
                    para_value = "-1"
                    ' TIMEON is only edited in the project text. The IN text receives the TIMEVAL
                    ' value through process_estop_in instead.
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART SAFETYSYSTEM")) 'anyway, TIMEON is fixed not changing
                    para_name = "TIMEVAL"
                    para_value = xlbook.Sheets("DLC24b").cells(row, 15).value
                    dlc_p.process_replace_para(pj_run, para_name, para_value, pj_run.IndexOf("MSTART SAFETYSYSTEM")) 'TIMEVAL has changed
                    dlc_p.process_estop_in(in_run, para_value)

                    'run name & path
                    dlc_p.process_replace_para(in_run, "PATH", out_go & "\run\DLC24b\" & run_name, 1)
                    dlc_p.process_replace_para(in_run, "RUNNAME", run_name, 1)

                    'write file
                    Directory.CreateDirectory(out_go & "\run\DLC24b\" & run_name)
                    File.WriteAllText(out_go & "\run\DLC24b\" & run_name & "\" & run_name & ".$PJ", pj_run)
                    File.WriteAllText(out_go & "\run\DLC24b\" & run_name & "\dtbladed.IN", in_run)
                End If

                row += 1
            End While

        Finally
            ' Suppresses prompts so Quit cannot block. The workbook is closed without being saved.
            xlapp.DisplayAlerts = False
            xlapp.Quit()
            ' Releasing the COM reference and forcing a collection lets the hidden Excel process
            ' exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
            GC.Collect()

            'reseting period 
            System.Threading.Thread.CurrentThread.CurrentCulture = objCulture
        End Try

    End Sub

End Module
