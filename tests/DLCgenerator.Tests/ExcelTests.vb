Public Class ExcelTests

    ' A case generator reads rows 11 and 12 of its sheet from a real workbook through the Excel
    ' stand-in, and its run files hold those rows' values.
    <Fact>
    Public Sub Run_reads_the_rows_of_a_written_workbook()
        Dim folder As String = RunCase("dlc11", New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
            {"DLC11", Rows(10, {"", "", "run name", "speed"},
                          {Nothing, Nothing, "r11", 10, Nothing, 12, 9.6, 6, 8, 0, "s1", 0.2, 0.05, 600},
                          {Nothing, Nothing, "r12", 14, Nothing, 15, 12, 7.5, 8, 0, "s2", 0.2, 0.05, 600})}})
        Dim pj As String = File.ReadAllText(folder & "/run/DLC11/r12/r12.$PJ")
        Dim dtbladed As String = File.ReadAllText(folder & "/run/DLC11/r12/dtbladed.IN")
        Assert.Contains("UBAR" & vbTab & vbTab & "14" & vbCrLf, pj)
        Assert.Contains("TI" & vbTab & vbTab & "0.15" & vbCrLf, dtbladed)
        Assert.Contains("WINDF" & vbTab & "W:\wind\DLC11\14\s2.wnd" & vbCrLf, pj)
        Assert.Contains("PATH" & vbTab & folder & "\run\DLC11\r12" & vbCrLf, dtbladed)
        Assert.True(File.Exists(folder & "/run/DLC11/r11/r11.$PJ"))
    End Sub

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
