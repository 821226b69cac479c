''' <summary>
''' Drives the form through its controls and checks the selection logic end to end. The tests cover
''' how each standard labels, enables and blanks the case boxes, and how each case option enables
''' groups and unchecks the boxes of the others. They also cover which inputs Confirm enables for
''' the checked cases and how unchecking it restores the selection. Finally, they check that Run
''' passes a case the template of its own letter, that Cancel in a browse dialog keeps a path, and
''' that recorded paths are read back by a new form.
''' </summary>
Public Class FormTests

    Private Function Labels(ByVal group As GroupBox) As String
        ' Blank boxes appear as "dlc", so the string also shows how many boxes each group has.
        Return String.Join(" ", group.Controls.Cast(Of CheckBox)().Select(Function(box) box.Text))
    End Function

    <Fact>
    Public Sub The_standard_labels_and_enables_its_cases()
        Dim form = NewForm()
        Assert.Equal("dlc11 dlc12 dlc13 dlc14 dlc15 dlc21 dlc21a dlc21b dlc21c dlc21d dlc22 dlc22a dlc22b dlc22c dlc22d dlc23 dlc24 dlc24a dlc24b dlc24c dlc24d dlc25 dlc31 dlc32 dlc33 dlc41 dlc42 dlc51", Labels(form.g_power))
        ' The ":C" and ":P" suffixes only set the template and never show in the box text.
        Assert.Equal("dlc61 dlc62 dlc63 dlc64 dlc71a dlc91 dlc95 dlc96 dlc97 dlc dlc dlc dlc dlc", Labels(form.g_idling))
        Assert.Equal("dlc71b dlc81a dlc81c dlc82b dlc dlc dlc", Labels(form.g_parked))
        Assert.Equal("dlct1 dlct2 dlct3 dlct4 dlct5 dlct6 dlct7 dlct8 dlct9 dlct10 dlct11 dlct12 dlct13a dlct13b", Labels(form.g_typhoon))
        Assert.True(form.g_s.Enabled AndAlso form.rbtn_typhoon.Enabled)
        CaseBox(form, "dlc51").Checked = True
        ' The box of dlc51 lies past the 14 IEC 3 power labels, so the switch blanks and unchecks
        ' it.
        form.rbtn_iec_3.Checked = True
        Assert.Equal("dlc11 dlc12 dlc13 dlc14 dlc15 dlc16a dlc21 dlc22 dlc23 dlc24 dlc31 dlc41 dlc42 dlc51" & String.Concat(Enumerable.Repeat(" dlc", 14)), Labels(form.g_power))
        Assert.Equal("dlc61a dlc62a dlc63a dlc64 dlc71a dlc72" & String.Concat(Enumerable.Repeat(" dlc", 8)), Labels(form.g_idling))
        Assert.Equal("dlc81_a dlc81_c dlc82a dlc dlc dlc dlc", Labels(form.g_parked))
        ' The IEC 3 typhoon string is empty, so all 14 typhoon boxes are blank.
        Assert.Equal(String.Join(" ", Enumerable.Repeat("dlc", 14)), Labels(form.g_typhoon))
        Assert.False(form.g_s.Enabled OrElse form.rbtn_typhoon.Enabled)
        For Each group In New GroupBox() {form.g_power, form.g_idling, form.g_parked}
            For Each box As CheckBox In group.Controls
                ' A box is enabled exactly when it carries a label.
                Assert.Equal(box.Text <> "dlc", box.Enabled)
                Assert.False(box.Checked)
            Next
        Next
    End Sub

    <Fact>
    Public Sub Each_case_option_enables_its_groups_and_unchecks_the_others()
        Dim form = NewForm()
        CaseBox(form, "dlc11").Checked = True
        CaseBox(form, "dlc61").Checked = True
        CaseBox(form, "dlc71b").Checked = True
        ' Choosing power unchecks dlc61 and dlc71b, because disabling a group clears its boxes.
        form.rbtn_power.Checked = True
        Assert.Equal({True, False, False, False}, {form.g_power.Enabled, form.g_idling.Enabled, form.g_parked.Enabled, form.g_typhoon.Enabled})
        Assert.Equal({True, False, False}, {CaseBox(form, "dlc11").Checked, CaseBox(form, "dlc61").Checked, CaseBox(form, "dlc71b").Checked})
        form.rbtn_idling.Checked = True
        Assert.Equal({False, True, False}, {form.g_power.Enabled, form.g_idling.Enabled, form.g_parked.Enabled})
        form.rbtn_parked.Checked = True
        Assert.Equal({False, False, True}, {form.g_power.Enabled, form.g_idling.Enabled, form.g_parked.Enabled})
        form.rbtn_typhoon.Checked = True
        Assert.Equal({False, False, False, True}, {form.g_power.Enabled, form.g_idling.Enabled, form.g_parked.Enabled, form.g_typhoon.Enabled})
        CaseBox(form, "dlct1").Checked = True
        ' Arbitrary disables the typhoon group and so unchecks dlct1.
        form.rbtn_arb.Checked = True
        Assert.Equal({True, True, True, False}, {form.g_power.Enabled, form.g_idling.Enabled, form.g_parked.Enabled, form.g_typhoon.Enabled})
        Assert.False(CaseBox(form, "dlct1").Checked)
    End Sub

    ' The inputs enabled: power, idling, parked, iced, xls, wind, earthquake, directory, Run.
    Private Function Inputs(ByVal form As DLC_generator.DLC_generator) As Boolean()
        ' A pair counts as enabled only when both its button and its text box are.
        Return {form.power_btn.Enabled And form.power_txt.Enabled, form.idling_btn.Enabled And form.idling_txt.Enabled,
                form.parked_btn.Enabled And form.parked_txt.Enabled, form.iced_btn.Enabled And form.iced_txt.Enabled,
                form.xls_btn.Enabled And form.xls_txt.Enabled, form.wind_btn.Enabled And form.wind_txt.Enabled,
                form.eqk_btn.Enabled And form.eqk_txt.Enabled, form.directory_btn.Enabled And form.directory_txt.Enabled, form.go_btn.Enabled}
    End Function

    <Fact>
    Public Sub Confirm_locks_the_selection_and_enables_the_inputs_the_checked_cases_need()
        Dim form = NewForm()
        CaseBox(form, "dlc14").Checked = True
        form.confirm_ck.Checked = True
        ' dlc14 runs on the power template and needs neither wind nor earthquake, so only power,
        ' workbook, directory and Run are enabled.
        Assert.Equal({True, False, False, False, True, False, False, True, True}, Inputs(form))
        Assert.False(form.g_power.Enabled OrElse form.g_standard.Enabled OrElse form.g_s.Enabled)
        form.confirm_ck.Checked = False
        Assert.Equal({False, False, False, False, False, False, False, False, False}, Inputs(form))
        ' Unchecking gives each locked control its saved state, while the typhoon group stays
        ' disabled as under Arbitrary.
        Assert.Equal({True, True, True, False}, {form.g_power.Enabled, form.g_standard.Enabled, form.g_s.Enabled, form.g_typhoon.Enabled})
        CaseBox(form, "dlc91").Checked = True
        CaseBox(form, "dlc96").Checked = True
        form.confirm_ck.Checked = True
        ' dlc91 adds the iced template and dlc96 keeps power; between them, the two generators ask
        ' for both the wind and the earthquake folders.
        Assert.Equal({True, False, False, True, True, True, True, True, True}, Inputs(form))
    End Sub

    ' Run hands a checked case the template of its own text box: dlc91 takes the iced one, and the
    ' other template boxes name no file.
    <Fact>
    Public Sub Run_gives_a_case_its_own_template_and_paths()
        Dim folder As String = NewFolder()
        Dim form = NewForm()
        WriteWorkbook(folder & "/cases.xlsx", New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
            {"DLC91", Rows(11, {Nothing, Nothing, "r1", 42, Nothing, 11, 9, 6, 8, 10, "s1", 0.2, 30, 630})}})
        ' The other templates name a missing file, so the run succeeds only if dlc91 is given
        ' iced_txt.
        For Each txt In New TextBox() {form.power_txt, form.idling_txt, form.parked_txt}
            txt.Text = folder & "/missing.$PJ"
        Next
        form.iced_txt.Text = Path.GetFullPath("data/iec_1_idling.$PJ")
        form.xls_txt.Text = folder & "/cases.xlsx"
        form.wind_txt.Text = "W:\wind"
        form.directory_txt.Text = folder
        RunCases(form, {"dlc91"})
        ' The wind file path joins the wind folder, the case's wind subfolder, the row's wind
        ' speed 42 and its wind file s1.
        Assert.Contains("WINDF" & vbTab & "W:\wind\DLC12(91_95)\42\s1.wnd", File.ReadAllText(folder & "/run/DLC91/r1/r1.$PJ"))
    End Sub

    <Fact>
    Public Sub A_browse_dialog_left_with_Cancel_keeps_the_path()
        Dim form = NewForm()
        form.confirm_ck.Checked = True
        For Each pair In {Tuple.Create(form.power_btn, form.power_txt), Tuple.Create(form.xls_btn, form.xls_txt), Tuple.Create(form.directory_btn, form.directory_txt)}
            ' Confirm with no case checked leaves the power pair disabled, so the button is
            ' enabled by hand before clicking.
            pair.Item1.Enabled = True
            pair.Item2.Text = "K:\kept"
            Assert.Equal(1, Answer(Sub() pair.Item1.PerformClick()))
            Assert.Equal("K:\kept", pair.Item2.Text)
        Next
    End Sub

    <Fact>
    Public Sub Record_input_information_keeps_the_paths_for_the_next_start()
        Dim folder As String = NewFolder()
        Directory.CreateDirectory(folder & "/subs")
        ' The form reads its saved paths from subs/One-Click.ini under the current directory,
        ' hence the change of directory below.
        File.WriteAllText(folder & "/subs/One-Click.ini", "[DLC_generator]" & vbCrLf & "power_path=P:\old.$PJ" & vbCrLf)
        Dim cwd As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = folder
        Try
            Dim form = NewForm()
            Assert.Equal("P:\old.$PJ", form.power_txt.Text)
            ' A path that the file does not hold is left empty.
            Assert.Equal("", form.directory_txt.Text)
            form.power_txt.Text = "P:\a b\power.$PJ"
            form.xls_txt.Text = "X:\cases.xlsm"
            form.btn_rii.PerformClick()
            Assert.StartsWith("Information is record at:", form.lb_record.Text)
            Dim again = NewForm()
            ' A path with a space comes back whole.
            Assert.Equal("P:\a b\power.$PJ", again.power_txt.Text)
            Assert.Equal("X:\cases.xlsm", again.xls_txt.Text)
        Finally
            Environment.CurrentDirectory = cwd
        End Try
    End Sub

End Class
