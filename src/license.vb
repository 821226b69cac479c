Option Strict Off

Module license

    ''' <summary>
    ''' Sets enable_index to 1 only when the key file's version text and computer name match and its
    ''' day allowance has not run out. Every failure sets it to 0 after a message. When the file is
    ''' missing, only a message is shown and enable_index keeps the caller's value.
    ''' </summary>
    Public Sub process_call_license(ByVal str_version As String, ByRef enable_index As Integer)
        Dim str_path, str_name_compute, str_version_key, str_name As String
        Dim arr_time, arr_time_now As Integer()
        Dim arr_time_diff As Integer
        Dim int_expired As Integer

        str_path = System.IO.Directory.GetCurrentDirectory & "\subs\key.key"
        str_version_key = "" : str_name = "" : ReDim arr_time(0) : int_expired = 0
        str_name_compute = System.Windows.Forms.SystemInformation.ComputerName

        ReDim arr_time_now(5)
        arr_time_now(0) = Now.Year
        arr_time_now(1) = Now.Month
        arr_time_now(2) = Now.Day
        arr_time_now(3) = Now.Hour
        arr_time_now(4) = Now.Minute
        arr_time_now(5) = Now.Second

        If System.IO.File.Exists(str_path) Then
            Call process_read_license(str_path, str_version_key, str_name, arr_time, int_expired)

            ' The stored version is rebuilt from two integers as "major.minor", so str_version
            ' must have no leading zeros to match; for example "2.05" never equals "2.5".
            If str_version_key <> str_version Then
                MsgBox("License's version is not matched !")
                enable_index = 0
            ElseIf str_name <> str_name_compute Then
                MsgBox("License's IP is not matched !")
                enable_index = 0
            Else
                ' An allowance of 0 is what the expiry branch below writes back, so later runs
                ' stop here.
                If int_expired = 0 Then
                    MsgBox("License is expired !")
                    enable_index = 0
                Else
                    ' Above 30, diff is one less than the allowance, so the comparison below
                    ' always passes and no date arithmetic runs.
                    If int_expired > 30 Then
                        arr_time_diff = int_expired - 1
                    Else
                        ' Only indices 0 to 2 feed the day count, so of these branches only the
                        ' hour one, which adds a day, changes the result; for example, a later
                        ' current hour with current minute and second not later than the stored
                        ' ones counts one extra day.
                        If arr_time_now(5) - arr_time(5) > 0 Then
                            arr_time_now(4) = arr_time_now(4) + 1
                        ElseIf arr_time_now(4) - arr_time(4) > 0 Then
                            arr_time_now(3) = arr_time_now(3) + 1
                        ElseIf arr_time_now(3) - arr_time(3) > 0 Then
                            arr_time_now(2) = arr_time_now(2) + 1
                        End If
                        ' This is an approximate day count using 365-day years and 30-day months;
                        ' for example, the same year, stored month 3 day 10 and current month 4
                        ' day 5 give 0 + 30 - 5 = 25.
                        arr_time_diff = (arr_time_now(0) - arr_time(0)) * 365 + (arr_time_now(1) - arr_time(1)) * 30 + (arr_time_now(2) - arr_time(2))
                    End If
                    If arr_time_diff > int_expired Then
                        ' Rewrites the key with allowance 0 and the current time.
                        Call process_write_license(0, str_version)
                        MsgBox("License is expired !")
                        enable_index = 0
                    Else
                        enable_index = 1
                    End If
                End If
            End If

        Else
            MsgBox("Lisence is not found !")
        End If
    End Sub
    ''' <summary>
    ''' Reads the layout written by process_write_license. It has six Int32 header values, then
    ''' NL*NL1 one-byte chars ending in the allowance, then NL2 groups of NL Int32s, then NL3 groups
    ''' of NL1 chars. Each read seeks to the first entry of a group, which holds the real value, and
    ''' skips the random filler.
    ''' </summary>
    Public Sub process_read_license(ByVal path_key As String, ByRef ls_version As String, ByRef ls_name As String, ByRef ls_time As Integer(), ByRef ls_expired As Integer)
        Dim fs As System.IO.FileStream
        Dim br As System.IO.BinaryReader
        Dim int_AL_expired As Integer
        Dim int_i, int_j, int_NL, int_NL1, int_NL2, int_NL3, int_NL4, int_AXL As Integer
        Dim str_name As String
        Dim byte_time As Integer
        Dim byte_expired As Char

        str_name = ""
        fs = New System.IO.FileStream(path_key, IO.FileMode.Open, IO.FileAccess.Read)
        br = New System.IO.BinaryReader(fs)
        br.BaseStream.Position = 0
        int_NL = br.ReadInt32 : int_NL1 = br.ReadInt32 : int_NL2 = br.ReadInt32 : int_NL3 = br.ReadInt32 : int_NL4 = br.ReadInt32 : int_AXL = br.ReadInt32

        ' The header takes 24 bytes, so the allowance is the last padding byte; for example, NL 3
        ' and NL1 4 put it at 24 + 12 - 1 = 35.
        br.BaseStream.Position = 24 + int_NL * int_NL1 - 1
        byte_expired = br.ReadChar : int_AL_expired = CInt(Asc(byte_expired))

        ReDim ls_time(int_NL2 - 1)
        For int_i = 0 To int_NL2 - 1
            ' Each time group spans 4*NL bytes; with NL 3 the month is read 12 bytes after the
            ' year.
            br.BaseStream.Position = 24 + int_NL * int_NL1 + int_i * (int_NL * 4)
            byte_time = br.ReadInt32
            ls_time(int_i) = CInt(byte_time)
        Next
        For int_j = 0 To int_NL3 - 1
            br.BaseStream.Position = 24 + int_NL * int_NL1 + 4 * int_NL * int_NL2 + int_j * int_NL1
            str_name = str_name & CStr(br.ReadChar)
        Next

        br.Close() : fs.Close()
        ls_version = CStr(int_NL4) & "." & CStr(int_AXL) : ls_name = str_name : ls_expired = int_AL_expired
    End Sub
    ''' <summary>
    ''' Replaces subs\key.key with a key holding this computer's name, the current time and the
    ''' given allowance. The real values are hidden among random filler whose group sizes go in the
    ''' header so process_read_license can find them.
    ''' </summary>
    Public Sub process_write_license(ByVal ls_expired As Integer, ByVal str_version As String)
        Dim int_i, int_j, int_NLR, int_NR2, int_NR3, int_NR4, int_NR, int_NR5, int_NR6, int_NR7, int_NR8 As Integer
        Dim arr_gr, arr_nb_reminder As Integer()
        Dim arr_NR2, arr_I3, arr_NR As Integer()
        Dim arr_gr1, arr_Ex, arr_R2 As Char()
        Dim str_name As String
        Dim bw As IO.BinaryWriter
        Dim fs As System.IO.FileStream

        ReDim arr_gr(5)
        arr_gr(0) = Now.Year
        arr_gr(1) = Now.Month
        arr_gr(2) = Now.Day
        arr_gr(3) = Now.Hour
        arr_gr(4) = Now.Minute
        arr_gr(5) = Now.Second

        ' Both names share one array; the later ReDim gives arr_nb_reminder a new array, so arr_gr
        ' still reports length 6 to the header.
        arr_nb_reminder = arr_gr
        str_name = System.Windows.Forms.SystemInformation.ComputerName
        ' Each growing array keeps an unused slot at index 0, which is why the write loops start
        ' at 1.
        ReDim arr_NR2(0)
        Randomize()
        ' Int of a value in [2, 12) gives a group size of 2 to 11, so each real value has at least
        ' one filler entry.
        int_NLR = Int(Rnd() * 10 + 2)
        'Next processing handles with Time
        For int_NR = 0 To arr_nb_reminder.Length - 1
            For int_i = 1 To int_NLR
                ReDim Preserve arr_NR2(arr_NR2.Length)
                If int_i = 1 Then
                    arr_NR2(arr_NR2.Length - 1) = arr_nb_reminder(int_NR)
                Else
                    Randomize()
                    arr_NR2(arr_NR2.Length - 1) = Int(Rnd() * 3000 + 1)
                End If
            Next
        Next

        arr_gr1 = CStr(str_name)
        ReDim arr_Ex(0)
        Randomize()
        int_NR2 = Int(Rnd() * 10 + 2)
        'Next processing handles with IS/IP
        For int_NR3 = 0 To arr_gr1.Length - 1
            For int_j = 1 To int_NR2
                ReDim Preserve arr_Ex(arr_Ex.Length)
                If int_j = 1 Then
                    arr_Ex(arr_Ex.Length - 1) = arr_gr1(int_NR3)
                Else
                    Randomize()
                    ' Filler codes of 1 to 125 stay one byte each when written, which keeps the
                    ' reader's byte offsets valid.
                    arr_Ex(arr_Ex.Length - 1) = Chr(Int(Rnd() * 125 + 1))
                End If
            Next
        Next

        ReDim arr_R2(0)
        ' The block is NLR*NR2 chars long, so the reader can locate its last char, the allowance,
        ' from the header alone.
        For int_NR4 = 1 To int_NLR * int_NR2
            ReDim Preserve arr_R2(arr_R2.Length)
            If int_NR4 < int_NLR * int_NR2 Then
                Randomize()
                arr_R2(arr_R2.Length - 1) = Chr(Int(Rnd() * 125 + 1))
            Else
                arr_R2(arr_R2.Length - 1) = Chr(ls_expired)
            End If
        Next

        ReDim arr_nb_reminder(1)
        ' Splits at the first dot; without a dot, IndexOf returns -1 and Substring throws.
        arr_nb_reminder(0) = CInt(Int(str_version.Substring(0, str_version.IndexOf("."))))
        arr_nb_reminder(1) = CInt(Int(str_version.Substring(str_version.IndexOf(".") + 1, str_version.Length - str_version.IndexOf(".") - 1)))

        Randomize()
        ReDim arr_I3(5)
        arr_I3(0) = int_NLR
        arr_I3(1) = int_NR2
        arr_I3(2) = arr_gr.Length
        arr_I3(3) = arr_gr1.Length
        arr_I3(4) = arr_nb_reminder(0)
        arr_I3(5) = arr_nb_reminder(1)
        arr_NR = arr_I3

        fs = New System.IO.FileStream(System.IO.Directory.GetCurrentDirectory & "\subs\key.key", IO.FileMode.Create, IO.FileAccess.Write)
        bw = New IO.BinaryWriter(fs)
        For int_NR5 = 0 To arr_NR.Length - 1
            bw.Write(arr_NR(int_NR5))
        Next
        For int_NR6 = 1 To arr_R2.Length - 1
            bw.Write(arr_R2(int_NR6))
        Next
        For int_NR7 = 1 To arr_NR2.Length - 1
            bw.Write(arr_NR2(int_NR7))
        Next
        For int_NR8 = 1 To arr_Ex.Length - 1
            bw.Write(arr_Ex(int_NR8))
        Next
        bw.Close() : fs.Close()
    End Sub

End Module
