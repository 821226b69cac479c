' The idling and parked cases of IEC61400-1 (groups g_idling and g_parked): each generator reads
' two rows of its sheet and writes one run folder per row, with the row's values in its .$PJ and
' dtbladed.IN.
Public Class IecOneIdlingTests

    ' Degrees to radians as the generators write them (pi taken as 3.14159).
    Private Shared Function Rad(ByVal degrees As Double) As String
        ' For example, 90 degrees gives 90 * 3.14159 / 180 = 1.570795; CStr formats it in the
        ' thread's current culture.
        Return CStr(degrees * (3.14159 / 180))
    End Function

    ' Row k (0 or 1) of a sheet: run name, wind speed, turbulence in percent, angles in degrees ...
    ' laid out in the columns that the generator of label reads.
    Private Shared Function Row(ByVal label As String, ByVal k As Integer) As Object()
        ' Row 0 and row 1 differ in every value, so each run folder can be checked against its own
        ' row.
        Dim name As String = "r" & (k + 1)
        Dim speed As Double = {42, 44}(k)
        Dim shear As Double = {0.2, 0.14}(k)
        Dim wind As String = "s" & (k + 1)
        Dim angle As Double = {5, 95}(k)
        Dim outstr As Double = {30, 60}(k)
        Dim endt As Double = {630, 660}(k)
        Dim eqk As String = "q" & (k + 1)
        Dim sdir As Double = {45, 90}(k)
        Dim sttime As Double = {5, 15}(k)
        ' The common prefix has positions 0, 1 and 4 empty, 2 the run name, 3 the wind speed, 5 to
        ' 7 the turbulence percentages (11, 9, 6 for row 0), 8 the angle written as FLINC and 9
        ' the one written as WDIR.
        Dim turbulence() As Object = {Nothing, Nothing, name, speed, Nothing, 11 + k, 9 + k, 6 + k, 8 + k, 10 * (k + 1)}
        Select Case label
            Case "dlc61", "dlc62", "dlc63", "dlc64", "dlc91"
                Return turbulence.Concat({wind, shear, outstr, endt}).ToArray()
            Case "dlc71a", "dlc71b", "dlc81a", "dlc82b"
                ' These cases add an angle before OUTSTR; Expected writes it as PTLOCK for dlc71a
                ' and as PARKAZIM for dlc81a and dlc82b, while the angle of dlc71b is not checked.
                Return turbulence.Concat({wind, shear, angle, outstr, endt}).ToArray()
            Case "dlc81c"
                ' dlc81c carries two angles, the park azimuth first and the lock second, so row 0
                ' expects PARKAZIM Rad(5) and PTLOCK Rad(6).
                Return turbulence.Concat({wind, shear, angle, angle + 1, outstr, endt}).ToArray()
            Case "dlc95"
                ' dlc95 takes the shear before the wind file, then the earthquake file, its
                ' direction and its start time.
                Return turbulence.Concat({shear, wind, eqk, sdir, sttime, outstr, endt}).ToArray()
            Case "dlc96"
                ' These earthquake rows have no turbulence columns: position 4 holds the FLINC
                ' angle and position 6 the WDIR angle, and dlc96 alone adds a TIMEVAL of 20 + k
                ' before OUTSTR.
                Return {Nothing, Nothing, name, speed, 8 + k, shear, 10 * (k + 1), eqk, sdir, sttime, 20 + k, outstr, endt}
            Case Else ' dlc97
                Return {Nothing, Nothing, name, speed, 8 + k, shear, 10 * (k + 1), eqk, sdir, sttime, outstr, endt}
        End Select
    End Function

    ' The lines that row k must leave in the .$PJ and in dtbladed.IN of its run.
    Private Shared Sub Expected(ByVal label As String, ByVal k As Integer, ByVal windFolder As String, ByVal pj As List(Of String), ByVal dtbladed As List(Of String))
        ' Lines in both go to both files; lines added to pj before the final AddRange belong to
        ' the .$PJ alone.
        Dim both As New List(Of String)
        Dim speed As String = {"42", "44"}(k)
        Select Case label
            Case "dlc96", "dlc97"
                ' dlc96 and dlc97 write USPD in place of UBAR and have no turbulence or WINDF
                ' lines.
                both.Add("USPD" & vbTab & vbTab & speed & vbCrLf)
                both.Add("FLINC" & vbTab & vbTab & Rad(8 + k) & vbCrLf)
            Case Else
                both.Add("UBAR" & vbTab & vbTab & speed & vbCrLf)
                ' Percentages become fractions, so 11 gives 0.11 and the 10 of row 1 gives 0.1.
                both.Add("TI" & vbTab & vbTab & {"0.11", "0.12"}(k) & vbCrLf)
                both.Add("TI_V" & vbTab & vbTab & {"0.09", "0.1"}(k) & vbCrLf)
                both.Add("TI_W" & vbTab & vbTab & {"0.06", "0.07"}(k) & vbCrLf)
                both.Add("FLINC" & vbTab & vbTab & Rad(8 + k) & vbCrLf)
                both.Add("WINDF" & vbTab & "W:\wind\" & windFolder & "\" & speed & "\s" & (k + 1) & ".wnd" & vbCrLf)
        End Select
        both.Add("WDIR" & vbTab & vbTab & Rad(10 * (k + 1)) & vbCrLf)
        ' These lines separate key and value by a tab and a space, unlike the tab pair above;
        ' Assert.Contains matches the text exactly, spacing included.
        both.Add("WSHEAR" & vbTab & " " & {"0.2", "0.14"}(k) & vbCrLf)
        both.Add("OUTSTR" & vbTab & " " & {"30", "60"}(k) & vbCrLf)
        both.Add("ENDT" & vbTab & " " & {"630", "660"}(k) & vbCrLf)
        Select Case label
            Case "dlc71a", "dlc81c"
                ' For dlc81c row 0, the lock is Rad(5 + 1) followed by ", 0, 0".
                Dim lock As String = Rad({5, 95}(k) + If(label = "dlc81c", 1, 0)) & ", 0, 0"
                both.Add("PFAIL" & vbTab & "F,M,M" & vbCrLf)
                both.Add("PTLOCK" & vbTab & " " & lock & vbCrLf)
        End Select
        Select Case label
            Case "dlc81a", "dlc81c", "dlc82b"
                both.Add("PARKAZIM" & vbTab & " " & Rad({5, 95}(k)) & vbCrLf)
        End Select
        Select Case label
            Case "dlc81a", "dlc81c"
                ' The three brake lines must appear together and in this order.
                both.Add("MSTART BRAKE" & vbCrLf & "BMODEL" & vbTab & "1" & vbCrLf & "BRKMAX" & vbTab & " 1E+20" & vbCrLf)
            Case "dlc95", "dlc96", "dlc97"
                both.Add("FNAME" & vbTab & "E:\eqk\q" & (k + 1) & ".qke" & vbCrLf)
                both.Add("SDIR" & vbTab & " " & Rad({45, 90}(k)) & vbCrLf)
                both.Add("STTIME" & vbTab & " " & {"5", "15"}(k) & vbCrLf)
                ' The seismic switches are checked in the .$PJ only, while the lines above go to
                ' both files.
                pj.Add("0SEISMIC" & vbCrLf & "0TOWSDW" & vbCrLf)
            Case "dlc62"
                pj.Add("<Name>1st flapwise mode   </Name>" & vbCrLf & "<Damping>0.03</Damping>" & vbCrLf)
                pj.Add("<Name>7th flapwise mode   </Name>" & vbCrLf & "<Damping>0.03</Damping>" & vbCrLf)
        End Select
        If label = "dlc96" Then
            ' Only the .$PJ of dlc96 gets TIMEON and TIMEVAL; its dtbladed.IN gets TIMEVAL with
            ' the SCIRC, VIBRAT and TIME lines.
            pj.Add("TIMEON" & vbTab & " -1" & vbCrLf & "TIMEVAL" & vbTab & " " & (20 + k) & vbCrLf)
            dtbladed.Add("TIMEVAL" & vbTab & vbTab & (20 + k) & vbCrLf & "SCIRC" & vbTab & "1" & vbCrLf & "VIBRAT" & vbTab & "0" & vbCrLf & "TIME  1" & vbCrLf)
        End If
        pj.AddRange(both)
        dtbladed.AddRange(both)
    End Sub

    ' Each generator of the idling and parked groups: label, sheet (and run folder), wind folder,
    ' calculation code.
    <Theory>
    <InlineData("dlc61", "DLC61", "DLC61(62)", "14")>
    <InlineData("dlc62", "DLC62", "DLC61(62)", "14")>
    <InlineData("dlc63", "DLC63", "DLC63(71_82)", "14")>
    <InlineData("dlc64", "DLC64", "DLC64", "14")>
    <InlineData("dlc71a", "DLC71a", "DLC63(71_82)", "14")>
    <InlineData("dlc91", "DLC91", "DLC12(91_95)", "10")>
    <InlineData("dlc95", "DLC95", "DLC12(91_95)", "10")>
    <InlineData("dlc96", "DLC96", "", "10")>
    <InlineData("dlc97", "DLC97", "", "14")>
    <InlineData("dlc71b", "DLC71b", "DLC63(71_82)", "15")>
    <InlineData("dlc81a", "DLC81a", "DLC81", "15")>
    <InlineData("dlc81c", "DLC81c", "DLC81", "15")>
    <InlineData("dlc82b", "DLC82b", "DLC63(71_82)", "15")>
    Public Sub Case_writes_a_run_folder_per_row(ByVal label As String, ByVal sheet As String, ByVal windFolder As String, ByVal calculation As String)
        ' A header whose third entry names the run name column, followed by row 0 and row 1.
        Dim rows = TestForm.Rows(10, {"", "", "run name"}, Row(label, 0), Row(label, 1))
        ' DLC62 also reads the blade damping from cell T2 of its sheet.
        If label = "dlc62" Then rows(2) = Enumerable.Repeat(Of Object)(Nothing, 19).Concat(New Object() {0.03}).ToArray()
        ' The returned folder is the root of the run/<sheet>/<run> folders checked below.
        Dim folder As String = RunCase(label, New Dictionary(Of String, Dictionary(Of Integer, Object())) From {{sheet, rows}}, template:="iec_1_idling")
        For k = 0 To 1
            Dim run As String = "r" & (k + 1)
            Dim runFolder As String = folder & "/run/" & sheet & "/" & run
            ' The path is the assertion message, so a missing folder is named.
            Assert.True(Directory.Exists(runFolder), runFolder)
            Dim pj As String = File.ReadAllText(runFolder & "/" & run & ".$PJ")
            Dim dtbladed As String = File.ReadAllText(runFolder & "/dtbladed.IN")
            ' The calculation code is 14 for most idling cases, 10 for dlc91, dlc95 and dlc96, and
            ' 15 for the parked cases; the .$PJ holds it as CALCULATION and dtbladed.IN as CALCN.
            Dim pjLines As New List(Of String) From {"CALCULATION" & vbTab & calculation & vbCrLf}
            ' PATH joins the folder with backslashes after it, whatever separator the folder
            ' itself uses.
            Dim inLines As New List(Of String) From {
                "PATH" & vbTab & folder & "\run\" & sheet & "\" & run & vbCrLf,
                "RUNNAME" & vbTab & run & vbCrLf,
                "CALCN" & vbTab & calculation & vbCrLf}
            Expected(label, k, windFolder, pjLines, inLines)
            ' Each expected line is searched for on its own, so the order of lines in the file is
            ' not checked.
            For Each line In pjLines
                Assert.Contains(line, pj)
            Next
            For Each line In inLines
                Assert.Contains(line, dtbladed)
            Next
        Next
    End Sub

End Class
