' Builds one run input file per row of the "DLCT6" worksheet from a single text template. The
' template is read once, given fixed calculation and wind-model settings, and then, for each row
' from row 11 on, has that row's wind, shear, azimuth and output values substituted into the
' sections that follow given markers. Each result is written to out_go\run\DLCT6\<run name>\<run
' name>.$PJ. The thread culture is forced to en-US for the whole run and restored, along with
' Excel cleanup, in the Finally block.
Imports Microsoft.Office.Interop
Imports System.IO

Module dlct6_iec_1
    ''' <summary>
    ''' pj_go is the template file path, excel_go the workbook path and out_go the root folder for
    ''' output.
    ''' </summary>
    Public Sub process_dlct6_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal out_go As String)
        Dim cul As Globalization.CultureInfo
        cul = System.Threading.Thread.CurrentThread.CurrentCulture()
        ' Numbers turned into strings below, such as the radian values, then use a dot decimal
        ' separator whatever the machine culture is.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Dim E_run_name As String
        Dim ins_p As String
        Dim name_p As String
        Dim sub_p As String
        Dim dlc_wind As String
        Dim r_temp As Integer

        Dim objExcel As Excel.Application = CreateObject("Excel.Application")
        Dim objBook As Excel.Workbook
        Dim objSheet_P As Excel.Worksheet
        Try
            objExcel.Visible = False
            objBook = objExcel.Workbooks.Open(excel_go)
            objSheet_P = objBook.Sheets("DLCT6")

            ' ins_p is read once and never reloaded inside the loop, so whatever the helper calls
            ' change in it carries over into later rows.
            ins_p = System.IO.File.ReadAllText(pj_go)


            name_p = "CALCULATION"
            sub_p = "14"
            Call process_replace_para(ins_p, name_p, sub_p, 1)

            dlc_wind = 4 'wind
            Call process_wind_model(ins_p, dlc_wind)

            r_temp = 11
            E_run_name = "run_name"
            ' The seed value "run_name" lets the loop start. A blank cell in column C reads as ""
            ' and stops the loop at the first empty row.
            Do While E_run_name <> ""
                E_run_name = objBook.Sheets("DLCT6").cells(r_temp, 3).value
                If E_run_name <> "" Then

                    'wind speed
                    name_p = "WSSTRT"
                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 4).value
                    ' Starting the search at the "MSTART WINDSEL" marker targets the parameter
                    ' inside that section rather than an earlier occurrence.
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART WINDSEL"))

                    'DIRAMP
                    name_p = "DIRAMP"
                    ' Converts degrees to radians with 2*3.14159/360 (about 0.01745). For example,
                    ' 30 becomes about 0.5236.
                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 8).value * (2 * 3.14159 / 360)
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART WINDSEL"))
                    'DIRTYPE
                    name_p = "DIRTYPE"
                    sub_p = "H"  'H
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART WINDSEL"))
                    'DIRTIMEP
                    name_p = "DIRTIMEP"
                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 10).value  'seconds
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART WINDSEL"))
                    'DIRSTIME
                    name_p = "DIRSTIME"
                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 11).value  'seconds
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART WINDSEL"))
                    'FLINC
                    name_p = "FLINC"
                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 12).value * (2 * 3.14159 / 360)
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART WINDSEL"))
                    'DIRSTART
                    name_p = "DIRSTRT"
                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 13).value * (2 * 3.14159 / 360)
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART WINDSEL"))
                    'vertical shear model
                    name_p = "WSHEAR"
                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 14).value
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART WINDV"))

                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 15).value * (2 * 3.14159 / 360)
                    ' Column 15 holds the initial azimuth in degrees, converted to radians the
                    ' same way.
                    Call process_azimuth_initial(ins_p, sub_p)

                    name_p = "OUTSTR"
                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 16).value
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART SIMCON"))

                    name_p = "ENDT"
                    sub_p = objBook.Sheets("DLCT6").cells(r_temp, 17).value
                    Call process_replace_para(ins_p, name_p, sub_p, ins_p.IndexOf("MSTART SIMCON"))


                    ' CreateDirectory does not fail if the folder exists, and WriteAllText
                    ' overwrites, so rows with duplicate run names leave only the last row's file.
                    System.IO.Directory.CreateDirectory(out_go & "\run\DLCT6\" + E_run_name)
                    System.IO.File.WriteAllText(out_go & "\run\DLCT6\" & E_run_name & "\" & E_run_name & ".$PJ", ins_p)

                End If

                r_temp = r_temp + 1
            Loop

        Finally
            ' Suppresses any prompt so that Quit does not wait on a dialog while Excel is hidden.
            objExcel.DisplayAlerts = False
            objExcel.Quit()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
            objExcel = Nothing
            objBook = Nothing
            objSheet_P = Nothing
            GC.Collect()

            ' Restores the caller's culture even if an exception occurred.
            System.Threading.Thread.CurrentThread.CurrentCulture = cul
        End Try
    End Sub
End Module
