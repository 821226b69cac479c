''' <summary>
''' Checks the DLC list and job list buttons of the generator form against a temporary run folder
''' tree built by RunFolders. The first test fills the checked list with Get DLC and toggles Y and
''' N; the second writes the job lists and reads them back to check run ids, job lines and input and
''' output paths.
''' </summary>
Public Class JobListTests

    ' A root of run folders as the generators write them: DLC11 with r5 down to r1, DLC12 with r6.
    Private Function RunFolders() As String
        Dim folder As String = NewFolder()
        ' Runs are created from r5 down to r1, so the job list test can tell name order from
        ' creation order.
        For Each run In {"DLC12/r6", "DLC11/r5", "DLC11/r4", "DLC11/r3", "DLC11/r2", "DLC11/r1"}
            Directory.CreateDirectory(folder & "/run/" & run)
        Next
        Return folder
    End Function

    <Fact>
    Public Sub Get_DLC_lists_the_DLC_folders_and_Y_and_N_check_them_all_or_none()
        Dim form = NewForm()
        form.txt_runin.Text = RunFolders() & "\run"
        form.btn_get_dlc.PerformClick()
        Assert.Equal({"DLC11", "DLC12"}, form.clb_dlc.Items.Cast(Of String)())
        form.rbtn_y.Checked = True
        Assert.Equal(2, form.clb_dlc.CheckedItems.Count)
        form.rbtn_n.Checked = True
        Assert.Equal(0, form.clb_dlc.CheckedItems.Count)
    End Sub

    <Fact>
    Public Sub Generator_Joblist_writes_a_job_list_of_the_runs_of_each_checked_DLC_in_name_order()
        Dim folder As String = RunFolders()
        Dim form = NewForm()
        form.txt_runin.Text = folder & "\run"
        form.txt_batch_out.Text = folder
        form.cb_dtbladed.Text = "B:\Bladed 4.8"
        form.btn_get_dlc.PerformClick()
        form.rbtn_y.Checked = True
        ' Answer closes the dialog the button opens; exactly one dialog is expected.
        Assert.Equal(1, Answer(Sub() form.btn_generator_joblist.PerformClick()))
        Dim joblist As String = File.ReadAllText(folder & "/Job Lists/DLC11.joblist")
        Assert.StartsWith(form.txt_jobhead.Text & vbCrLf & "<Run id=""1""", joblist)
        Assert.EndsWith("</Run>" & vbCrLf & form.txt_jobend.Text, joblist)
        ' Splitting on the run tag leaves the job head as piece 0 and one piece per run, so six
        ' pieces mean DLC11's five runs and runs(i) is the run with id i.
        Dim runs() As String = joblist.Split({"<Run id="""}, StringSplitOptions.None)
        Assert.Equal(6, runs.Length)
        For i = 1 To 5
            Assert.StartsWith(i & """ ToReload=""true"" ToRunInputs=""true"">" & vbCrLf & "      <Job JobFile=""r" & i & """ ToRun=""true"" RunInBladed=""B:\Bladed 4.8"">", runs(i))
        Next
        Assert.Contains("<Input path=""" & folder & "\run\DLC11" & Path.DirectorySeparatorChar & "r2"">", runs(2))
        Assert.Contains("<Input path=""DLC11\r2\Input"" />", runs(2))
        Assert.Contains("<Output path=""r2\Output\"" />", runs(2))
        Assert.Contains("<Job JobFile=""r6""", File.ReadAllText(folder & "/Job Lists/DLC12.joblist"))
    End Sub

End Class
