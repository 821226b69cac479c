Public Class ExcelTests

    ' A workbook that lacks the case's sheet stops Run with Excel's own error, before "done!!".
    <Fact>
    Public Sub Run_on_a_workbook_without_the_case_sheet_fails()
        Dim folder As String = NewFolder()
        Dim form = NewForm()
        WriteWorkbook(folder & "/cases.xlsx", New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
            {"DLC12", Rows(11, {Nothing, Nothing, "r1"})}})
        form.xls_txt.Text = folder & "/cases.xlsx"
        form.directory_txt.Text = folder
        CaseBox(form, "dlc11").Checked = True
        form.confirm_ck.Checked = True
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() form.go_btn.PerformClick())
        Assert.False(Directory.Exists(folder & "/run"))
    End Sub

End Class
