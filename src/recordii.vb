''' <summary>
''' Saves the eight path fields of a form to the DLC_generator section of subs\One-Click.ini under
''' the current directory and loads them back through the Windows profile-string functions from
''' kernel32. WriteINI and GetINI wrap those calls. process_write_rii stores each text box under its
''' own key and then shows a timestamp on the label, while process_read_rii reads the same keys back
''' into the same boxes. The key names in both routines must stay paired, because a value is only
''' found by a read using the name it was written under.
''' </summary>
Module recordii

    ''' <summary>
    ''' The ANSI aliases mean strings cross as single-byte text.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Returns the Win32 result, which is nonzero on success; the callers here ignore it.
    ''' </summary>
    Public Function WriteINI(ByVal Section As String, ByVal KeyName As String, ByVal Value As String, ByVal FileName As String) As Long

        WriteINI = WritePrivateProfileString(Section, KeyName, Value, FileName)

    End Function
    ''' <summary>
    ''' Gives the API a 256-character buffer and cuts the result at the first null, so values longer
    ''' than 255 characters come back truncated. A missing key yields lpDefault instead.
    ''' </summary>
    Public Function GetINI(ByVal Section As String, ByVal KeyName As String, ByVal lpDefault As String, ByVal FileName As String) As String
        Dim temp As String

        ' The buffer must be pre-filled to full length because the API writes into it in place,
        ' with its size taken from Len.
        temp = LSet(vbNullChar, 256)
        GetPrivateProfileString(Section, KeyName, lpDefault, temp, Len(temp), FileName)
        GetINI = Left(temp, InStr(temp, vbNullChar) - 1)

    End Function

    Public Sub process_write_rii(ByVal power_txt As System.Windows.Forms.TextBox, ByVal idling_txt As System.Windows.Forms.TextBox, ByVal parked_txt As System.Windows.Forms.TextBox, ByVal iced_txt As System.Windows.Forms.TextBox, ByVal xls_txt As System.Windows.Forms.TextBox, ByVal wind_txt As System.Windows.Forms.TextBox, ByVal eqk_txt As System.Windows.Forms.TextBox, ByVal directory_txt As System.Windows.Forms.TextBox, ByVal lb_record As System.Windows.Forms.Label)
        WriteINI("DLC_generator", "power_path", power_txt.Text, System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        WriteINI("DLC_generator", "idling_path", idling_txt.Text, System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        WriteINI("DLC_generator", "parked_path", parked_txt.Text, System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        WriteINI("DLC_generator", "iced_path", iced_txt.Text, System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        WriteINI("DLC_generator", "xls_path", xls_txt.Text, System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        WriteINI("DLC_generator", "wind_path", wind_txt.Text, System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        WriteINI("DLC_generator", "eqk_path", eqk_txt.Text, System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        WriteINI("DLC_generator", "dir_path", directory_txt.Text, System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")

        lb_record.Visible = True
        lb_record.Text = "Information is record at:" & vbCrLf & Now
        lb_record.ForeColor = Color.BlueViolet

    End Sub
    ''' <summary>
    ''' An empty default leaves a box blank when its key or the whole file is missing.
    ''' </summary>
    Public Sub process_read_rii(ByVal power_txt As System.Windows.Forms.TextBox, ByVal idling_txt As System.Windows.Forms.TextBox, ByVal parked_txt As System.Windows.Forms.TextBox, ByVal iced_txt As System.Windows.Forms.TextBox, ByVal xls_txt As System.Windows.Forms.TextBox, ByVal wind_txt As System.Windows.Forms.TextBox, ByVal eqk_txt As System.Windows.Forms.TextBox, ByVal directory_txt As System.Windows.Forms.TextBox)
        power_txt.Text = GetINI("DLC_generator", "power_path", "", System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        idling_txt.Text = GetINI("DLC_generator", "idling_path", "", System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        parked_txt.Text = GetINI("DLC_generator", "parked_path", "", System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        iced_txt.Text = GetINI("DLC_generator", "iced_path", "", System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        xls_txt.Text = GetINI("DLC_generator", "xls_path", "", System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        wind_txt.Text = GetINI("DLC_generator", "wind_path", "", System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        eqk_txt.Text = GetINI("DLC_generator", "eqk_path", "", System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")
        directory_txt.Text = GetINI("DLC_generator", "dir_path", "", System.IO.Directory.GetCurrentDirectory & "\subs\One-Click.ini")

    End Sub

End Module
