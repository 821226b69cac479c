' Builds one simulation case folder per row of the DLC25 sheet in an Excel workbook, starting from
' a project template (.$PJ) and its companion .IN file. Fixed settings (calculation code, wind
' model 1, generator-failure model) are applied once to both texts, and the results become the
' base for every case. Each row then restarts from that base, substitutes its own values into
' named parameters near "MSTART ..." section markers, and writes both files under
' out_go\run\DLC25\<run_name>. The Finally block always quits Excel and restores the thread
' culture, even if a row fails.
Imports System.Threading
Imports System.IO
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop


Module dlc25_iec_1


    ''' <summary>
    ''' excel_go is the workbook, pj_go the .$PJ template path and out_go the output root folder.
    ''' </summary>
    Public Sub process_dlc25_iec_1(ByVal pj_go As String, ByVal excel_go As String, ByVal wind_go As String, ByVal out_go As String)
        Dim i As Integer, wind_model As String
        Dim pj_template, in_template, in_path As String
        Dim run_name, uspd, flinc, wdir, wshear, azi_start, para_value, volttime As String
        Dim pj_text, in_text As String
        Dim replace_para, replace_para_new As String

        Dim CurrentCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Cell values are turned into strings by implicit conversion, so en-US forces a "."
        ' decimal separator whatever the machine locale is.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        ' Excel is started before the Try, so if this fails there is nothing for Finally to clean
        ' up.
        Dim xlApp As Excel.Application = CreateObject("Excel.Application")
        Try
            xlApp.Visible = False
            Dim xlBook As Excel.Workbook = xlApp.Workbooks.Open(excel_go)
            Dim xlSheet As Excel.Worksheet

            '---执行DLC25
            xlSheet = xlBook.Sheets("DLC25")

            pj_template = System.IO.File.ReadAllText(pj_go) '文本的形式进行读取不容易出错
            pj_text = pj_template

            ' Replaces the last three characters of the template path with "IN", so "model.$PJ"
            ' becomes "model.IN"; this assumes a three-character extension.
            in_path = pj_go.Substring(0, Len(pj_go) - 3)
            in_path = in_path + "IN"
            in_template = File.ReadAllText(in_path)
            in_text = in_template


            '====================程序信息
            replace_para = "CALCULATION"
            replace_para_new = "10"
            Call dlc_p.process_replace_para(pj_text, replace_para, replace_para_new, 1)
            replace_para = "CALCN"
            replace_para_new = "10"
            Call dlc_p.process_replace_para(in_text, replace_para, replace_para_new, 1)

            '=====================风信息
            wind_model = 1
            Call dlc_p.process_wind_model(pj_text, wind_model)
            Call dlc_p.process_wind_model_in(in_text, wind_model)

            '=====================控制保护信息
            Call dlc_p.process_genfail_model(pj_text)
            Call dlc_p.process_genfail_model_in(in_text)

            '======================参数信息
            i = 11
            run_name = "run_name"

            ' The base texts are snapshotted after the fixed edits, so every case starts from the
            ' shared settings and not from the previous row's values.
            pj_template = pj_text
            in_template = in_text

            '-----每个工况的书写（EXCEL中的第i行)
            While run_name <> ""

                ' Case rows start at row 11; columns 3 to 11 hold one case.
                run_name = xlBook.Sheets("DLC25").cells(i, 3).value

                pj_text = pj_template
                in_text = in_template

                If run_name <> "" Then
                    replace_para = "USPD"

                    uspd = xlBook.Sheets("DLC25").cells(i, 4).value
                    ' IndexOf returns -1 if the marker text is absent from that file.
                    Call dlc_p.process_replace_para(pj_text, replace_para, uspd, pj_text.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_text, replace_para, uspd, in_text.IndexOf("MSTART WINDSEL"))

                    replace_para = "FLINC"
                    ' Converts degrees to radians with a rounded pi, so 90 becomes roughly
                    ' 1.570795.
                    flinc = xlBook.Sheets("DLC25").cells(i, 5).value * (3.14159 / 180)
                    Call dlc_p.process_replace_para(pj_text, replace_para, flinc, pj_text.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_text, replace_para, flinc, in_text.IndexOf("MSTART WINDSEL"))

                    replace_para = "WDIR"
                    wdir = xlBook.Sheets("DLC25").cells(i, 6).value * (3.14159 / 180)
                    Call dlc_p.process_replace_para(pj_text, replace_para, wdir, pj_text.IndexOf("MSTART WINDSEL"))
                    Call dlc_p.process_replace_para(in_text, replace_para, wdir, in_text.IndexOf("MSTART WINDSEL"))

                    replace_para = "WSHEAR"
                    wshear = xlBook.Sheets("DLC25").cells(i, 7).value
                    Call dlc_p.process_replace_para(pj_text, replace_para, wshear, pj_text.IndexOf("MSTART WINDV"))
                    Call dlc_p.process_replace_para(in_text, replace_para, wshear, in_text.IndexOf("MSTART WINDV"))

                    '-----------blade_flatpitch_azimuth_initial------------------
                    azi_start = xlBook.Sheets("DLC25").cells(i, 8).value * (3.14159 / 180)
                    Call dlc_p.process_azimuth_initial(pj_text, azi_start)
                    Call dlc_p.process_azimuth_initial_in(in_text, azi_start)

                    replace_para = "OUTSTR"
                    para_value = xlBook.Sheets("DLC25").cells(i, 10).value
                    Call dlc_p.process_replace_para(pj_text, replace_para, para_value, pj_text.IndexOf("MSTART SIMCON"))
                    Call dlc_p.process_replace_para(in_text, replace_para, para_value, in_text.IndexOf("MSTART SIMCON"))

                    replace_para = "ENDT"
                    para_value = xlBook.Sheets("DLC25").cells(i, 11).value
                    Call dlc_p.process_replace_para(pj_text, replace_para, para_value, pj_text.IndexOf("MSTART SIMCON"))
                    Call dlc_p.process_replace_para(in_text, replace_para, para_value, in_text.IndexOf("MSTART SIMCON"))


                    ' Column 10 is read a second time here for the supervisor setting, which is
                    ' applied to the .$PJ text only.
                    para_value = xlBook.Sheets("DLC25").cells(i, 10).value
                    Call dlc_p.process_supervisor_on(pj_text, para_value)


                    '----------控保----------
                    replace_para = "VOLTTIME"
                    volttime = xlBook.Sheets("DLC25").cells(i, 9).value
                    Call dlc_p.process_replace_para(pj_text, replace_para, volttime, pj_text.IndexOf("MSTART GENFAIL"))
                    ' The same VOLTTIME value is located from different section markers in the two
                    ' files: GENFAIL in .$PJ and GENER in .IN.
                    Call dlc_p.process_replace_para(in_text, replace_para, volttime, in_text.IndexOf("MSTART GENER"))


                    '-----------write file
                    Call dlc_p.process_replace_para(in_text, "PATH", out_go + "\run\DLC25" + "\" + run_name, 1)
                    Call dlc_p.process_replace_para(in_text, "RUNNAME", run_name, 1)

                    ' CreateDirectory does nothing if the folder already exists, and WriteAllText
                    ' overwrites existing files, so rerunning a case replaces its earlier output.
                    System.IO.Directory.CreateDirectory(out_go + "\run\DLC25" + "\" + run_name)
                    File.WriteAllText(out_go + "\run\DLC25" + "\" + run_name + "\" + run_name & ".$PJ", pj_text)
                    File.WriteAllText(out_go + "\run\DLC25" + "\" + run_name + "\" + "dtbladed.IN", in_text)

                End If
                i = i + 1
            End While

        Finally
            '-------------------------------------------------------------
            xlApp.DisplayAlerts = False     '关闭提示，因为excel退出时会提示是否保存excel。
            ' DisplayAlerts was turned off just before this so that Quit does not stop to ask
            ' about saving the workbook.
            xlApp.Quit()                    '退出excel
            Marshal.ReleaseComObject(xlApp) '释放掉excel对象 
            GC.Collect()                    '强制垃圾回收 
            '-------------------------------------------------------------
            Thread.CurrentThread.CurrentCulture = CurrentCulture
        End Try
    End Sub


End Module
