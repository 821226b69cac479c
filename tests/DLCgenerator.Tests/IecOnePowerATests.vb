' The IEC 61400-1 power production generators of DLC 1.1 to 2.2b, each run through the form on the
' template pair data/iec_1_power_a.$PJ and .IN with a workbook of two run rows (11 and 12): both run
' folders are written, and each file holds its row's values in the right keys.
Public Class IecOnePowerATests

    ' The two factors that the generators turn degrees into radians with.
    Private Const deg As Double = 0.01745327777777778
    ''' <summary>
    ''' Both factors turn degrees into radians. The expected radians are compared as printed
    ''' doubles, so each case builds them with the helper whose factor is written the same way: Rad
    ''' uses deg and Rad5 uses deg5. For example, FLINC 8 is expected as Rad(8) for dlc12 and as
    ''' Rad5(8) for dlc13.
    ''' </summary>
    Private Const deg5 As Double = 3.14159 / 180
    ''' <summary>
    ''' Passed as the bladed argument only for generator names containing _v48. It also decides
    ''' which step limit lines the dlc22 type d checks expect.
    ''' </summary>
    Private Const bladed48 As String = "D:\Program Files (x86)\DNV GL\Bladed 4.8"

    ' One generator's run: the form's case label and options, the workbook, and per run file (under
    ' run\) the texts that it must hold, where "\t" is a tab, "\n" a line end and "{out}" the
    ' output folder.
    Private Class GeneratorCase
        ''' <summary>
        ''' The generator name up to its first underscore, so dlc22_v48_swt runs the form's dlc22
        ''' case and dlc21_swt runs dlc21.
        ''' </summary>
        Public Label As String
        ''' <summary>
        ''' True only for names ending in _swt. It goes to RunCase, and the dlc22 checks choose
        ''' their expected lines by it.
        ''' </summary>
        Public Swt As Boolean
        ''' <summary>
        ''' Keeps its initializer unless the name contains _v48, and goes to RunCase as the bladed
        ''' argument either way.
        ''' </summary>
        Public Bladed As String = ""
        ''' <summary>
        ''' Sheet name to that sheet's cells, keyed by row number. Each Object() holds a row from
        ''' column 1 at index 0, so index 2 is column 3.
        ''' </summary>
        Public Sheets As New Dictionary(Of String, Dictionary(Of Integer, Object()))
        ''' <summary>
        ''' Pairs of a run file path under run\ and the texts that file must contain. The same file
        ''' may appear in several pairs, as the dlc22 loop adds its fault checks apart from the
        ''' common ones.
        ''' </summary>
        Public Checks As New List(Of KeyValuePair(Of String, String()))

        ''' <summary>
        ''' Appends rather than merges, so texts given for one file in separate calls are all
        ''' checked.
        ''' </summary>
        Public Sub Expect(ByVal file As String, ParamArray ByVal texts() As String)
            Checks.Add(New KeyValuePair(Of String, String())(file, texts))
        End Sub
    End Class

    ''' <summary>
    ''' CaseOf maps each name to both the form's case and the expected texts, so a new InlineData
    ''' needs a matching Case there.
    ''' </summary>
    <Theory>
    <InlineData("dlc11")>
    <InlineData("dlc12")>
    <InlineData("dlc13")>
    <InlineData("dlc14")>
    <InlineData("dlc15")>
    <InlineData("dlc21")>
    <InlineData("dlc21_swt")>
    <InlineData("dlc21a")>
    <InlineData("dlc21b")>
    <InlineData("dlc21c")>
    <InlineData("dlc21d")>
    <InlineData("dlc22")>
    <InlineData("dlc22_swt")>
    <InlineData("dlc22_v48")>
    <InlineData("dlc22_v48_swt")>
    <InlineData("dlc22a")>
    <InlineData("dlc22b")>
    Public Sub Generator_writes_each_row_into_its_run_files(ByVal generator As String)
        Dim c As GeneratorCase = CaseOf(generator)
        ' Every case uses the iec_1_power_a template pair, and the run files are read below the
        ' folder this returns.
        Dim folder As String = RunCase(c.Label, c.Sheets, template:="iec_1_power_a", swt:=c.Swt, bladed:=c.Bladed)
        For Each check In c.Checks
            ' Paths are joined with forward slashes. A run file that was not written makes
            ' ReadAllText throw, which fails the case.
            Dim text As String = File.ReadAllText(folder & "/run/" & check.Key)
            For Each expected In check.Value
                ' The \t and \n codes are expanded before {out} is replaced, so a tab or line end
                ' is never produced from the output folder's own backslashes. A match anywhere in
                ' the file passes, which is why most texts begin with a line end to pin the key to
                ' the start of its line.
                Assert.Contains(expected.Replace("\t", vbTab).Replace("\n", vbCrLf).Replace("{out}", folder), text)
            Next
        Next
    End Sub

    ' DLC 2.1d on a copy of the template pair with IDLING and LOSS blocks (and the project's "0LOSS"
    ' line) in place of its YAWFAIL and YAWCON blocks adds both yaw blocks and their "0" lines.
    <Fact>
    Public Sub Dlc21d_adds_the_yaw_blocks_that_the_template_lacks()
        ' Writes a modified copy of both templates under data/iec_1_yawless, so the shared
        ' iec_1_power_a pair stays as the theory expects it.
        For Each ext In {".$PJ", ".IN"}
            Dim content As String = File.ReadAllText("data/iec_1_power_a" & ext)
            ' (?s) lets .*? cross line ends. The lazy match runs from MSTART YAWFAIL to the first
            ' MEND after MSTART YAWCON, replacing both blocks at once. The pattern needs a CRLF
            ' after MEND; with no match the content is written back unchanged.
            content = Text.RegularExpressions.Regex.Replace(content, "(?s)MSTART YAWFAIL.*?MSTART YAWCON.*?MEND\r\n",
                "MSTART IDLING" & vbCrLf & "MEND" & vbCrLf & vbCrLf & "MSTART LOSS" & vbCrLf & "MEND" & vbCrLf & If(ext = ".$PJ", vbCrLf & "0LOSS" & vbCrLf, ""))
            File.WriteAllText("data/iec_1_yawless" & ext, content)
        Next
        Dim c As GeneratorCase = CaseOf("dlc21d")
        ' Same sheets as the dlc21d theory case. Only the template differs, and swt and bladed are
        ' not passed.
        Dim folder As String = RunCase(c.Label, c.Sheets, template:="iec_1_yawless")
        Dim pj As String = File.ReadAllText(folder & "/run/DLC21d/r1/r1.$PJ")
        ' FAILTIME 10 is row 11's fault time in column 15, now written into a YAWFAIL block the
        ' form had to add.
        Assert.Contains("MSTART YAWFAIL" & vbCrLf & "FAILTIME" & vbTab & " 10" & vbCrLf & "FAILTYPE" & vbTab & "R" & vbCrLf, pj)
        ' The added 0YAWCON and 0YAWFAIL lines must come directly before the project's existing
        ' 0LOSS line, in that order.
        Assert.Contains("0YAWCON" & vbCrLf & "0YAWFAIL" & vbCrLf & "0LOSS" & vbCrLf, pj)
    End Sub

    Private Shared Function Rad(ByVal degrees As Double) As String
        ' The invariant culture prints a '.' decimal point whatever the machine's culture,
        ' matching the dotted numbers in the expected texts. Rad(8) is about 0.1396.
        Return (degrees * deg).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Rad5(ByVal degrees As Double) As String
        ' Formatted like Rad, differing only in the factor multiplied by.
        Return (degrees * deg5).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ' A run row with the columns most sheets share: 3 run name, 4 mean wind speed, 6 to 8
    ' turbulence in percent, 9 inclination and 10 direction in degrees, 11 wind file name, 12 shear,
    ' then the columns from 13 on.
    Private Shared Function Row(ByVal run As String, ByVal ubar As Double, ByVal ti As Double, ByVal ti_v As Double, ByVal ti_w As Double, ByVal flinc As Double, ByVal wdir As Double, ByVal wind As String, ByVal shear As Double, ParamArray ByVal rest() As Object) As Object()
        ' Index is column minus 1. The run name sits at index 2, index 4 (column 5) is left empty,
        ' and rest starts at index 12, column 13. For example, Row("r1", 10, 12, ...) puts UBAR 10
        ' in column 4 and TI 12 percent in column 6, which the files hold as 0.12.
        Return New Object() {Nothing, Nothing, run, ubar, Nothing, ti, ti_v, ti_w, flinc, wdir, wind, shear}.Concat(rest).ToArray()
    End Function

    ' A row with only the cell of column 20.
    Private Shared Function Column20(ByVal value As Object) As Object()
        ' cells(19) declares indices 0 to 19, so the value lands in column 20 with every earlier
        ' cell Nothing.
        Dim cells(19) As Object
        cells(19) = value
        Return cells
    End Function

    ' The controller parameter's InitialValue line after its name.
    Private Shared Function Initial(ByVal name As String, ByVal value As String) As String
        ' Uses the \n code, which the theory expands to CRLF, and the entity-escaped tags the
        ' files hold. The opening Name tag is left off, so the match starts right after it.
        Return name & "&lt;/Name&gt;\n&lt;InitialValue&gt;" & value & "&lt;/InitialValue&gt;\n"
    End Function

    Private Shared Function CaseOf(ByVal generator As String) As GeneratorCase
        ' Splitting at underscores and taking the first part gives the form's case label. _swt
        ' counts only at the end of the name, while _v48 counts anywhere.
        Dim c As New GeneratorCase With {.Label = generator.Split("_"c)(0), .Swt = generator.EndsWith("_swt")}
        If generator.Contains("_v48") Then c.Bladed = bladed48
        Select Case generator
            Case "dlc11"
                ' For r1: UBAR 10; TI, TI_V and TI_W 12, 9 and 6 percent; FLINC 8 and WDIR 30
                ' degrees; seed s1; shear 0.2. Then output start 0.05 (column 13) and end 600
                ' (column 14).
                c.Sheets("DLC11") = Rows(11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 0.05, 600),
                                         Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 0.1, 700))
                ' Percentages are divided by 100 (12 → 0.12). The wind path is W:\wind\, the
                ' case's folder, the mean speed and the seed name. The speed trip parameter is
                ' expected as 999.
                c.Expect("DLC11/r1/r1.$PJ", "\nCALCULATION\t10\n", "\nUBAR\t\t10\n", "\nTI\t\t0.12\n", "\nWINDF\tW:\wind\DLC11\10\s1.wnd\n",
                         "\nBMFLAP\t0\n", Initial("P_MaxGeneratorSpeedForSwTrip", "999"))
                ' PATH is the run's own folder under the output folder, written with backslashes.
                ' The .IN repeats the run name and calculation number 10.
                c.Expect("DLC11/r1/dtbladed.IN", "PATH\t{out}\run\DLC11\r1\n", "\nRUNNAME\tr1\n", "\nCALCN\t10\n", "\nTI_V\t\t0.09\n", "\nENDT\t 600\n")
                ' FLINC and WDIR come out in radians, while shear and output start pass through as
                ' given.
                c.Expect("DLC11/r2/r2.$PJ", "\nUBAR\t\t14\n", "\nTI_W\t\t0.07\n", "\nFLINC\t\t" & Rad(4) & "\n", "\nWDIR\t\t" & Rad(60) & "\n", "\nWSHEAR\t 0.14\n", "\nOUTSTR\t 0.1\n")
                c.Expect("DLC11/r2/dtbladed.IN", "PATH\t{out}\run\DLC11\r2\n", "\nRUNNAME\tr2\n", "\nWINDF\tW:\wind\DLC11\14\s2.wnd\n", "\nBL_USER\t0\n", Initial("P_MaxGeneratorSpeedForSwTrip", "999"))
            Case "dlc12"
                ' Same rows as dlc11. The wind paths use the DLC12(91_95) folder instead.
                c.Sheets("DLC12") = Rows(11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 0.05, 600),
                                         Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 0.1, 700))
                c.Expect("DLC12/r1/r1.$PJ", "\nCALCULATION\t10\n", "\nUBAR\t\t10\n", "\nTI\t\t0.12\n", "\nWINDF\tW:\wind\DLC12(91_95)\10\s1.wnd\n", "\nFLINC\t\t" & Rad(8) & "\n")
                c.Expect("DLC12/r1/dtbladed.IN", "PATH\t{out}\run\DLC12\r1\n", "\nRUNNAME\tr1\n", "\nTI_W\t\t0.06\n", "\nENDT\t 600\n")
                c.Expect("DLC12/r2/r2.$PJ", "\nUBAR\t\t14\n", "\nWDIR\t\t" & Rad(60) & "\n", "\nWSHEAR\t 0.14\n", "\nOUTSTR\t 0.1\n")
                c.Expect("DLC12/r2/dtbladed.IN", "PATH\t{out}\run\DLC12\r2\n", "\nRUNNAME\tr2\n", "\nTI_V\t\t0.11\n", "\nWINDF\tW:\wind\DLC12(91_95)\14\s2.wnd\n")
            ' The three empty arrays stand for rows 8 to 10, so the run rows still fall on 11 and
            ' 12 after the row 7 label cell.
            Case "dlc13"
                ' Row 7, column 9 names the run folder DLC13_[value].
                c.Sheets("DLC13") = Rows(7, {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "A"}, {}, {}, {},
                                         Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 0.05, 600),
                                         Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 0.1, 700))
                ' DLC13 radians are built with Rad5. Both controller start time 9999 and speed
                ' trip 999 are expected.
                c.Expect("DLC13_A/r1/r1.$PJ", "\nUBAR\t\t10\n", "\nTI\t\t0.12\n", "\nFLINC\t\t" & Rad5(8) & "\n", "\nWINDF\tW:\wind\DLC12(91_95)\10\s1.wnd\n",
                         Initial("P_DisconStateMachineStartTime", "9999"), Initial("P_MaxGeneratorSpeedForSwTrip", "999"))
                c.Expect("DLC13_A/r1/dtbladed.IN", "PATH\t{out}\run\DLC13_A\r1\n", "\nRUNNAME\tr1\n", "\nENDT\t 600\n", Initial("P_DisconStateMachineStartTime", "9999"))
                c.Expect("DLC13_A/r2/r2.$PJ", "\nUBAR\t\t14\n", "\nWDIR\t\t" & Rad5(60) & "\n", "\nWSHEAR\t 0.14\n")
                c.Expect("DLC13_A/r2/dtbladed.IN", "PATH\t{out}\run\DLC13_A\r2\n", "\nTI_W\t\t0.07\n", "\nOUTSTR\t 0.1\n", Initial("P_MaxGeneratorSpeedForSwTrip", "999"))
            Case "dlc14"
                ' 4 speed start, 5 speed amplitude, 6 direction amplitude, 8 period, 9 start time,
                ' 10 inclination, 11 direction start, 12 shear, 13 azimuth, 14 output start, 15 end.
                c.Sheets("DLC14") = Rows(11, {Nothing, Nothing, "r1", 10, 4.5, 30, Nothing, 10.5, 20, 8, 15, 0.2, 90, 0.05, 600},
                                         {Nothing, Nothing, "r2", 12, 3, 40, Nothing, 12, 30, 4, 20, 0.14, 45, 0.1, 700})
                ' WMODEL 4 with WSTYPE and DIRTYPE H. Direction start 15 (column 11), direction
                ' amplitude 30 (column 6) and azimuth 90 (column 13) go through Rad. Speeds and
                ' times pass unchanged: WSSTIME 20 from column 9, WSTIMEP 10.5 from column 8.
                c.Expect("DLC14/r1/r1.$PJ", "\nWMODEL\t4\n", "\nWSSTRT\t\t10\n", "\nWSAMP\t\t4.5\n", "\nWSSTIME\t\t20\n", "\nWSTIMEP\t\t10.5\n", "\nWSTYPE\tH\n",
                         "\nDIRSTRT\t\t" & Rad(15) & "\n", "\nDIRAMP\t\t" & Rad(30) & "\n", "\nDIRTYPE\tH\n", "\nINAZI\t " & Rad(90) & "\n")
                ' The column 8 period is also written as DIRTIMEP.
                c.Expect("DLC14/r1/dtbladed.IN", "PATH\t{out}\run\DLC14\r1\n", "\nRUNNAME\tr1\n", "\nDIRTIMEP\t\t10.5\n", "\nFLINC\t\t" & Rad(8) & "\n", "\nENDT\t 600\n")
                c.Expect("DLC14/r2/r2.$PJ", "\nWSSTRT\t\t12\n", "\nDIRSTIME\t\t30\n", "\nWSHEAR\t 0.14\n", "\nOUTSTR\t 0.1\n")
                c.Expect("DLC14/r2/dtbladed.IN", "PATH\t{out}\run\DLC14\r2\n", "\nWSAMP\t\t3\n", "\nINAZI\t " & Rad(45) & "\n")
            Case "dlc15"
                ' 4 speed start, 10 amplitude, 11 shear direction, 13 period, 14 start time,
                ' 15 inclination, 16 direction, 17 shear, 18 azimuth, 19 output start, 20 end.
                c.Sheets("DLC15") = Rows(11, {Nothing, Nothing, "r1", 10, Nothing, Nothing, Nothing, Nothing, Nothing, 2.5, "Vertical", Nothing, 10.5, 20, 8, 15, 0.2, 90, 0.05, 600},
                                         {Nothing, Nothing, "r2", 12, Nothing, Nothing, Nothing, Nothing, Nothing, 3, "Horizontal", Nothing, 12, 30, 4, 20, 0.14, 45, 0.1, 700})
                ' Column 11 picks the gust axis. r1's Vertical writes the amplitude 2.5 as VWSAMP
                ' with HWSAMP 0. r2's Horizontal writes HWSAMP 3 with VWSAMP 0, and its period and
                ' start time as HWSTIMEP and HWSSTIME.
                c.Expect("DLC15/r1/r1.$PJ", "\nWSSTRT\t\t10\n", "\nVWSAMP\t\t2.5\n", "\nVWSTIMEP\t\t10.5\n", "\nVWSSTIME\t\t20\n", "\nHWSAMP\t\t0\n",
                         "\nFLINC\t\t" & Rad5(8) & "\n", "\nDIRSTRT\t\t" & Rad5(15) & "\n", "\nINAZI\t " & Rad5(90) & "\n")
                c.Expect("DLC15/r1/dtbladed.IN", "PATH\t{out}\run\DLC15\r1\n", "\nRUNNAME\tr1\n", "\nVWSAMP\t\t2.5\n", "\nWSHEAR\t 0.2\n", "\nENDT\t 600\n")
                c.Expect("DLC15/r2/r2.$PJ", "\nHWSAMP\t\t3\n", "\nHWSTIMEP\t\t12\n", "\nHWSSTIME\t\t30\n", "\nVWSAMP\t\t0\n", "\nOUTSTR\t 0.1\n")
                c.Expect("DLC15/r2/dtbladed.IN", "PATH\t{out}\run\DLC15\r2\n", "\nHWSAMP\t\t3\n", "\nINAZI\t " & Rad5(45) & "\n")
            Case "dlc21"
                ' 13 output start, 14 fault time, 15 end, 16 fault type, 17 pitch rate.
                c.Sheets("DLC21") = Rows(11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 0.05, 10, 600, "a"),
                                         Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 0.1, 20, 700, "d", 8))
                ' Type a writes FAULTVAL 7 at the column 14 fault time. r1 has no column 17, and
                ' its P_FaultPitchRunawayRate is 0.
                c.Expect("DLC21/r1/r1.$PJ", "\nCALCULATION\t10\n", "\nUBAR\t\t10\n", "\nTI\t\t0.12\n", "\nWINDF\tW:\wind\DLC13(21_22_24_51)\10\s1.wnd\n", "\nENDT\t 600\n",
                         "\nFAULTENABLED\tTrue\nFAULTTIME\t 10\nFAULTVAL\t 7\n", Initial("P_FaultPitchRunawayRate", "0"))
                ' Type d writes FAULTVAL 6 and turns the column 17 rate of 8 degrees into Rad(8)
                ' for P_FaultPitchRunawayRate.
                c.Expect("DLC21/r2/r2.$PJ", "\nUBAR\t\t14\n", "\nFLINC\t\t" & Rad(4) & "\n", "\nOUTSTR\t 0.1\n",
                         "\nFAULTENABLED\tTrue\nFAULTTIME\t 20\nFAULTVAL\t 6\n", Initial("P_FaultPitchRunawayRate", Rad(8)))
            Case "dlc21_swt"
                ' Three rows, so a third run folder r3 is written. The rows take fault types a, b
                ' and d in turn.
                c.Sheets("DLC21") = Rows(11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 0.05, 10, 600, "a"),
                                         Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 0.1, 20, 700, "b", 8),
                                         Row("r3", 14, 15, 11, 7, 4, 60, "s2", 0.14, 0.1, 30, 700, "d", 8))
                ' Under SWT, type a becomes a TIMER1 stop at the fault time 10 with
                ' StopCommand=60, and pitch failure stays off as N,N,N.
                c.Expect("DLC21/r1/r1.$PJ", "\nUBAR\t\t10\n", "\nFLINC\t\t" & Rad5(8) & "\n", "\nWINDF\tW:\wind\DLC13(21_22_24_51)\10\s1.wnd\n",
                         "\nTIMER1::Threshold\t 10\nTIMER1::Output\tStopCommand=60\n", "\nPFAIL\tN,N,N\n")
                Dim rate As String = Rad5(8)
                ' Type b writes pitch failure R,M,M at time 20 with RECOV -1, 0, 0 and the column
                ' 17 rate in radians for each of three blades. It also expects a timed event at
                ' 20.25 (fault time plus 0.25) and a TIMER1 threshold of 0.
                c.Expect("DLC21/r2/r2.$PJ", "\nUBAR\t\t14\n", "\nENDT\t 700\n", "\nPFAIL\tR,M,M\n", "\nFAILTIME\t 20\nRECOV\t -1, 0, 0\nFAILRATE\t " & rate & ", " & rate & ", " & rate & "\n",
                         "\nTIMEON\t -1\nTIME\t 2\nTIMEVAL\t 20.25\n", "\nTIMER1::Threshold\t 0\n")
                ' Type d expects the same failure as b but with RECOV -1, -1, -1.
                c.Expect("DLC21/r3/r3.$PJ", "\nPFAIL\tR,M,M\n", "\nFAILTIME\t 30\nRECOV\t -1, -1, -1\nFAILRATE\t " & rate & ", " & rate & ", " & rate & "\n")
            Case "dlc21a"
                ' 13 azimuth, 14 output start, 15 fault time, 16 end.
                c.Sheets("DLC21a") = Rows(11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 90, 0.05, 10, 600),
                                          Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 45, 0.1, 20, 700))
                ' FAULTVAL 7 at the column 15 fault time. The .IN holds both values in a DISCON
                ' block, with spaces instead of a tab after the keys.
                c.Expect("DLC21a/r1/r1.$PJ", "\nUBAR\t\t10\n", "\nFLINC\t\t" & Rad5(8) & "\n", "\nINAZI\t " & Rad5(90) & "\n", "\nENDT\t 600\n",
                         "\nFAULTENABLED\tTrue\nFAULTTIME\t 10\nFAULTVAL\t 7\n")
                c.Expect("DLC21a/r1/dtbladed.IN", "PATH\t{out}\run\DLC21a\r1\n", "\nRUNNAME\tr1\n", "\nTI\t\t0.12\n", "\nMSTART DISCON\nFAULTTIME  10\nFAULTVAL 7\nMEND\n")
                c.Expect("DLC21a/r2/r2.$PJ", "\nWINDF\tW:\wind\DLC13(21_22_24_51)\14\s2.wnd\n", "\nOUTSTR\t 0.1\n", "\nFAULTTIME\t 20\n")
                c.Expect("DLC21a/r2/dtbladed.IN", "PATH\t{out}\run\DLC21a\r2\n", "\nWDIR\t\t" & Rad5(60) & "\n", "\nINAZI\t " & Rad5(45) & "\n", "\nFAULTTIME  20\nFAULTVAL 7\nMEND\n")
            Case "dlc21b", "dlc21c"
                ' 13 azimuth, 14 output start, 15 fault time, 16 end, 17 pitch rate.
                Dim sheet As String = "DLC" & generator.Substring(3)
                c.Sheets(sheet) = Rows(11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 90, 0.05, 10, 600, 8),
                                       Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 45, 0.1, 20, 700, 6))
                ' FAILRATE lists the column 17 rate in radians three times, once per blade: 8
                ' degrees for r1 and 6 for r2.
                Dim r1 As String = Rad(8) & ", " & Rad(8) & ", " & Rad(8)
                Dim r2 As String = Rad(6) & ", " & Rad(6) & ", " & Rad(6)
                c.Expect(sheet & "/r1/r1.$PJ", "\nUBAR\t\t10\n", "\nFLINC\t\t" & Rad(8) & "\n", "\nINAZI\t " & Rad(90) & "\n", "\nENDT\t 600\n",
                         "\nPFAIL\tR,M,M\n", "\nFAILTIME\t 10\nRECOV\t -1, 0, 0\nFAILRATE\t " & r1 & "\n")
                ' In the .IN the failure sits in an RTOL block, with RECOV Y,N,N and ATOLAZ 0
                ' where the .$PJ has -1, 0, 0.
                c.Expect(sheet & "/r1/dtbladed.IN", "PATH\t{out}\run\" & sheet & "\r1\n", "\nRUNNAME\tr1\n", "\nTI\t\t0.12\n",
                         "\nMSTART RTOL\nPFAIL\tR,M,M\nFAILTIME\t 10\nRECOV\t Y,N,N\nATOLAZ\t 0\nFAILRATE\t " & r1 & "\nMEND\n")
                c.Expect(sheet & "/r2/r2.$PJ", "\nWINDF\tW:\wind\DLC13(21_22_24_51)\14\s2.wnd\n", "\nOUTSTR\t 0.1\n", "\nFAILTIME\t 20\nRECOV\t -1, 0, 0\nFAILRATE\t " & r2 & "\n")
                c.Expect(sheet & "/r2/dtbladed.IN", "PATH\t{out}\run\" & sheet & "\r2\n", "\nWDIR\t\t" & Rad(60) & "\n", "\nINAZI\t " & Rad(45) & "\n",
                         "\nFAILTIME\t 20\nRECOV\t Y,N,N\nATOLAZ\t 0\nFAILRATE\t " & r2 & "\nMEND\n")
            Case "dlc21d"
                ' 13 azimuth, 14 output start (row 11's also the state machine start), 15 fault
                ' time, 16 end, 17 yaw rate; row 3, column 20 the yaw friction in kNm.
                c.Sheets("DLC21d") = New Dictionary(Of Integer, Object()) From {
                    {3, Column20(25)},
                    {11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 90, 30, 10, 600, 8)},
                    {12, Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 45, 40, 20, 700, 6)}}
                ' QCOUL is the row 3 friction times 1000, so 25 kNm gives 25000, with YMODEL 2.
                ' FAILTIME 10 comes from column 15 and FAILRATE Rad(8) from column 17, with the
                ' yaw end stop off.
                c.Expect("DLC21d/r1/r1.$PJ", "\nUBAR\t\t10\n", "\nFLINC\t\t" & Rad(8) & "\n", "\nINAZI\t " & Rad(90) & "\n", "\nOUTSTR\t 30\n", "\nENDT\t 600\n",
                         "\nYMODEL\t2\nQCOUL\t 25000\n", "\nFAILTIME\t 10\nFAILTYPE\tR\nFAILRATE\t" & Rad(8) & "\nUSEENDSTOP\t 0\n", Initial("P_DisconStateMachineStartTime", "30"))
                c.Expect("DLC21d/r1/dtbladed.IN", "PATH\t{out}\run\DLC21d\r1\n", "\nRUNNAME\tr1\n", "\nOPTNS\t 151991\n", "\nTI\t\t0.12\n",
                         "\nFAILTIME  10\nFAILTYPE\tR\nFAILRATE\t " & Rad(8) & "\n", "\nQCOUL\t 25000\n", Initial("P_DisconStateMachineStartTime", "30"))
                ' r2's own output start 40 reaches OUTSTR, yet P_DisconStateMachineStartTime stays
                ' 30, row 11's value.
                c.Expect("DLC21d/r2/r2.$PJ", "\nWINDF\tW:\wind\DLC13(21_22_24_51)\14\s2.wnd\n", "\nOUTSTR\t 40\n",
                         "\nFAILTIME\t 20\nFAILTYPE\tR\nFAILRATE\t" & Rad(6) & "\n", Initial("P_DisconStateMachineStartTime", "30"))
                c.Expect("DLC21d/r2/dtbladed.IN", "PATH\t{out}\run\DLC21d\r2\n", "\nINAZI\t " & Rad(45) & "\n", "\nFAILTIME  20\nFAILTYPE\tR\nFAILRATE\t " & Rad(6) & "\n")
            Case "dlc22", "dlc22_swt", "dlc22_v48", "dlc22_v48_swt"
                ' 13 output start, 14 fault time, 15 end, 16 fault type, 17 yaw rate or short
                ' circuit file; rows 3 to 8 of column 20 the settings of fault type d.
                Dim types() As String = {"a", "d"}
                If generator = "dlc22_swt" Then types = {"a", "b"}
                If generator = "dlc22_v48" Then types = {"c", "d"}
                If generator = "dlc22_v48_swt" Then types = {"b", "d"}
                c.Sheets("DLC22") = New Dictionary(Of Integer, Object()) From {
                    {3, Column20(1000)}, {4, Column20(1200)}, {5, Column20("plan.opt")}, {6, Column20("log.$tb")}, {7, Column20(0.001)}, {8, Column20(0.05)},
                    {11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 0.05, 10, 600, types(0), If(types(0) = "c", CObj(5), "sc1.txt"))},
                    {12, Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 0.1, 20, 700, types(1), If(types(1) = "c", CObj(5), "sc2.txt"))}}
                ' Only dlc22_swt expects FLINC built with Rad5.
                Dim flinc As String = If(generator = "dlc22_swt", Rad5(8), Rad(8))
                c.Expect("DLC22/r1/r1.$PJ", "\nCALCULATION\t10\n", "\nUBAR\t\t10\n", "\nTI\t\t0.12\n", "\nFLINC\t\t" & flinc & "\n", "\nWINDF\tW:\wind\DLC13(21_22_24_51)\10\s1.wnd\n", "\nENDT\t 600\n")
                c.Expect("DLC22/r2/r2.$PJ", "\nUBAR\t\t14\n", "\nWSHEAR\t 0.14\n", "\nOUTSTR\t 0.1\n")
                ' Adds each row's fault checks. The key gains _swt for SWT variants, so a and
                ' a_swt expect different lines.
                For i = 0 To 1
                    Dim file As String = "DLC22/r" & (i + 1) & "/r" & (i + 1) & ".$PJ"
                    Dim time As String = If(i = 0, "10", "20")
                    Select Case types(i) & If(c.Swt, "_swt", "")
                        Case "a"
                            c.Expect(file, "\nFAULTENABLED\tTrue\nFAULTTIME\t " & time & "\nFAULTVAL\t 8\n")
                        Case "a_swt"
                            ' Type a under SWT stops through TIMER1 at the fault time and adds a
                            ' generator overspeed trip at threshold 1920.
                            c.Expect(file, "\nTIMER1::Threshold\t " & time & "\nTIMER1::Output\tStopCommand=60\nGEN_OVRSPD::Threshold\t 1920\nGEN_OVRSPD::Output\tStopCommand=10\n")
                        Case "b", "b_swt"
                            c.Expect(file, "\nPFAIL\tT,M,M\n", "\nFAILTIME\t " & time & "\nRECOV\t 0, 0, 0\n")
                            ' Under SWT the b timer fires half a second after the fault, so 10
                            ' gives 10.5.
                            If c.Swt Then c.Expect(file, "\nTIMER1::Threshold\t " & time & ".5\nTIMER1::Output\tStopCommand=10\n")
                        Case "c", "c_swt"
                            ' Type c writes column 17's 5 degrees as DIRRATE in radians and leaves
                            ' pitch failure off.
                            c.Expect(file, "\nDIRRATE\t\t" & Rad(5) & "\n", "\nPFAIL\tN,N,N\n")
                        Case "d", "d_swt"
                            ' Type d takes friction 1000 and stiction 1200 from rows 3 and 4 and
                            ' the two file names from rows 5 and 6. The quoted short circuit file
                            ' comes from column 17, and the state machine start from the row's own
                            ' column 13 (0.05 or 0.1). Rows 7 and 8 feed the step limits checked
                            ' next.
                            c.Expect(file, "\nSLIPCLUTCH\t1\nSLIPCLUTCHFRICTION\t 1000\nSLIPCLUTCHSTICTION\t 1200\n", "\nOPSTP\t plan.opt\nTLOGBUF\t log.$tb\n",
                                     "\nSHORTCIRC\t 1\nSCFAILTIME\t " & time & "\nGENSCFILE\t'sc" & (i + 1) & ".txt'\n", Initial("P_DisconStateMachineStartTime", If(i = 0, "0.05", "0.1")))
                            ' Only the generators for Bladed before 4.8 set the step limits.
                            c.Expect(file, If(generator.Contains("_v48"), "\nMINSTP\t 0\nMAXSTP\t 0\n", "\nMINSTP\t 0.001\nMAXSTP\t 0.05\n"))
                    End Select
                Next
            Case "dlc22a"
                ' 13 azimuth, 14 output start, 15 fault time, 16 end.
                c.Sheets("DLC22a") = Rows(11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 90, 0.05, 10, 600),
                                          Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 45, 0.1, 20, 700))
                ' As dlc21a, but with FAULTVAL 8.
                c.Expect("DLC22a/r1/r1.$PJ", "\nUBAR\t\t10\n", "\nFLINC\t\t" & Rad(8) & "\n", "\nINAZI\t " & Rad(90) & "\n", "\nENDT\t 600\n",
                         "\nFAULTENABLED\tTrue\nFAULTTIME\t 10\nFAULTVAL\t 8\n")
                c.Expect("DLC22a/r1/dtbladed.IN", "PATH\t{out}\run\DLC22a\r1\n", "\nRUNNAME\tr1\n", "\nTI\t\t0.12\n", "\nMSTART DISCON\nFAULTTIME  10\nFAULTVAL 8\nMEND\n")
                c.Expect("DLC22a/r2/r2.$PJ", "\nWINDF\tW:\wind\DLC13(21_22_24_51)\14\s2.wnd\n", "\nOUTSTR\t 0.1\n", "\nFAULTTIME\t 20\n")
                c.Expect("DLC22a/r2/dtbladed.IN", "PATH\t{out}\run\DLC22a\r2\n", "\nWDIR\t\t" & Rad(60) & "\n", "\nINAZI\t " & Rad(45) & "\n", "\nFAULTTIME  20\nFAULTVAL 8\nMEND\n")
            Case "dlc22b"
                ' 13 azimuth, 14 output start, 15 fault time, 16 end.
                c.Sheets("DLC22b") = Rows(11, Row("r1", 10, 12, 9, 6, 8, 30, "s1", 0.2, 90, 0.05, 10, 600),
                                          Row("r2", 14, 15, 11, 7, 4, 60, "s2", 0.14, 45, 0.1, 20, 700))
                ' Pitch failure T,M,M at the column 15 fault time with RECOV 0, 0, 0. The .IN
                ' carries it in an RTOL block.
                c.Expect("DLC22b/r1/r1.$PJ", "\nUBAR\t\t10\n", "\nFLINC\t\t" & Rad(8) & "\n", "\nINAZI\t " & Rad(90) & "\n", "\nENDT\t 600\n",
                         "\nPFAIL\tT,M,M\n", "\nFAILTIME\t 10\nRECOV\t 0, 0, 0\n")
                c.Expect("DLC22b/r1/dtbladed.IN", "PATH\t{out}\run\DLC22b\r1\n", "\nRUNNAME\tr1\n", "\nTI\t\t0.12\n", "\nMSTART RTOL\nPFAIL\tT,M,M\nFAILTIME\t 10\n")
                c.Expect("DLC22b/r2/r2.$PJ", "\nWINDF\tW:\wind\DLC13(21_22_24_51)\14\s2.wnd\n", "\nOUTSTR\t 0.1\n", "\nFAILTIME\t 20\nRECOV\t 0, 0, 0\n")
                c.Expect("DLC22b/r2/dtbladed.IN", "PATH\t{out}\run\DLC22b\r2\n", "\nWDIR\t\t" & Rad(60) & "\n", "\nINAZI\t " & Rad(45) & "\n", "\nPFAIL\tT,M,M\nFAILTIME\t 20\n")
        End Select
        Return c
    End Function

End Class
