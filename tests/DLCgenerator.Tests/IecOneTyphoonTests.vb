' The Typhoon cases of IEC61400-1 (DLCT1 to DLCT13b), each run through the form on the template
' pair data/iec_1_typhoon.$PJ and .IN with a sheet of two run rows.
Public Class IecOneTyphoonTests

    ' label, SWT, sheet (also the run folder), text cells ("column:row 11 value:row 12 value") and
    ' the expected "KEY=value" lines of the .$PJ, one set per row; a "0:" or "1:" prefix limits a
    ' check to the first or second row. In a value {c} is the row's column c as the program writes
    ' it, {rc} column c times 0.01745327777777778, {pc} times (3.14159 / 180), {qc} times
    ' (2 * 3.14159 / 360) and {tc} divided by 100. Every other column c holds the number c, plus
    ' 0.5 in the second row.
    Public Shared ReadOnly Property Cases As IEnumerable(Of Object())
        Get
            ' Each entry fills one call of the theory below, in the order of its parameters.
            ' "dlct2", "dlct3" and "dlct4" appear twice, with SWT False and True. Their
            ' expectations differ in CALCULATION (11 against 10), in T_STOP against the TIMER1
            ' pair, and in whether the angle factor is r or p.
            Return New List(Of Object()) From {
                New Object() {"dlct1", False, "DLCT1", New String() {"17:out_a:out_b"}, "CALCULATION=10|WMODEL=4|WSSTRT={4}|WSAMP={8}|WSTYPE=X|WSTIMEP={10}|WSSTIME={11}|FLINC={r12}|DIRSTRT={r13}|WSHEAR={14}|INAZI={r15}|TIMEON=-1|TIMEVAL={16}|OUTSTR={17}|ENDT={18}"},
                New Object() {"dlct2", False, "DLCT2", New String() {"17:out_a:out_b"}, "CALCULATION=11|WMODEL=4|NSTOPMODEL=2|WSSTRT={4}|WSAMP={8}|WSTYPE=X|WSTIMEP={10}|WSSTIME={11}|FLINC={r12}|DIRSTRT={r13}|WSHEAR={14}|INAZI={r15}|T_STOP={16}|OUTSTR={17}|ENDT={18}"},
                New Object() {"dlct2", True, "DLCT2", New String() {"17:out_a:out_b"}, "CALCULATION=10|WMODEL=4|NSTOPMODEL=2|WSSTRT={4}|WSAMP={8}|WSTYPE=X|WSTIMEP={10}|WSSTIME={11}|FLINC={p12}|DIRSTRT={p13}|WSHEAR={14}|INAZI={p15}|TIMER1::Threshold={16}|TIMER1::Output=StopCommand=50|OUTSTR={17}|ENDT={18}"},
                New Object() {"dlct3", False, "DLCT3", New String() {"15:out_a:out_b"}, "CALCULATION=11|WMODEL=4|WSSTRT={4}|WSAMP={5}|DIRAMP={p6}|WSTYPE=H|DIRTYPE=H|WSTIMEP={8}|DIRTIMEP={8}|WSSTIME={9}|DIRSTIME={9}|FLINC={p10}|DIRSTRT={p11}|WSHEAR={12}|INAZI={p13}|T_STOP={14}|OUTSTR={15}|ENDT={16}"},
                New Object() {"dlct3", True, "DLCT3", New String() {"15:out_a:out_b"}, "CALCULATION=10|WMODEL=4|WSSTRT={4}|WSAMP={5}|DIRAMP={r6}|WSTYPE=H|DIRTYPE=H|WSTIMEP={8}|DIRTIMEP={8}|WSSTIME={9}|DIRSTIME={9}|FLINC={r10}|DIRSTRT={r11}|WSHEAR={12}|INAZI={r13}|TIMER1::Threshold={14}|TIMER1::Output=StopCommand=50|OUTSTR={15}|ENDT={16}"},
                New Object() {"dlct4", False, "DLCT4", New String() {"17:out_a:out_b"}, "CALCULATION=11|WMODEL=4|WSSTRT={4}|DIRAMP={r8}|DIRTYPE=H|DIRTIMEP={10}|DIRSTIME={11}|FLINC={r12}|DIRSTRT={r13}|WSHEAR={14}|INAZI={r15}|T_STOP={16}|OUTSTR={17}|ENDT={18}"},
                New Object() {"dlct4", True, "DLCT4", New String() {"17:out_a:out_b"}, "CALCULATION=10|WMODEL=4|WSSTRT={4}|DIRAMP={p8}|DIRTYPE=H|DIRTIMEP={10}|DIRSTIME={11}|FLINC={p12}|DIRSTRT={p13}|WSHEAR={14}|INAZI={p15}|TIMER1::Threshold={16}|TIMER1::Output=StopCommand=50|OUTSTR={17}|ENDT={18}"},
                New Object() {"dlct5", False, "DLCT5", New String() {"14:out_a:out_b"}, "CALCULATION=14|WMODEL=4|WSSTRT={4}|WSAMP={5}|DIRAMP={r6}|WSTYPE=H|DIRTYPE=H|WSTIMEP={8}|DIRTIMEP={8}|WSSTIME={9}|DIRSTIME={9}|FLINC={r10}|DIRSTRT={r11}|WSHEAR={12}|INAZI={r13}|OUTSTR={14}|ENDT={15}"},
                New Object() {"dlct6", False, "DLCT6", New String() {"16:out_a:out_b"}, "CALCULATION=14|WMODEL=4|WSSTRT={4}|DIRAMP={q8}|DIRTYPE=H|DIRTIMEP={10}|DIRSTIME={11}|FLINC={q12}|DIRSTRT={q13}|WSHEAR={14}|INAZI={q15}|OUTSTR={16}|ENDT={17}"},
                New Object() {"dlct7", False, "DLCT7", New String() {"11:Vertical:Horizontal", "19:out_a:out_b"}, "CALCULATION=14|WMODEL=4|WSSTRT={4}|0:VWSAMP={10}|0:VWSTYPE=F|0:VWSTIMEP={13}|0:VWSSTIME={14}|0:HWSAMP=0|1:HWSAMP={10}|1:HWSTYPE=F|1:HWSTIMEP={13}|1:HWSSTIME={14}|1:VWSAMP=0|FLINC={r15}|DIRSTRT={r16}|WSHEAR={17}|INAZI={r18}|OUTSTR={19}|ENDT={20}"},
                New Object() {"dlct8", False, "DLCT8", New String() {"16:out_a:out_b"}, "CALCULATION=14|WMODEL=4|WSSTRT={4}|WSAMP={8}|WSTYPE=X|WSTIMEP={10}|WSSTIME={11}|FLINC={r12}|DIRSTRT={r13}|WSHEAR={14}|INAZI={r15}|OUTSTR={16}|ENDT={17}"},
                New Object() {"dlct9", False, "DLCT9", New String() {"11:w_a:w_b", "13:out_a:out_b"}, "CALCULATION=14|WMODEL=3|UBAR={4}|TI={t6}|TI_V={t7}|TI_W={t8}|FLINC={r9}|WDIR={r10}|WINDF=W:\wind\DLCT\{4}\{11}.wnd|WSHEAR={12}|OUTSTR={13}|ENDT={14}"},
                New Object() {"dlct10", False, "DLCT10", New String() {"11:w_a:w_b", "13:out_a:out_b"}, "CALCULATION=14|WMODEL=3|UBAR={4}|TI={t6}|TI_V={t7}|TI_W={t8}|FLINC={r9}|WDIR={r10}|WINDF=W:\wind\DLCT\{4}\{11}.wnd|WSHEAR={12}|OUTSTR={13}|ENDT={14}"},
                New Object() {"dlct11", False, "DLCT11", New String() {"11:w_a:w_b", "13:out_a:out_b"}, "CALCULATION=14|WMODEL=3|UBAR={4}|TI={t6}|TI_V={t7}|TI_W={t8}|FLINC={r9}|WDIR={r10}|WINDF=W:\wind\DLCT\{4}\{11}.wnd|WSHEAR={12}|OUTSTR={13}|ENDT={14}"},
                New Object() {"dlct12", False, "DLCT12", New String() {"11:w_a:w_b", "14:out_a:out_b"}, "CALCULATION=14|WMODEL=3|UBAR={4}|TI={t6}|TI_V={t7}|TI_W={t8}|FLINC={r9}|WDIR={r10}|WINDF=W:\wind\DLCT\{4}\{11}.wnd|WSHEAR={12}|PFAIL=F,M,M|PTLOCK={r13}, 0, 0|OUTSTR={14}|ENDT={15}"},
                New Object() {"dlct13a", False, "DLCT13a", New String() {"16:out_a:out_b"}, "CALCULATION=14|WMODEL=4|WSSTRT={4}|DIRAMP={r8}|DIRTYPE=H|DIRTIMEP={10}|DIRSTIME={11}|FLINC={r12}|DIRSTRT={r13}|WSHEAR={14}|INAZI={r15}|OUTSTR={16}|ENDT={17}"},
                New Object() {"dlct13b", False, "DLCT13b", New String() {"17:out_a:out_b"}, "CALCULATION=14|WMODEL=4|WSSTRT={4}|DIRAMP={r8}|DIRTYPE=H|DIRTIMEP={10}|DIRSTIME={11}|FLINC={r12}|DIRSTRT={r13}|WSHEAR={14}|INAZI={r15}|PFAIL=F,M,M|PTLOCK={r16}, 0, 0|OUTSTR={17}|ENDT={18}"}}
        End Get
    End Property

    ''' <summary>
    ''' xUnit runs this once per entry of Cases and takes the five arguments from that entry.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(Cases))>
    Public Sub Run_writes_a_project_per_row(ByVal label As String, ByVal swt As Boolean, ByVal sheet As String, ByVal texts As String(), ByVal expected As String)
        ' Two jagged rows, one per run. Each row is indexed from 0, so index i holds sheet column
        ' i + 1.
        Dim cells(1)() As Object
        For row = 0 To 1
            ' Twenty slots cover columns 1 to 20. Columns 1 and 2 stay Nothing.
            cells(row) = New Object(19) {}
            ' Column 3 holds the run name "r1" or "r2", which the folder and file names checked
            ' below are built from.
            cells(row)(2) = "r" & row + 1
            For c = 4 To 20
                ' Integer row times 0.5 makes a Double, so for example column 12 holds 12 in the
                ' first row and 12.5 in the second.
                cells(row)(c - 1) = c + row * 0.5
            Next
            ' Text cells overwrite the numbers. "17:out_a:out_b" splits into three parts, so
            ' column 17 gets "out_a" in the first row and "out_b" in the second. For DLCT7,
            ' "11:Vertical:Horizontal" is what makes the 0: and 1: checks differ.
            For Each cell_text In texts
                Dim parts() As String = cell_text.Split(":"c)
                cells(row)(CInt(parts(0)) - 1) = parts(row + 1)
            Next
        Next
        ' The start row 11 matches the "row 11 value:row 12 value" order of the text cells, with
        ' cells(0) first.
        Dim folder As String = RunCase(label, New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
            {sheet, Rows(11, cells(0), cells(1))}}, template:="iec_1_typhoon", swt:=swt, typhoon:=True)
        For row = 0 To 1
            ' Each run gets its own folder under run/<sheet>/, and the project file is named after
            ' the run.
            Dim pj_file As String = folder & "/run/" & sheet & "/r" & (row + 1) & "/r" & (row + 1) & ".$PJ"
            Assert.True(File.Exists(pj_file), pj_file)
            ' Splitting only on CRLF means a file with bare LF endings yields one long line, and
            ' most keys would then report "(no line)".
            Dim lines() As String = File.ReadAllText(pj_file).Split({vbCrLf}, StringSplitOptions.None)
            For Each check In expected.Split("|"c)
                ' "#" in Like matches one digit, so only the 0: and 1: checks match. Keys such as
                ' "TIMER1::Threshold" start with a letter and are checked in both rows.
                If check Like "#:*" Then
                    If CInt(check.Substring(0, 1)) <> row Then Continue For
                    check = check.Substring(2)
                End If
                ' The key ends at the first "=", so "TIMER1::Output=StopCommand=50" gives key
                ' "TIMER1::Output" and expected value "StopCommand=50".
                Dim key As String = check.Substring(0, check.IndexOf("="c))
                ' Both sides carry the key, so a failure message names the key that differs.
                Assert.Equal(key & "=" & Expand(check.Substring(key.Length + 1), cells(row)), key & "=" & Value(lines, key))
            Next
        Next
    End Sub

    ' The value after key on the first line that starts with key and a tab.
    Private Shared Function Value(ByVal lines() As String, ByVal key As String) As String
        For Each line In lines
            ' Requiring a tab right after the key stops "TI" from matching "TI_V" or "TIMEON".
            ' Trim drops the separating whitespace.
            If line.StartsWith(key & vbTab) Then Return line.Substring(key.Length).Trim()
        Next
        ' A missing key gives a text no expected value equals, so the assertion fails rather than
        ' throwing.
        Return "(no line)"
    End Function

    ' The value with its {c}, {rc}, {pc}, {qc} and {tc} taken from the row's cells, written as the
    ' program writes numbers (en-US).
    Private Shared Function Expand(ByVal value As String, ByVal cells() As Object) As String
        ' CStr of a Double follows the current culture. en-US makes the decimal mark a point.
        Dim old_culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            ' The group captures an optional letter and a column number. For example, in the
            ' second row "{t6}" becomes 6.5 / 100, written "0.065".
            Return Text.RegularExpressions.Regex.Replace(value, "\{([rpqt]?)(\d+)\}",
                Function(m)
                    ' The cell is an Object, so the arithmetic below is late-bound on whatever the
                    ' row holds, a Double or a text cell.
                    Dim cell As Object = cells(CInt(m.Groups(2).Value) - 1)
                    Select Case m.Groups(1).Value
                        ' Each factor keeps its exact written form. The check compares text, so
                        ' any change in the product's last digits would fail it.
                        Case "r" : Return CStr(cell * 0.01745327777777778)
                        Case "p" : Return CStr(cell * (3.14159 / 180))
                        Case "q" : Return CStr(cell * (2 * 3.14159 / 360))
                        Case "t" : Return CStr(cell / 100)
                        ' Plain columns give, for example, "4" in the first row, "4.5" in the
                        ' second, and text cells as they stand.
                        Case Else : Return CStr(cell)
                    End Select
                End Function)
        Finally
            ' Restored in Finally so that a failed expansion does not leave en-US on the test
            ' thread.
            Threading.Thread.CurrentThread.CurrentCulture = old_culture
        End Try
    End Function

End Class
