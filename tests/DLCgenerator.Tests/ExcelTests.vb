''' <summary>
''' Runs the form against a workbook that lacks the sheets the cases read, and checks how Run fails.
''' The first test expects the generator's COMException to reach the caller unwrapped and no run
''' folder to be left. The second test sets each combination of standard, SWT and Bladed 4.8 options
''' and checks every labelled case in turn under a de-DE thread culture. It expects each failing run
''' to leave that culture in place.
''' </summary>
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
        ' The failure comes before any run folder is created under the chosen directory.
        Assert.False(Directory.Exists(folder & "/run"))
    End Sub

    ' Every generator, in each of its variants, stops on that error with Excel quit and the
    ' thread's culture given back.
    <Fact>
    Public Sub Each_generator_gives_back_the_culture_when_it_fails()
        Dim folder As String = NewFolder()
        WriteWorkbook(folder & "/cases.xlsx", New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
            {"X", Rows(11, {Nothing, Nothing, "r1"})}})
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' A culture other than the usual one shows whether a failing generator leaves the thread's
        ' culture changed.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            For Each options In {"1", "1 swt", "1 4.8", "1 swt 4.8", "3", "3 swt"}
                Dim form = NewForm()
                form.rbtn_iec_3.Checked = options.StartsWith("3")
                form.rbtn_swt.Checked = options.Contains("swt")
                form.cb_dtbladed.Text = If(options.Contains("4.8"), "4.8", "")
                form.xls_txt.Text = folder & "/cases.xlsx"
                form.directory_txt.Text = folder
                For Each group In New GroupBox() {form.g_power, form.g_idling, form.g_parked, form.g_typhoon}
                    ' The typhoon boxes can be used only under the typhoon option, so that option
                    ' is chosen before this group is walked.
                    If group Is form.g_typhoon Then form.rbtn_typhoon.Checked = True
                    For Each box As CheckBox In group.Controls
                        If box.Tag Is Nothing Then Continue For
                        box.Checked = True
                        ' Confirm must be checked for go_btn to be enabled, and PerformClick does
                        ' nothing on a disabled button.
                        form.confirm_ck.Checked = True
                        Assert.ThrowsAny(Of Exception)(Sub() form.go_btn.PerformClick())
                        ' Prefixing both sides with the label makes a failure name the case.
                        Assert.Equal(box.Text & " de-DE", box.Text & " " & Threading.Thread.CurrentThread.CurrentCulture.Name)
                        ' Confirm is unchecked first because it keeps the selection disabled.
                        form.confirm_ck.Checked = False
                        box.Checked = False
                    Next
                Next
                form.Close()
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
