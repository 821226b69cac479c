' The IEC61400-1 power production cases dlc22c to dlc51 (and their SWT variants), each run through
' the form on the template pair data/iec_1_power_b.$PJ and .IN with a sheet of two run rows.
Public Class IecOnePowerBTests

    ''' <summary>
    ''' Degrees-to-radians factor for most cases. Some cases spell it as 3.14159 / 180 or 2 *
    ''' 3.14159 / 360 instead, because the radians are compared as printed doubles.
    ''' </summary>
    Private Const K As Double = 0.01745327777777778

    ' One case: its run folder under run\, its sheets, and for a row (cells from column 1) the
    ' texts its .$PJ and its dtbladed.IN must hold (In is Nothing when it writes no .IN).
    Private Class DlcCase
        ''' <summary>
        ''' Folder name under run\. Each case here passes its sheet name.
        ''' </summary>
        Public Dlc As String
        ''' <summary>
        ''' Kept so the test can take each run name from column 3 and build the expected texts from
        ''' the same cells the sheet holds.
        ''' </summary>
        Public Rows As Object()()
        Public Sheets As Dictionary(Of String, Dictionary(Of Integer, Object()))
        ''' <summary>
        ''' Maps a row to its .$PJ texts. Index is column minus 1, so v(3) is column 4.
        ''' </summary>
        Public Pj As Func(Of Object(), String())
        ''' <summary>
        ''' Same for dtbladed.IN. Nothing makes the test assert the file is absent.
        ''' </summary>
        Public InFile As Func(Of Object(), String())
    End Class

    ''' <summary>
    ''' Pairs of label and swt flag. dlc24, dlc31, dlc41 and dlc42 appear with both flags.
    ''' </summary>
    Public Shared ReadOnly Property Generators As IEnumerable(Of Object())
        Get
            Return {New Object() {"dlc22c", False}, New Object() {"dlc22d", False}, New Object() {"dlc23", False},
                    New Object() {"dlc24", False}, New Object() {"dlc24", True}, New Object() {"dlc24a", False},
                    New Object() {"dlc24b", False}, New Object() {"dlc24c", False}, New Object() {"dlc24d", False},
                    New Object() {"dlc25", False}, New Object() {"dlc31", False}, New Object() {"dlc31", True},
                    New Object() {"dlc32", False}, New Object() {"dlc33", False}, New Object() {"dlc41", False},
                    New Object() {"dlc41", True}, New Object() {"dlc42", False}, New Object() {"dlc42", True},
                    New Object() {"dlc51", False}}
        End Get
    End Property

    ' Each generator writes one run folder per row, with the row's values in its files.
    <Theory>
    <MemberData(NameOf(Generators))>
    Public Sub Generator_writes_a_run_per_row(ByVal label As String, ByVal swt As Boolean)
        Dim c As DlcCase = CaseOf(label, swt)
        ' Every case uses the iec_1_power_b template pair, and the label and flag go to the form
        ' unchanged.
        Dim folder As String = RunCase(label, c.Sheets, template:="iec_1_power_b", swt:=swt)
        For Each row In c.Rows
            ' Column 3's run name names both the run folder and its .$PJ.
            Dim run As String = row(2)
            Dim dir As String = folder & "/run/" & c.Dlc & "/" & run
            ' The path is the failure message, so a missing run is named.
            Assert.True(Directory.Exists(dir), dir)
            ' The .$PJ is named after the run, while the .IN is read as dtbladed.IN.
            Dim pj As String = File.ReadAllText(dir & "/" & run & ".$PJ")
            For Each piece In c.Pj(row)
                Assert.Contains(piece, pj)
            Next
            ' Only the four SWT cases pass Nothing here, and for them no dtbladed.IN may exist.
            ' Every other case also has PATH and RUNNAME checked against its run folder.
            If c.InFile IsNot Nothing Then
                Dim dtbladed As String = File.ReadAllText(dir & "/dtbladed.IN")
                Assert.Contains("PATH" & vbTab & folder & "\run\" & c.Dlc & "\" & run & vbCrLf, dtbladed)
                Assert.Contains("RUNNAME" & vbTab & run & vbCrLf, dtbladed)
                For Each piece In c.InFile(row)
                    Assert.Contains(piece, dtbladed)
                Next
            Else
                Assert.False(File.Exists(dir & "/dtbladed.IN"))
            End If
        Next
    End Sub

    ' A number as the generators write it (en-US).
    Private Shared Function N(ByVal value As Object) As String
        ' Switches the thread to en-US so CStr prints a '.' decimal point. The old culture is
        ' restored in Finally even when CDbl throws. For example, v(5) = 16 divided by 100 gives
        ' "0.16".
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Return CStr(CDbl(value))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Function

    ' Lines as the template's separators leave them: wind model keys (two tabs), "KEY<tab> value"
    ' and "KEY<tab>value".
    Private Shared Function W(ByVal key As String, ByVal value As String) As String
        ' Each helper ends with CRLF, so a value cannot pass as the prefix of a longer one:
        ' W("UBAR", "1") does not match a line holding 12.
        Return key & vbTab & vbTab & value & vbCrLf
    End Function
    Private Shared Function S(ByVal key As String, ByVal value As String) As String
        ' Key, tab, then a space before the value.
        Return key & vbTab & " " & value & vbCrLf
    End Function
    Private Shared Function T(ByVal key As String, ByVal value As String) As String
        ' Key and value parted by a single tab.
        Return key & vbTab & value & vbCrLf
    End Function
    Private Shared Function Param(ByVal name As String, ByVal value As String) As String
        ' Includes the opening Name tag and ends its lines with vbCrLf directly.
        Return "&lt;Name&gt;" & name & "&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;" & value & "&lt;/InitialValue&gt;" & vbCrLf
    End Function
    Private Shared Function Windf(ByVal v As Object(), Optional ByVal group As String = "DLC13(21_22_24_51)") As String
        ' Built from the mean speed in column 4 and the seed in column 11, concatenated as they
        ' are. c22c_1 gives W:\wind\DLC13(21_22_24_51)\12\s1.wnd.
        Return T("WINDF", "W:\wind\" & group & "\" & v(3) & "\" & v(10) & ".wnd")
    End Function

    ' A row: run name in column 3, then values from column 4 on.
    Private Shared Function R(ByVal name As String, ParamArray ByVal values() As Object) As Object()
        ' Columns 1 and 2 stay Nothing, so index is column minus 1.
        Return (New Object() {Nothing, Nothing, name}).Concat(values).ToArray()
    End Function

    ' A row with one value in column col.
    Private Shared Function At(ByVal col As Integer, ByVal value As Object) As Object()
        ' Sizes the array to exactly col cells, so the value is the last cell.
        Dim cells(col - 1) As Object
        cells(col - 1) = value
        Return cells
    End Function

    Private Shared Function Make(ByVal sheet As String, ByVal dlc As String, ByVal rows As Object()(), ByVal pj As Func(Of Object(), String()), ByVal [in] As Func(Of Object(), String()), ParamArray ByVal header() As Object) As DlcCase
        ' Run rows are placed from row 11. Header triples (row, column, value) then add one-cell
        ' rows: 4, 20, 0.005 puts 0.005 in row 4, column 20 (cell T4). A triple with row 11 or
        ' more would replace a run row, and header length must be a multiple of three.
        Dim cells As Dictionary(Of Integer, Object()) = TestForm.Rows(11, rows)
        For i = 0 To header.Length - 1 Step 3
            cells(header(i)) = At(header(i + 1), header(i + 2))
        Next
        Return New DlcCase With {.Dlc = dlc, .Rows = rows, .Pj = pj, .InFile = [in],
            .Sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {{sheet, cells}}}
    End Function

    Private Shared Function CaseOf(ByVal label As String, ByVal swt As Boolean) As DlcCase
        ' Appending _swt gives each variant its own Case.
        Select Case label & If(swt, "_swt", "")
            ' For c22c_1, TI 16 becomes 0.16, and FLINC 8 and azimuth 45 become radians. The pitch
            ' runaway rate 5 reaches P_FaultPitchRunawayRate in radians in both files. FAULTVAL is
            ' fixed at 6, and the .IN fault lines use spaces and close with MEND.
            Case "dlc22c"
                ' 4 UBAR, 6-8 TI, 9 FLINC, 10 WDIR, 11 seed, 12 WSHEAR, 13 azimuth, 14 OUTSTR, 15 fault
                ' time, 16 ENDT, 17 pitch runaway rate.
                Return Make("DLC22c", "DLC22c",
                    {R("c22c_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 45, 30, 40, 630, 5),
                     R("c22c_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 90, 60, 70, 660, 8)},
                    Function(v) {"CALCULATION" & vbTab & "10" & vbCrLf, W("UBAR", N(v(3))), W("TI", N(v(5) / 100)),
                                 W("FLINC", N(v(8) * K)), Windf(v), S("INAZI", N(v(12) * K)), S("ENDT", N(v(15))),
                                 T("FAULTENABLED", "True"), S("FAULTTIME", N(v(14))), S("FAULTVAL", "6"),
                                 Param("P_FaultPitchRunawayRate", N(v(16) * K))},
                    Function(v) {"CALCN" & vbTab & "10" & vbCrLf, W("TI_V", N(v(6) / 100)), W("WDIR", N(v(9) * K)),
                                 Windf(v), S("WSHEAR", N(v(11))), S("OUTSTR", N(v(13))),
                                 "FAULTTIME  " & N(v(14)) & vbCrLf & "FAULTVAL 6" & vbCrLf & "MEND",
                                 Param("P_FaultPitchRunawayRate", N(v(16) * K))})
            ' The trailing triples fill T4 and T5: time step 0.005 shows as OPSTP and as the
            ' TimeStep element, and TLOGBUF is 2. The file name sc1 is quoted. The state machine
            ' start equals column 14, so c22d_1 gets OUTSTR and start time 30.
            Case "dlc22d"
                ' T4 time step (OPSTP), T5 TLOGBUF; 14 OUTSTR and state machine start, 15 short
                ' circuit time, 16 ENDT, 17 short circuit file.
                Return Make("DLC22d", "DLC22d",
                    {R("c22d_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 45, 30, 40, 630, "sc1"),
                     R("c22d_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 90, 60, 70, 660, "sc2")},
                    Function(v) {W("UBAR", N(v(3))), W("TI_W", N(v(7) / 100)), Windf(v), S("INAZI", N(v(12) * K)),
                                 S("OPSTP", "0.005"), S("TLOGBUF", "2"), "<TimeStep> 0.005</TimeStep>",
                                 S("SHORTCIRC", "1"), S("SCFAILTIME", N(v(14))), T("GENSCFILE", "'" & v(16) & "'"),
                                 S("ENDT", N(v(15))), Param("P_DisconStateMachineStartTime", N(v(13)))},
                    Function(v) {W("TI", N(v(5) / 100)), S("OPSTP", "0.005"), "<TimeStep> 0.005</TimeStep>",
                                 "SCFAILTIME  " & N(v(14)) & vbCrLf & "MEND", T("GENSCFILE", "'" & v(16) & "'") & "VARSLIP",
                                 S("OUTSTR", N(v(13))), Param("P_DisconStateMachineStartTime", N(v(13)))},
                    4, 20, 0.005, 5, 20, 2)
            ' For c23_1, WSSTRT 13, WSAMP 6.5, WSTIMEP 10.5 and WSSTIME 20 pass unchanged, and
            ' DIRSTRT 10 and azimuth 45 become radians. The stop time 22 becomes TIMEVAL with
            ' TIMEON -1, and the .IN holds it between TIME 1 and the SCIRC key.
            Case "dlc23"
                ' 4 WSSTRT, 8 WSAMP, 10 WSTIMEP, 11 WSSTIME, 12 FLINC, 13 DIRSTRT, 14 WSHEAR, 15
                ' azimuth, 16 stop time, 17 OUTSTR, 18 ENDT.
                Return Make("DLC23", "DLC23",
                    {R("c23_1", 13, Nothing, Nothing, Nothing, 6.5, Nothing, 10.5, 20, 8, 10, 0.2, 45, 22, 15, 80),
                     R("c23_2", 25, Nothing, Nothing, Nothing, 9, Nothing, 14, 30, 8, 20, 0.14, 90, 33, 25, 90)},
                    Function(v) {"CALCULATION" & vbTab & "10" & vbCrLf, T("WMODEL", "4"), W("WSSTRT", N(v(3))),
                                 W("WSAMP", N(v(7))), T("WSTYPE", "X"), W("WSTIMEP", N(v(9))), W("WSSTIME", N(v(10))),
                                 W("DIRSTRT", N(v(12) * K)), S("WSHEAR", N(v(13))), S("INAZI", N(v(14) * K)),
                                 S("TIMEON", "-1"), S("TIMEVAL", N(v(15))), S("ENDT", N(v(17)))},
                    Function(v) {T("WMODEL", "4"), W("WSAMP", N(v(7))), W("FLINC", N(v(11) * K)), S("OUTSTR", N(v(16))),
                                 "TIME  1" & vbCrLf & "TIMEVAL" & vbTab & vbTab & N(v(15)) & vbCrLf & "SCIRC"})
            ' The .$PJ texts depend on column 16. a expects a control fault with FAULTVAL 7 at the
            ' event time 40 and TIMEON 0. b expects FAULTENABLED False and a timed event with
            ' TIMEON -1 and TIMEVAL 70. The .IN checks are the same for both.
            Case "dlc24"
                ' 13 OUTSTR, 14 event time, 15 ENDT, 16 event: "a" control fault, "b" safety system.
                Return Make("DLC24", "DLC24",
                    {R("c24_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 30, 40, 630, "a"),
                     R("c24_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 60, 70, 660, "b")},
                    Function(v) If(v(15) = "a",
                        {W("UBAR", N(v(3))), W("FLINC", N(v(8) * (2 * 3.14159 / 360))), Windf(v), S("OUTSTR", N(v(12))),
                         T("FAULTENABLED", "True"), S("FAULTTIME", N(v(13))), S("FAULTVAL", "7"), S("TIMEON", "0")},
                        {W("TI", N(v(5) / 100)), W("WDIR", N(v(9) * (2 * 3.14159 / 360))), S("ENDT", N(v(14))),
                         T("FAULTENABLED", "False"), S("TIMEON", "-1"), S("TIMEVAL", N(v(13)))}),
                    Function(v) {W("UBAR", N(v(3))), W("TI_V", N(v(6) / 100)), Windf(v), S("ENDT", N(v(14)))})
            ' For a, TIMER1 fires at the event time with StopCommand=60. For b, TIMER1 is set to
            ' 9999 and the event goes through TIMEVAL. No .IN is written.
            Case "dlc24_swt"
                ' As dlc24; "a" sets the controller's TIMER1 instead of a control fault.
                Return Make("DLC24", "DLC24",
                    {R("c24s_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 30, 40, 630, "a"),
                     R("c24s_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 60, 70, 660, "b")},
                    Function(v) If(v(15) = "a",
                        {W("UBAR", N(v(3))), W("FLINC", N(v(8) * K)), Windf(v), S("OUTSTR", N(v(12))),
                         T("TIMER1::Threshold", N(v(13))), T("TIMER1::Output", "StopCommand=60"), S("TIMEON", "0")},
                        {W("TI", N(v(5) / 100)), W("WDIR", N(v(9) * K)), S("ENDT", N(v(14))),
                         T("TIMER1::Threshold", "9999"), S("TIMEON", "-1"), S("TIMEVAL", N(v(13)))}),
                    Nothing)
            ' The column 15 fault time (40 for c24a_1) becomes FAULTTIME with FAULTVAL 7, and ENDT
            ' is column 16.
            Case "dlc24a"
                ' 13 azimuth, 14 OUTSTR, 15 fault time, 16 ENDT.
                Return Make("DLC24a", "DLC24a",
                    {R("c24a_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 45, 30, 40, 630),
                     R("c24a_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 90, 60, 70, 660)},
                    Function(v) {W("UBAR", N(v(3))), W("TI", N(v(5) / 100)), Windf(v), S("INAZI", N(v(12) * K)),
                                 T("FAULTENABLED", "True"), S("FAULTTIME", N(v(14))), S("FAULTVAL", "7"), S("ENDT", N(v(15)))},
                    Function(v) {W("TI_W", N(v(7) / 100)), W("FLINC", N(v(8) * K)), Windf(v), S("OUTSTR", N(v(13))),
                                 "FAULTTIME  " & N(v(14)) & vbCrLf & "FAULTVAL 7" & vbCrLf & "MEND"})
            ' The safety system time 40 or 70 from column 15 becomes TIMEVAL with TIMEON -1.
            ' Radians here use 2 * 3.14159 / 360.
            Case "dlc24b"
                ' 13 azimuth, 14 OUTSTR, 15 safety system time, 16 ENDT.
                Return Make("DLC24b", "DLC24b",
                    {R("c24b_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 45, 30, 40, 630),
                     R("c24b_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 90, 60, 70, 660)},
                    Function(v) {W("UBAR", N(v(3))), W("WDIR", N(v(9) * (2 * 3.14159 / 360))), Windf(v),
                                 S("INAZI", N(v(12) * (2 * 3.14159 / 360))), S("TIMEON", "-1"), S("TIMEVAL", N(v(14))),
                                 S("ENDT", N(v(15)))},
                    Function(v) {W("TI", N(v(5) / 100)), S("WSHEAR", N(v(11))), S("OUTSTR", N(v(13))),
                                 "TIME  1" & vbCrLf & "TIMEVAL" & vbTab & vbTab & N(v(14)) & vbCrLf & "SCIRC"})
            ' Rows end at column 15, so v(14) is ENDT 630 here rather than a fault time.
            Case "dlc24c"
                ' 13 azimuth, 14 OUTSTR, 15 ENDT; the state machine start time is set to 9999.
                Return Make("DLC24c", "DLC24c",
                    {R("c24c_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 45, 30, 630),
                     R("c24c_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 90, 60, 660)},
                    Function(v) {W("UBAR", N(v(3))), W("TI_V", N(v(6) / 100)), Windf(v), S("INAZI", N(v(12) * K)),
                                 S("OUTSTR", N(v(13))), S("ENDT", N(v(14))), Param("P_DisconStateMachineStartTime", "9999")},
                    Function(v) {W("TI", N(v(5) / 100)), W("WDIR", N(v(9) * K)), S("ENDT", N(v(14))),
                                 Param("P_DisconStateMachineStartTime", "9999")})
            ' Only the first blade's ATOLB comes from the sheet, as 5 degrees in radians. The
            ' other two blades are expected at 0.1.
            Case "dlc24d"
                ' 13 azimuth, 14 OUTSTR, 15 ENDT, 16 first blade's pitch tolerance ATOLB.
                Return Make("DLC24d", "DLC24d",
                    {R("c24d_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 45, 30, 630, 5),
                     R("c24d_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 90, 60, 660, 10)},
                    Function(v) {W("UBAR", N(v(3))), W("TI", N(v(5) / 100)), Windf(v), S("INAZI", N(v(12) * K)),
                                 S("ENDT", N(v(14))), S("ATOLB", N(v(15) * K) & ", 0.1, 0.1"),
                                 Param("P_DisconStateMachineStartTime", "9999")},
                    Function(v) {W("FLINC", N(v(8) * K)), S("OUTSTR", N(v(13))), S("ATOLB", N(v(15) * K) & ", 0.1, 0.1"),
                                 Param("P_DisconStateMachineStartTime", "9999")})
            ' No turbulence columns, so USPD sits in column 4 and the rest shift left. The state
            ' machine start follows OUTSTR in the .$PJ (30 for c25_1) but is 0 in the .IN.
            ' VOLTTIME is column 9.
            Case "dlc25"
                ' Constant wind: 4 USPD, 5 FLINC, 6 WDIR, 7 WSHEAR, 8 azimuth, 9 voltage dip time, 10
                ' OUTSTR and state machine start, 11 ENDT.
                Return Make("DLC25", "DLC25",
                    {R("c25_1", 11.4, 8, 0, 0.2, 45, 20, 30, 630),
                     R("c25_2", 25, 8, 10, 0.14, 90, 25, 35, 660)},
                    Function(v) {T("WMODEL", "1"), W("USPD", N(v(3))), W("FLINC", N(v(4) * (3.14159 / 180))),
                                 S("INAZI", N(v(7) * (3.14159 / 180))), "VOLTDISTTIME 0 .02 .625 2 30", S("VOLTTIME", N(v(8))),
                                 S("OUTSTR", N(v(9))), S("ENDT", N(v(10))), Param("P_DisconStateMachineStartTime", N(v(9)))},
                    Function(v) {W("USPD", N(v(3))), W("WDIR", N(v(5) * (3.14159 / 180))), S("WSHEAR", N(v(6))),
                                 T("GMODEL", "2"), S("VOLTTIME", N(v(8))), S("ENDT", N(v(10))),
                                 Param("P_DisconStateMachineStartTime", "0")})
            ' The triples put 1.2 in P3 and 90 in P4 (column 16). STARTOMG is 1.2 and the 90
            ' degree start pitch is written in radians, closing its .IN block with MEND. For
            ' c31_1, the state machine start is 10 (column 8), OUTSTR 5 and ENDT 100.
            Case "dlc31"
                ' P3 start speed, P4 start pitch; 4 USPD, 5 FLINC, 6 WDIR, 7 WSHEAR, 8 state machine
                ' start, 9 OUTSTR, 10 ENDT.
                Return Make("DLC31", "DLC31",
                    {R("c31_1", 4, 8, 0, 0.2, 10, 5, 100), R("c31_2", 25, 8, 10, 0.14, 15, 10, 110)},
                    Function(v) {"CALCULATION" & vbTab & "13" & vbCrLf, W("USPD", N(v(3))), W("FLINC", N(v(4) * (3.14159 / 180))),
                                 S("STARTOMG", "1.2"), S("STARTPIT", N(90 * (3.14159 / 180))), T("SPITRT", " 0"),
                                 S("OUTSTR", N(v(8))), Param("P_DisconStateMachineStartTime", N(v(7)))},
                    Function(v) {"CALCN" & vbTab & "13" & vbCrLf, W("WDIR", N(v(5) * (3.14159 / 180))), S("WSHEAR", N(v(6))),
                                 S("STARTOMG", "1.2"), S("STARTPIT", N(90 * (3.14159 / 180))) & "MEND", S("ENDT", N(v(9))),
                                 Param("P_DisconStateMachineStartTime", N(v(7)))},
                    3, 16, 1.2, 4, 16, 90)
            ' No header cells are set. CALCULATION is 10, and the stop comes from TIMER1
            ' (threshold 60, StopCommand=50) with TIMER2's input line expected right after.
            Case "dlc31_swt"
                ' 4 USPD, 5 FLINC, 6 WDIR, 7 WSHEAR, 9 OUTSTR, 10 ENDT; the controller's timers stop
                ' the turbine.
                Return Make("DLC31", "DLC31",
                    {R("c31s_1", 4, 8, 0, 0.2, 10, 5, 100), R("c31s_2", 25, 8, 10, 0.14, 15, 10, 110)},
                    Function(v) {"CALCULATION" & vbTab & "10" & vbCrLf, W("USPD", N(v(3))), W("WDIR", N(v(5) * (3.14159 / 180))),
                                 S("WSHEAR", N(v(6))), S("OUTSTR", N(v(8))), S("ENDT", N(v(9))),
                                 T("TIMER1::Threshold", "60"),
                                 T("TIMER1::Output", "StopCommand=50") & "TIMER2::Input                               SimulationPhase" & vbCrLf,
                                 T("TIMER2::Threshold", "2.0"), T("TIMER2::Output", "StopCommand=0")},
                    Nothing)
            ' Turbulent wind with the same P3 and P4 start cells as dlc31. For c32_1, TI 24
            ' becomes 0.24, the state machine start is 10 from column 13, OUTSTR is 5 and ENDT is
            ' 100.
            Case "dlc32"
                ' P3 start speed, P4 start pitch; 13 state machine start, 14 OUTSTR, 15 ENDT.
                Return Make("DLC32", "DLC32",
                    {R("c32_1", 4, Nothing, 24, 19.2, 12, 8, 0, "s1", 0.2, 10, 5, 100),
                     R("c32_2", 25, Nothing, 15, 12, 7.5, 8, 10, "s2", 0.14, 15, 10, 110)},
                    Function(v) {"CALCULATION" & vbTab & "13" & vbCrLf, W("UBAR", N(v(3))), W("TI", N(v(5) / 100)), Windf(v),
                                 S("STARTOMG", "1.2"), S("STARTPIT", N(90 * K)), S("OUTSTR", N(v(13))),
                                 Param("P_DisconStateMachineStartTime", N(v(12)))},
                    Function(v) {W("TI_W", N(v(7) / 100)), W("FLINC", N(v(8) * K)), Windf(v), S("STARTPIT", N(90 * K)),
                                 S("ENDT", N(v(14))), Param("P_DisconStateMachineStartTime", N(v(12)))},
                    3, 16, 1.2, 4, 16, 90)
            ' Start speed and pitch go to T4 and T5 rather than P3 and P4. For c33_1: DIRAMP 60
            ' degrees in radians, DIRTIMEP 6, DIRSTIME 10, FLINC 8, state machine start 10, OUTSTR
            ' 5 and ENDT 100.
            Case "dlc33"
                ' T4 start speed, T5 start pitch; 4 WSSTRT, 7 DIRAMP, 9 DIRTIMEP, 10 DIRSTIME, 11
                ' FLINC, 13 WSHEAR, 14 state machine start, 15 OUTSTR, 16 ENDT.
                Return Make("DLC33", "DLC33",
                    {R("c33_1", 4, Nothing, Nothing, 60, Nothing, 6, 10, 8, Nothing, 0.2, 10, 5, 100),
                     R("c33_2", 25, Nothing, Nothing, 30, Nothing, 6, 20, 8, Nothing, 0.14, 15, 10, 110)},
                    Function(v) {"CALCULATION" & vbTab & "13" & vbCrLf, T("WMODEL", "4"), W("WSSTRT", N(v(3))),
                                 W("DIRAMP", N(v(6) * K)), T("DIRTYPE", "H"), W("DIRTIMEP", N(v(8))), W("DIRSTIME", N(v(9))),
                                 S("STARTOMG", "1.2"), S("STARTPIT", N(90 * K)), S("OUTSTR", N(v(14))),
                                 Param("P_DisconStateMachineStartTime", N(v(13)))},
                    Function(v) {W("DIRAMP", N(v(6) * K)), W("FLINC", N(v(10) * K)), S("WSHEAR", N(v(12))),
                                 S("STARTOMG", "1.2"), S("ENDT", N(v(15))), Param("P_DisconStateMachineStartTime", N(v(13)))},
                    4, 20, 1.2, 5, 20, 90)
            ' Calculation 11 with stop model 2. PITRAT 0 must follow NSTOPMODEL directly in the
            ' .$PJ, as MEND does in the .IN. T_STOP is 40 from column 9.
            Case "dlc41"
                ' Constant wind: 4 USPD, 5 FLINC, 6 WDIR, 7 WSHEAR, 8 azimuth, 9 T_STOP, 10 OUTSTR, 11
                ' ENDT.
                Return Make("DLC41", "DLC41",
                    {R("c41_1", 4, 8, 0, 0.2, 45, 40, 30, 100), R("c41_2", 25, 8, 10, 0.14, 90, 45, 35, 110)},
                    Function(v) {"CALCULATION" & vbTab & "11" & vbCrLf, W("USPD", N(v(3))), W("FLINC", N(v(4) * (3.14159 / 180))),
                                 S("INAZI", N(v(7) * (3.14159 / 180))), T("NSTOPMODEL", "2") & T("PITRAT", " 0"),
                                 S("T_STOP", N(v(8))), S("OUTSTR", N(v(9))), S("ENDT", N(v(10)))},
                    Function(v) {"CALCN" & vbTab & "11" & vbCrLf, W("WDIR", N(v(5) * (3.14159 / 180))), S("WSHEAR", N(v(6))),
                                 T("NSTOPMODEL", "2") & "MEND", S("T_STOP", N(v(8))), S("ENDT", N(v(10)))})
            ' With no azimuth column, the stop time sits in column 8 and becomes the TIMER1
            ' threshold 40 with StopCommand=50.
            Case "dlc41_swt"
                ' 4 USPD, 5 FLINC, 6 WDIR, 7 WSHEAR, 8 stop time (TIMER1), 9 OUTSTR, 10 ENDT.
                Return Make("DLC41", "DLC41",
                    {R("c41s_1", 4, 8, 0, 0.2, 40, 30, 100), R("c41s_2", 25, 8, 10, 0.14, 45, 35, 110)},
                    Function(v) {"CALCULATION" & vbTab & "10" & vbCrLf, W("USPD", N(v(3))), W("FLINC", N(v(4) * (3.14159 / 180))),
                                 S("WSHEAR", N(v(6))), T("TIMER1::Threshold", N(v(7))), T("TIMER1::Output", "StopCommand=50"),
                                 S("OUTSTR", N(v(8))), S("ENDT", N(v(9)))},
                    Nothing)
            ' As dlc41 with turbulent wind: azimuth 45 from column 13, T_STOP 40 from column 14,
            ' OUTSTR 30 and ENDT 100.
            Case "dlc42"
                ' 13 azimuth, 14 T_STOP, 15 OUTSTR, 16 ENDT.
                Return Make("DLC42", "DLC42",
                    {R("c42_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 45, 40, 30, 100),
                     R("c42_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 90, 45, 35, 110)},
                    Function(v) {"CALCULATION" & vbTab & "11" & vbCrLf, W("UBAR", N(v(3))), W("TI", N(v(5) / 100)), Windf(v),
                                 S("INAZI", N(v(12) * K)), T("NSTOPMODEL", "2") & T("PITRAT", " 0"), S("T_STOP", N(v(13))),
                                 S("OUTSTR", N(v(14)))},
                    Function(v) {W("TI_V", N(v(6) / 100)), W("WDIR", N(v(9) * K)), Windf(v), T("NSTOPMODEL", "2") & "MEND",
                                 S("T_STOP", N(v(13))), S("ENDT", N(v(15)))})
            ' Columns 13 to 15 stay empty, and the wind path uses the DLC16(21_22_24_42_51) group
            ' instead of the default.
            Case "dlc42_swt"
                ' 4 UBAR, 6-8 TI, 9 FLINC, 10 WDIR, 11 seed, 12 WSHEAR, 16 stop time (TIMER1), 17
                ' OUTSTR, 18 ENDT.
                Return Make("DLC42", "DLC42",
                    {R("c42s_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, Nothing, Nothing, Nothing, 40, 30, 100),
                     R("c42s_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, Nothing, Nothing, Nothing, 45, 35, 110)},
                    Function(v) {"CALCULATION" & vbTab & "10" & vbCrLf, W("UBAR", N(v(3))), W("TI", N(v(5) / 100)),
                                 W("TI_W", N(v(7) / 100)), W("WDIR", N(v(9) * K)), Windf(v, "DLC16(21_22_24_42_51)"),
                                 S("WSHEAR", N(v(11))), T("TIMER1::Threshold", N(v(15))), T("TIMER1::Output", "StopCommand=50"),
                                 S("OUTSTR", N(v(16))), S("ENDT", N(v(17)))},
                    Nothing)
            ' Like dlc24b but radians use K. TIMEVAL is the column 15 safety system time, 40 or
            ' 70, with TIMEON -1.
            Case "dlc51"
                ' 13 azimuth, 14 OUTSTR, 15 safety system time, 16 ENDT.
                Return Make("DLC51", "DLC51",
                    {R("c51_1", 12, Nothing, 16, 12.8, 8, 8, 30, "s1", 0.2, 45, 30, 40, 630),
                     R("c51_2", 14, Nothing, 15, 12, 7.5, 8, -30, "s2", 0.14, 90, 60, 70, 660)},
                    Function(v) {W("UBAR", N(v(3))), W("TI", N(v(5) / 100)), Windf(v), S("INAZI", N(v(12) * K)),
                                 S("TIMEON", "-1"), S("TIMEVAL", N(v(14))), S("ENDT", N(v(15)))},
                    Function(v) {W("TI_V", N(v(6) / 100)), W("FLINC", N(v(8) * K)), Windf(v), S("OUTSTR", N(v(13))),
                                 "TIME  1" & vbCrLf & "TIMEVAL" & vbTab & vbTab & N(v(14)) & vbCrLf & "SCIRC"})
        End Select
        ' Reached only when no Case matches, so an unlisted label and flag pair fails with the
        ' label as message.
        Throw New ArgumentException(label)
    End Function

End Class
