' What the tests share: the form as a user works it, the workbooks they write and the dialogs they
' answer. The form needs one thread, so the tests do not run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestForm

    ' A new folder for one test's files.
    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "dlc-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' The form, shown, so that its Load has run.
    Public Function NewForm() As DLC_generator.DLC_generator
        Dim form As New DLC_generator.DLC_generator()
        form.Show()
        Return form
    End Function

    ' Runs action and closes every dialog that it opens (a MsgBox, a file or folder dialog), as a
    ' user's Cancel or OK would; returns how many were closed.
    Public Function Answer(ByVal action As Action) As Integer
        Dim closed As Integer = 0
        Dim main As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not main.Contains(f)).ToList()
                                       dialog.Close()
                                       closed += 1
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return closed
    End Function

    ' The case box of a label, in whichever group holds it.
    Public Function CaseBox(ByVal form As DLC_generator.DLC_generator, ByVal label As String) As CheckBox
        For Each group In New GroupBox() {form.g_power, form.g_idling, form.g_parked, form.g_typhoon}
            For Each box As CheckBox In group.Controls
                If box.Text = label Then Return box
            Next
        Next
        Return Nothing
    End Function

    ' Checks the cases of labels as a user does (standard, turbine and the Typhoon option first),
    ' confirms and clicks Run, answering its "done!!". The paths are in the form's text boxes.
    Public Sub RunCases(ByVal form As DLC_generator.DLC_generator, ByVal labels As String(), Optional ByVal iec_3 As Boolean = False, Optional ByVal swt As Boolean = False, Optional ByVal typhoon As Boolean = False)
        If iec_3 Then form.rbtn_iec_3.Checked = True
        If swt Then form.rbtn_swt.Checked = True
        If typhoon Then form.rbtn_typhoon.Checked = True
        For Each label In labels
            CaseBox(form, label).Checked = True
        Next
        form.confirm_ck.Checked = True
        Assert.Equal(1, Answer(Sub() form.go_btn.PerformClick()))
    End Sub

    ' Runs the case of label as a user does, with every template text box on the test data's
    ' template pair data/[template].$PJ and .IN, a workbook of sheets, the wind folder W:\wind and
    ' the earthquake folder E:\eqk. Returns the output folder, which holds run\[DLC].
    Public Function RunCase(ByVal label As String, ByVal sheets As Dictionary(Of String, Dictionary(Of Integer, Object())), ByVal template As String, Optional ByVal iec_3 As Boolean = False, Optional ByVal swt As Boolean = False, Optional ByVal typhoon As Boolean = False, Optional ByVal bladed As String = "") As String
        Dim folder As String = NewFolder()
        Dim form = NewForm()
        WriteWorkbook(folder & "/cases.xlsm", sheets)
        For Each txt In New TextBox() {form.power_txt, form.idling_txt, form.parked_txt, form.iced_txt}
            txt.Text = Path.GetFullPath("data/" & template & ".$PJ")
        Next
        form.xls_txt.Text = folder & "/cases.xlsm"
        form.wind_txt.Text = "W:\wind"
        form.eqk_txt.Text = "E:\eqk"
        form.directory_txt.Text = folder
        form.cb_dtbladed.Text = bladed
        RunCases(form, {label}, iec_3, swt, typhoon)
        form.Close()
        Return folder
    End Function

    ' A sheet's rows by number, from row first on.
    Public Function Rows(ByVal first As Integer, ParamArray ByVal values()() As Object) As Dictionary(Of Integer, Object())
        Dim sheet As New Dictionary(Of Integer, Object())
        For i = 0 To values.Length - 1
            sheet(first + i) = values(i)
        Next
        Return sheet
    End Function

    ' Writes an .xlsx workbook: for each sheet, its rows by number, each row's cells from column 1
    ' (Nothing leaves a cell empty).
    Public Sub WriteWorkbook(ByVal file As String, ByVal sheets As Dictionary(Of String, Dictionary(Of Integer, Object())))
        Using zip As New Compression.ZipArchive(New FileStream(file, FileMode.Create), Compression.ZipArchiveMode.Create)
            Dim names As New Text.StringBuilder()
            Dim rels As New Text.StringBuilder()
            Dim types As New Text.StringBuilder()
            Dim n As Integer = 0
            For Each sheet In sheets
                n += 1
                names.AppendFormat("<sheet name=""{0}"" sheetId=""{1}"" r:id=""rId{1}""/>", sheet.Key, n)
                rels.AppendFormat("<Relationship Id=""rId{0}"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/sheet{0}.xml""/>", n)
                types.AppendFormat("<Override PartName=""/xl/worksheets/sheet{0}.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/>", n)
                Dim data As New Text.StringBuilder()
                For Each row In sheet.Value.OrderBy(Function(r) r.Key)
                    data.AppendFormat("<row r=""{0}"">", row.Key)
                    For c = 0 To row.Value.Length - 1
                        Dim cell As String = ChrW(AscW("A"c) + c Mod 26)
                        If c >= 26 Then cell = ChrW(AscW("A"c) + c \ 26 - 1) & cell
                        Dim value As Object = row.Value(c)
                        If TypeOf value Is String Then
                            data.AppendFormat("<c r=""{0}{1}"" t=""inlineStr""><is><t>{2}</t></is></c>", cell, row.Key, Security.SecurityElement.Escape(value))
                        ElseIf value IsNot Nothing Then
                            data.AppendFormat(Globalization.CultureInfo.InvariantCulture, "<c r=""{0}{1}""><v>{2}</v></c>", cell, row.Key, value)
                        End If
                    Next
                    data.Append("</row>")
                Next
                WriteEntry(zip, "xl/worksheets/sheet" & n & ".xml", "<worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData>" & data.ToString() & "</sheetData></worksheet>")
            Next
            WriteEntry(zip, "[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.ms-excel.sheet.macroEnabled.main+xml""/>" & types.ToString() & "</Types>")
            WriteEntry(zip, "_rels/.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""xl/workbook.xml""/></Relationships>")
            WriteEntry(zip, "xl/workbook.xml", "<workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets>" & names.ToString() & "</sheets></workbook>")
            WriteEntry(zip, "xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" & rels.ToString() & "</Relationships>")
        End Using
    End Sub

    Private Sub WriteEntry(ByVal zip As Compression.ZipArchive, ByVal name As String, ByVal text As String)
        Using writer As New StreamWriter(zip.CreateEntry(name).Open())
            writer.Write(text)
        End Using
    End Sub

End Module
