''' <summary>
''' Provides a Windows form for choosing input file and folder paths and for writing job list files
''' from folders of run inputs. Most handlers only forward the relevant controls to process_*
''' routines, which hold the working logic. At load, the eight path text boxes go to
''' process_read_rii, and btn_rii passes the same eight, plus lb_record, to process_write_rii. A
''' second workflow is handled entirely here: btn_get_dlc fills clb_dlc with the subfolders of
''' txt_runin, rbtn_y and rbtn_n tick or clear every entry, and btn_generator_joblist expands the
''' job template once for each run folder under each ticked entry.
''' </summary>
Public Class DLC_generator

    Dim str_version As String = "1.1"
    Dim enable_index As Integer = 0

    Private Sub DLC_generator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        process_read_rii(power_txt, idling_txt, parked_txt, iced_txt, xls_txt, wind_txt, eqk_txt, directory_txt)
        ' The IEC 1 group setup is applied here only when that button is checked at load; after
        ' that, rbtn_iec_1_CheckedChanged calls the same routine on each change.
        If rbtn_iec_1.Checked = True Then
            process_rbtn_iec_1(g_s, rbtn_iec_1, rbtn_arb, rbtn_typhoon, g_power, g_idling, g_parked, g_typhoon)
        End If
    End Sub
    'group select radio box trigger from  when select the IEC
    Private Sub rbtn_iec_1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtn_iec_1.CheckedChanged
        ' CheckedChanged fires both when the button gains its check and when it loses it, so
        ' rbtn_iec_1 is passed along for the routine to read its current state.
        process_rbtn_iec_1(g_s, rbtn_iec_1, rbtn_arb, rbtn_typhoon, g_power, g_idling, g_parked, g_typhoon)

    End Sub
    Private Sub rbtn_iec_3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtn_iec_3.CheckedChanged
        process_rbtn_iec_3(g_s, rbtn_iec_3, rbtn_arb, rbtn_typhoon, g_power, g_idling, g_parked, g_typhoon)
    End Sub

    Private Sub rbtn_arb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtn_arb.CheckedChanged
        process_rbtn_arb(rbtn_arb, g_power, g_idling, g_parked, g_typhoon)
    End Sub


    Private Sub rbtn_power_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtn_power.CheckedChanged
        process_rbtn_power(rbtn_power, g_power, g_idling, g_parked)
    End Sub

    Private Sub rbtn_idling_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtn_idling.CheckedChanged
        process_rbtn_idling(rbtn_idling, g_power, g_idling, g_parked)
    End Sub

    Private Sub rbtn_parked_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtn_parked.CheckedChanged
        process_rbtn_parked(rbtn_parked, g_power, g_idling, g_parked)
    End Sub
    Private Sub rbtn_typhoon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtn_typhoon.CheckedChanged
        process_rbtn_typhoon(rbtn_typhoon, g_power, g_idling, g_parked, g_typhoon)
    End Sub

    Private Sub confirm_ck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles confirm_ck.CheckedChanged
        ' process_confirm_ck receives every group, browse button, path text box and go_btn.
        process_confirm_ck(confirm_ck, g_1, g_2, g_power, g_idling, g_parked, g_typhoon, power_btn, idling_btn, parked_btn, iced_btn _
                          , xls_btn, wind_btn, eqk_btn, directory_btn, go_btn, power_txt, idling_txt, parked_txt, iced_txt, xls_txt _
                          , wind_txt, eqk_txt, directory_txt)
    End Sub

    Private Sub power_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles power_btn.Click
        process_power_btn(Open_power, power_txt)
    End Sub

    Private Sub idling_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles idling_btn.Click
        process_idling_btn(Open_idling, idling_txt)
    End Sub

    Private Sub parked_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles parked_btn.Click
        process_parked_btn(Open_parked, parked_txt)
    End Sub

    Private Sub iced_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles iced_btn.Click
        process_iced_btn(Open_iced, iced_txt)
    End Sub

    Private Sub xls_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xls_btn.Click
        process_xls_btn(Open_xls, xls_txt)
    End Sub

    Private Sub wind_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wind_btn.Click
        process_wind_btn(Folder_wind, wind_txt)
    End Sub

    Private Sub eqk_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles eqk_btn.Click
        process_eqk_btn(Folder_eqk, eqk_txt)
    End Sub

    Private Sub directory_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles directory_btn.Click
        process_directory_btn(Folder_directory, directory_txt)
    End Sub

    Private Sub go_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles go_btn.Click
        ' Besides the selection buttons, groups and path boxes, the DT Bladed combo box is passed;
        ' btn_generator_joblist reads the same combo as the Bladed path.
        process_go_btn(rbtn_iec_1, rbtn_iec_3, rbtn_elrotor, g_power, g_idling, g_parked, g_typhoon, power_txt, idling_txt, parked_txt, iced_txt _
                       , xls_txt, wind_txt, eqk_txt, directory_txt, cb_dtbladed)
    End Sub

    Private Sub btn_rii_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_rii.Click
        process_write_rii(power_txt, idling_txt, parked_txt, iced_txt, xls_txt, wind_txt, eqk_txt, directory_txt, lb_record)
    End Sub

    Private Sub wind_txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wind_txt.TextChanged

    End Sub

    Private Sub CheckBox15_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub idling_txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles idling_txt.TextChanged

    End Sub

    Private Sub CheckBox36_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox36.CheckedChanged

    End Sub

    Private Sub btn_get_dlc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_get_dlc.Click
        Dim file_temp() As String
        Dim runin_dir As String
        runin_dir = txt_runin.Text
        clb_dlc.Items.Clear()
        ' This throws if txt_runin does not name an existing folder, and the list has already been
        ' cleared by then.
        file_temp = IO.Directory.GetDirectories(runin_dir)
        Array.Sort(file_temp)
        For i = 0 To file_temp.Length - 1
            ' Each entry keeps only the folder name by cutting off the run-in path plus one
            ' separator. For example, "D:\in\DLC12" under "D:\in" becomes "DLC12". This assumes
            ' txt_runin has no trailing backslash; with one, the first letter of each name is
            ' lost.
            clb_dlc.Items.Add(file_temp(i).Substring(runin_dir.Length + 1))
        Next
    End Sub

    Private Sub rbtn_y_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtn_y.CheckedChanged
        ' Runs on both check and uncheck of rbtn_y and does not test Checked, so every item is
        ' ticked either way.
        For i = 0 To clb_dlc.Items.Count - 1
            clb_dlc.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub rbtn_n_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtn_n.CheckedChanged
        ' Like rbtn_y, this does not test Checked, so every item is cleared whenever the button's
        ' state changes.
        For i = 0 To clb_dlc.Items.Count - 1
            clb_dlc.SetItemChecked(i, False)
        Next
    End Sub
    'generator joblist
    Private Sub btn_generator_joblist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_generator_joblist.Click
        Dim runin As String
        Dim runout As String
        Dim Bladed_path As String
        Dim index_str As String
        Dim file_temp() As String
        Dim index_num As Integer
        Dim index_str_total As String
        Dim job_head As String
        Dim job_run As String
        Dim job_end As String
        job_run = txt_jobrun.Text
        job_head = txt_jobhead.Text
        job_end = txt_jobend.Text
        runin = txt_runin.Text
        Bladed_path = cb_dtbladed.Text
        ' CreateDirectory does nothing if "Job Lists" already exists, so repeated runs reuse the
        ' folder.
        runout = txt_batch_out.Text + "\Job Lists"
        IO.Directory.CreateDirectory(runout)
        For i = 0 To clb_dlc.Items.Count - 1
            index_str = ""
            index_str_total = ""
            ' Numbering restarts at 1 for each ticked entry, so every job list file counts its own
            ' runs from 1.
            index_num = 1
            If clb_dlc.GetItemCheckState(i) = CheckState.Checked Then 'when index_str_02, must transfer check dlc folder.
                file_temp = IO.Directory.GetDirectories(runin + "\" & clb_dlc.Items(i))
                ' Run ids follow the order of the run folders' names.
                Array.Sort(file_temp)
                ' Each run folder expands txt_jobrun once. For runin "D:\runs", entry "DLC13" and
                ' folder "D:\runs\DLC13\r0001": index_str_01 becomes the running number, 03
                ' becomes the Bladed combo text, 04 and 05 become the full folder path, 06 becomes
                ' "DLC13\r0001", and 07 becomes the bare run folder name. Any placeholder missing
                ' from the template is simply not filled.
                For index_Run = 0 To file_temp.Length - 1
                    index_str = job_run
                    index_str = index_str.Replace("index_str_01", index_num)
                    index_str = index_str.Replace("index_str_02", file_temp(index_Run).Substring((runin + "\" & clb_dlc.Items(i)).Length + 1)) 'Icing\freezing-rain_elrotor1.6\r0021\r0021.$PJ
                    index_str = index_str.Replace("index_str_03", Bladed_path)
                    index_str = index_str.Replace("index_str_04", file_temp(index_Run))
                    index_str = index_str.Replace("index_str_05", file_temp(index_Run))
                    index_str = index_str.Replace("index_str_06", clb_dlc.Items(i) & "\" & file_temp(index_Run).Substring((runin + "\" & clb_dlc.Items(i)).Length + 1))
                    index_str = index_str.Replace("index_str_07", file_temp(index_Run).Substring((runin + "\" & clb_dlc.Items(i)).Length + 1))
                    index_str_total = index_str_total + index_str + vbCrLf
                    index_num += 1
                Next
                ' Every run line already ends in CRLF, so the head and its CRLF come first and
                ' job_end follows the last run with no newline added. An entry with no run folders
                ' yields just the head, a CRLF and the end text.
                index_str_total = job_head + vbCrLf + index_str_total + job_end
                ' WriteAllText replaces any existing file, so each entry's list is rewritten in
                ' full on every click.
                IO.File.WriteAllText(runout + "\" & clb_dlc.Items(i) & ".joblist", index_str_total)
            End If
        Next
        MsgBox("done!!")
    End Sub
End Class
