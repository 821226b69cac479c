''' <summary>
''' The form's selection of cases and its Run. The case boxes of each group are labelled, in their
''' Controls order, with the cases of the checked standard below. A case runs the generator
''' process_[label]_iec_1 (or _iec_3) on the group's template: power P, idling I, parked K,
''' typhoon I, unless ":X" names another (P power, I idling, K parked, C iced).
''' </summary>
Module dlc_form
    ''' <summary>
    ''' One space-separated string per group, in the order power, idling, parked, typhoon, which
    ''' process_standard pairs with the group boxes by index. A label may end in ":X" to pick a
    ''' template other than its group's default, so "dlc91:C" in the idling string runs on the iced
    ''' template.
    ''' </summary>
    Private ReadOnly cases_iec_1() As String = {
        "dlc11 dlc12 dlc13 dlc14 dlc15 dlc21 dlc21a dlc21b dlc21c dlc21d dlc22 dlc22a dlc22b dlc22c dlc22d dlc23 dlc24 dlc24a dlc24b dlc24c dlc24d dlc25 dlc31 dlc32 dlc33 dlc41 dlc42 dlc51",
        "dlc61 dlc62 dlc63 dlc64 dlc71a dlc91:C dlc95:P dlc96:P dlc97",
        "dlc71b dlc81a dlc81c dlc82b",
        "dlct1:P dlct2:P dlct3:P dlct4:P dlct5 dlct6 dlct7 dlct8 dlct9 dlct10 dlct11 dlct12 dlct13a dlct13b"}
    ''' <summary>
    ''' The typhoon string is empty, and splitting it with RemoveEmptyEntries yields no labels, so
    ''' under IEC 3 every typhoon box is blanked and disabled.
    ''' </summary>
    Private ReadOnly cases_iec_3() As String = {
        "dlc11 dlc12 dlc13 dlc14 dlc15 dlc16a dlc21 dlc22 dlc23 dlc24 dlc31 dlc41 dlc42 dlc51",
        "dlc61a dlc62a dlc63a dlc64 dlc71a dlc72",
        "dlc81_a dlc81_c dlc82a",
        ""}
    ''' <summary>
    ''' Character i is the default template letter of group i; an explicit ":X" on a label overrides
    ''' it.
    ''' </summary>
    Private Const group_templates As String = "PIKI"
    ''' <summary>
    ''' The position of a template letter indexes both the template text boxes in process_go_btn and
    ''' the first four input pairs in process_confirm_ck; for example "C" is at 3, the iced pair.
    ''' </summary>
    Private Const templates As String = "PIKC"

    ' The Enabled state of the selection's controls while Confirm locks them.
    Private ReadOnly locked As New Dictionary(Of Control, Boolean)
    ''' <summary>
    ''' Filled once by the first process_generator call and reused after that, with names compared
    ''' without regard to case.
    ''' </summary>
    Private generators As Dictionary(Of String, Reflection.MethodInfo)

    ''' <summary>
    ''' Acts only while the IEC 1 button is checked; passing True keeps g_s and the typhoon option
    ''' usable, since this standard has typhoon cases.
    ''' </summary>
    Public Sub process_rbtn_iec_1(ByVal g_s As GroupBox, ByVal rbtn_iec_1 As RadioButton, ByVal rbtn_arb As RadioButton, ByVal rbtn_typhoon As RadioButton, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox, ByVal g_typhoon As GroupBox)
        If rbtn_iec_1.Checked Then
            process_standard(cases_iec_1, "_iec_1", True, g_s, rbtn_arb, rbtn_typhoon, g_power, g_idling, g_parked, g_typhoon)
        End If
    End Sub

    ''' <summary>
    ''' Passes False because the IEC 3 typhoon list is empty, so g_s and the typhoon option are
    ''' disabled.
    ''' </summary>
    Public Sub process_rbtn_iec_3(ByVal g_s As GroupBox, ByVal rbtn_iec_3 As RadioButton, ByVal rbtn_arb As RadioButton, ByVal rbtn_typhoon As RadioButton, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox, ByVal g_typhoon As GroupBox)
        If rbtn_iec_3.Checked Then
            process_standard(cases_iec_3, "_iec_3", False, g_s, rbtn_arb, rbtn_typhoon, g_power, g_idling, g_parked, g_typhoon)
        End If
    End Sub

    ' Labels the boxes and keeps in each Tag the case's generator and template; a box with no case
    ' is "dlc", unchecked and disabled. Then the Arbitrary option is applied.
    Private Sub process_standard(ByVal cases() As String, ByVal standard As String, ByVal options As Boolean, ByVal g_s As GroupBox, ByVal rbtn_arb As RadioButton, ByVal rbtn_typhoon As RadioButton, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox, ByVal g_typhoon As GroupBox)
        ' This order must match the index of the case strings and the characters of
        ' group_templates.
        Dim groups() As GroupBox = {g_power, g_idling, g_parked, g_typhoon}
        For i = 0 To groups.Length - 1
            Dim labels() As String = cases(i).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim j As Integer = 0
            ' Every control in a group is cast to CheckBox, so a group may hold only check boxes;
            ' label j goes to the j-th box in Controls order.
            For Each box As CheckBox In groups(i).Controls
                If j < labels.Length Then
                    ' Appending the group default before splitting makes label(1) the explicit
                    ' letter when there is one: "dlc11" in power becomes "dlc11:P", giving
                    ' {"dlc11", "P"}, while "dlc91:C" in idling becomes "dlc91:C:I", giving
                    ' {"dlc91", "C", "I"}, whose second item is C.
                    Dim label() As String = (labels(j) & ":" & group_templates(i)).Split(":"c)
                    box.Text = label(0)
                    ' Tag holds the base generator name, e.g. "process_dlc91_iec_1", and the
                    ' template letter; Confirm and Run read both, and Run may add a _v48 or _swt
                    ' suffix to the name.
                    box.Tag = New String() {"process_" & label(0) & standard, label(1)}
                    ' A box that receives a label keeps its Checked state, so a case checked
                    ' before a change of standard stays checked if its box is still labelled.
                    box.Enabled = True
                Else
                    ' Confirm and Run test for a Tag of Nothing to skip a box, and unchecking
                    ' keeps such a box out of any selection.
                    box.Text = "dlc"
                    box.Tag = Nothing
                    box.Checked = False
                    box.Enabled = False
                End If
                j += 1
            Next
        Next
        g_s.Enabled = options
        ' Setting Checked may change nothing when Arbitrary was already checked, so the call below
        ' applies its group states directly.
        rbtn_arb.Checked = True
        rbtn_typhoon.Enabled = options
        process_rbtn_arb(rbtn_arb, g_power, g_idling, g_parked, g_typhoon)
    End Sub

    ' A group that is disabled has its boxes unchecked, so a checked box is always one that can run.
    Private Sub process_group(ByVal group As GroupBox, ByVal enabled As Boolean)
        group.Enabled = enabled
        ' Only disabling touches Checked; enabling a group leaves its boxes as they were.
        If Not enabled Then
            For Each box As CheckBox In group.Controls
                box.Checked = False
            Next
        End If
    End Sub

    Public Sub process_rbtn_arb(ByVal rbtn_arb As RadioButton, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox, ByVal g_typhoon As GroupBox)
        ' Arbitrary allows any mix of power, idling and parked cases but clears and locks the
        ' typhoon group.
        If rbtn_arb.Checked Then
            process_group(g_power, True)
            process_group(g_idling, True)
            process_group(g_parked, True)
            process_group(g_typhoon, False)
        End If
    End Sub

    Public Sub process_rbtn_power(ByVal rbtn_power As RadioButton, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox)
        ' The power, idling and parked options each enable their own group alone and leave
        ' g_typhoon unchanged.
        If rbtn_power.Checked Then
            process_group(g_power, True)
            process_group(g_idling, False)
            process_group(g_parked, False)
        End If
    End Sub

    Public Sub process_rbtn_idling(ByVal rbtn_idling As RadioButton, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox)
        If rbtn_idling.Checked Then
            process_group(g_power, False)
            process_group(g_idling, True)
            process_group(g_parked, False)
        End If
    End Sub

    Public Sub process_rbtn_parked(ByVal rbtn_parked As RadioButton, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox)
        If rbtn_parked.Checked Then
            process_group(g_power, False)
            process_group(g_idling, False)
            process_group(g_parked, True)
        End If
    End Sub

    Public Sub process_rbtn_typhoon(ByVal rbtn_typhoon As RadioButton, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox, ByVal g_typhoon As GroupBox)
        ' While the typhoon option is checked, only typhoon cases can be chosen.
        If rbtn_typhoon.Checked Then
            process_group(g_power, False)
            process_group(g_idling, False)
            process_group(g_parked, False)
        End If
        ' This runs for both states, so unchecking the typhoon option also clears and disables the
        ' typhoon boxes; the other groups are not re-enabled here.
        process_group(g_typhoon, rbtn_typhoon.Checked)
    End Sub

    ' Checked: locks the selection and enables the inputs that the checked cases need, with Run.
    ' Unchecked: disables them again and gives the selection back its state.
    Public Sub process_confirm_ck(ByVal confirm_ck As CheckBox, ByVal g_1 As GroupBox, ByVal g_2 As GroupBox, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox, ByVal g_typhoon As GroupBox, ByVal power_btn As Button, ByVal idling_btn As Button, ByVal parked_btn As Button, ByVal iced_btn As Button _
                                  , ByVal xls_btn As Button, ByVal wind_btn As Button, ByVal eqk_btn As Button, ByVal directory_btn As Button, ByVal go_btn As Button, ByVal power_txt As TextBox, ByVal idling_txt As TextBox, ByVal parked_txt As TextBox, ByVal iced_txt As TextBox, ByVal xls_txt As TextBox _
                                  , ByVal wind_txt As TextBox, ByVal eqk_txt As TextBox, ByVal directory_txt As TextBox)
        ' Buttons and text boxes come in pairs, and pair n follows needed(n): 0 power, 1 idling, 2
        ' parked, 3 iced (the order of templates), 4 workbook, 5 wind, 6 earthquake, 7 directory.
        Dim inputs() As Control = {power_btn, power_txt, idling_btn, idling_txt, parked_btn, parked_txt, iced_btn, iced_txt, xls_btn, xls_txt, wind_btn, wind_txt, eqk_btn, eqk_txt, directory_btn, directory_txt}
        ' Eight flags start as False, so unchecking Confirm leaves every input disabled.
        Dim needed As Boolean() = New Boolean(7) {}
        For Each c As Control In g_1.Controls
            If c IsNot confirm_ck Then
                If confirm_ck.Checked Then
                    ' The Enabled state is saved before disabling, so that unchecking restores
                    ' each control as it was rather than simply enabling it.
                    locked(c) = c.Enabled
                    c.Enabled = False
                ElseIf locked.ContainsKey(c) Then
                    c.Enabled = locked(c)
                    locked.Remove(c)
                End If
            End If
        Next
        If confirm_ck.Checked Then
            ' Every selection needs the workbook and the output directory.
            needed(4) = True
            needed(7) = True
            For Each group In New GroupBox() {g_power, g_idling, g_parked, g_typhoon}
                For Each box As CheckBox In group.Controls
                    If box.Checked AndAlso box.Tag IsNot Nothing Then
                        ' The template letter picks the pair: dlc91 carries "C", at index 3, so
                        ' the iced inputs are enabled.
                        needed(templates.IndexOf(box.Tag(1))) = True
                        ' The wind and earthquake inputs are needed only when the base generator
                        ' named in the Tag declares a wind_go or eqk_go parameter; a _v48 or _swt
                        ' variant is not consulted here.
                        For Each parameter In process_generator(box.Tag(0)).GetParameters()
                            If parameter.Name = "wind_go" Then needed(5) = True
                            If parameter.Name = "eqk_go" Then needed(6) = True
                        Next
                    End If
                Next
            Next
        End If
        For i = 0 To inputs.Length - 1
            ' Integer division maps inputs 0 and 1 to needed(0) and inputs 14 and 15 to needed(7).
            inputs(i).Enabled = needed(i \ 2)
        Next
        ' Run can be used only while the selection is locked.
        go_btn.Enabled = confirm_ck.Checked
    End Sub

    ' The case generators (process_dlc*_iec_*) of this program, by name.
    Private Function process_generator(ByVal name As String) As Reflection.MethodInfo
        ' The scan covers every type of the assembly for public shared methods whose names start
        ' with process_dlc, which includes members of modules; a later method with the same name
        ' replaces an earlier one.
        If generators Is Nothing Then
            generators = New Dictionary(Of String, Reflection.MethodInfo)(StringComparer.OrdinalIgnoreCase)
            For Each t In GetType(dlc_form).Assembly.GetTypes()
                For Each m In t.GetMethods(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                    If m.Name.StartsWith("process_dlc") Then generators(m.Name) = m
                Next
            Next
        End If
        Dim generator As Reflection.MethodInfo = Nothing
        ' An unknown name returns Nothing, which process_go_btn uses to test whether a _v48 or
        ' _swt variant exists.
        generators.TryGetValue(name, generator)
        Return generator
    End Function

    Private Sub process_open_file(ByVal dialog As OpenFileDialog, ByVal filter As String, ByVal txt As TextBox)
        dialog.Filter = filter
        ' The path is written only on OK, so Cancel leaves the text box as it was.
        If dialog.ShowDialog() = DialogResult.OK Then
            txt.Text = dialog.FileName
        End If
    End Sub

    Private Sub process_open_folder(ByVal dialog As FolderBrowserDialog, ByVal txt As TextBox)
        If dialog.ShowDialog() = DialogResult.OK Then
            txt.Text = dialog.SelectedPath
        End If
    End Sub

    Public Sub process_power_btn(ByVal Open_power As OpenFileDialog, ByVal power_txt As TextBox)
        process_open_file(Open_power, "Project files (*.$PJ)|*.$PJ", power_txt)
    End Sub

    Public Sub process_idling_btn(ByVal Open_idling As OpenFileDialog, ByVal idling_txt As TextBox)
        process_open_file(Open_idling, "Project files (*.$PJ)|*.$PJ", idling_txt)
    End Sub

    Public Sub process_parked_btn(ByVal Open_parked As OpenFileDialog, ByVal parked_txt As TextBox)
        process_open_file(Open_parked, "Project files (*.$PJ)|*.$PJ", parked_txt)
    End Sub

    Public Sub process_iced_btn(ByVal Open_iced As OpenFileDialog, ByVal iced_txt As TextBox)
        process_open_file(Open_iced, "Project files (*.$PJ)|*.$PJ", iced_txt)
    End Sub

    Public Sub process_xls_btn(ByVal Open_xls As OpenFileDialog, ByVal xls_txt As TextBox)
        process_open_file(Open_xls, "Workbooks (*.xlsm;*.xlsx;*.xls)|*.xlsm;*.xlsx;*.xls", xls_txt)
    End Sub

    Public Sub process_wind_btn(ByVal Folder_wind As FolderBrowserDialog, ByVal wind_txt As TextBox)
        process_open_folder(Folder_wind, wind_txt)
    End Sub

    Public Sub process_eqk_btn(ByVal Folder_eqk As FolderBrowserDialog, ByVal eqk_txt As TextBox)
        process_open_folder(Folder_eqk, eqk_txt)
    End Sub

    Public Sub process_directory_btn(ByVal Folder_directory As FolderBrowserDialog, ByVal directory_txt As TextBox)
        process_open_folder(Folder_directory, directory_txt)
    End Sub

    ' Runs the generator of every checked case, group by group in Controls order. Under SWT (Elrotor
    ' not checked) a case with an _swt generator runs that one, and with a Bladed 4.8 path a case
    ' with a _v48 generator runs that one.
    Public Sub process_go_btn(ByVal rbtn_iec_1 As RadioButton, ByVal rbtn_iec_3 As RadioButton, ByVal rbtn_elrotor As RadioButton, ByVal g_power As GroupBox, ByVal g_idling As GroupBox, ByVal g_parked As GroupBox, ByVal g_typhoon As GroupBox, ByVal power_txt As TextBox, ByVal idling_txt As TextBox, ByVal parked_txt As TextBox, ByVal iced_txt As TextBox _
                              , ByVal xls_txt As TextBox, ByVal wind_txt As TextBox, ByVal eqk_txt As TextBox, ByVal directory_txt As TextBox, ByVal cb_dtbladed As TextBox)
        ' This follows the order of templates, so the index of a letter picks the text box: "P" is
        ' 0 for power and "C" is 3 for iced.
        Dim template_txt() As TextBox = {power_txt, idling_txt, parked_txt, iced_txt}
        For Each group In New GroupBox() {g_power, g_idling, g_parked, g_typhoon}
            For Each box As CheckBox In group.Controls
                If box.Checked AndAlso box.Tag IsNot Nothing Then
                    Dim name As String = box.Tag(0)
                    ' The _v48 test comes first, and the _swt test then probes the name it left:
                    ' once a _v48 variant is chosen, only a name ending _v48_swt can follow, and a
                    ' plain _swt variant is not used.
                    If cb_dtbladed.Text.Contains("4.8") AndAlso process_generator(name & "_v48") IsNot Nothing Then name &= "_v48"
                    If Not rbtn_elrotor.Checked AndAlso process_generator(name & "_swt") IsNot Nothing Then name &= "_swt"
                    Dim generator As Reflection.MethodInfo = process_generator(name)
                    Dim args As New List(Of Object)
                    ' Arguments follow the generator's own parameter order and are matched by
                    ' name; each parameter must be one of these five names, since no argument is
                    ' added for any other.
                    For Each parameter In generator.GetParameters()
                        Select Case parameter.Name
                            ' The case's template letter picks the text box, so dlc91 with "C"
                            ' gets iced_txt whatever its group.
                            Case "pj_go" : args.Add(template_txt(templates.IndexOf(box.Tag(1))).Text)
                            Case "excel_go" : args.Add(xls_txt.Text)
                            Case "wind_go" : args.Add(wind_txt.Text)
                            Case "eqk_go" : args.Add(eqk_txt.Text)
                            Case "out_go" : args.Add(directory_txt.Text)
                        End Select
                    Next
                    Try
                        ' Generators are shared methods, so the target is Nothing.
                        generator.Invoke(Nothing, args.ToArray())
                    Catch ex As Reflection.TargetInvocationException
                        ' Invoke wraps a generator's exception in TargetInvocationException;
                        ' rethrowing the inner one through ExceptionDispatchInfo keeps its type
                        ' and stack trace, so callers see, for example, the COMException itself.
                        ' The first failure ends the loop, so later cases are not run.
                        Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                    End Try
                End If
            Next
        Next
        ' This is reached only when every checked case ran without an exception.
        MsgBox("done!!")
    End Sub

End Module
