' The IEC61400-3 power production cases (dlc11 to dlc22, with the SWT variants of dlc21 and
' dlc22) run through the form on the template pair data/iec_3_power_a.$PJ and .IN. Each case's
' sheet has two run rows, 15 and 16, and fixed cells above them.
Public Class IecThreePowerATests

    ''' <summary>
    ''' Every Num call formats through this culture, so the decimal separator in the expected texts
    ''' is a period whatever culture the test machine runs under.
    ''' </summary>
    Private Shared ReadOnly en As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("en-US")

    ' A number as the generators write it (en-US).
    Private Shared Function Num(ByVal x As Double) As String
        ' The digits depend on the exact Double, so an expected value such as 8 * f matches the
        ' run file only when f is the same factor the written value was multiplied by.
        Return x.ToString(en)
    End Function

    ' A row's cells from pairs of column number and value: R(3, "r1", 4, 10).
    Private Shared Function R(ParamArray ByVal pairs() As Object) As Object()
        ' Example: R(3, "r1", 4, 10) finds last = 4 in the first pass, builds cells with indexes 0
        ' to 3, then sets cells(2) = "r1" and cells(3) = 10, leaving columns 1 and 2 Nothing.
        Dim last As Integer = 0
        ' Even positions are 1-based column numbers and odd positions their values; only the
        ' column numbers decide the array length.
        For p = 0 To pairs.Length - 1 Step 2
            last = Math.Max(last, CInt(pairs(p)))
        Next
        ' Column c lands at index c - 1, and every column not named stays Nothing, as an empty
        ' sheet cell would.
        Dim cells(last - 1) As Object
        For p = 0 To pairs.Length - 1 Step 2
            ' A column named twice keeps its later value, which lets Offshore's extra pairs
            ' override its fixed columns.
            cells(CInt(pairs(p)) - 1) = pairs(p + 1)
        Next
        Return cells
    End Function

    ' A sheet from pairs of row number and cells.
    Private Shared Function Sheet(ParamArray ByVal rows() As Object) As Dictionary(Of Integer, Object())
        ' Rows are keyed by their sheet row number, so the cells for row 15 are looked up by 15
        ' and not by their position in the call.
        Dim result As New Dictionary(Of Integer, Object())
        For p = 0 To rows.Length - 1 Step 2
            ' The indexer is used rather than Add, so a repeated row number keeps its last cells
            ' instead of throwing.
            result(CInt(rows(p))) = rows(p + 1)
        Next
        Return result
    End Function

    ' Columns 3 to 23 of the dlc11, dlc13, dlc21 and dlc22 sheets: name, UBAR, TI, TI_V, TI_W,
    ' FLINC, wind file, WSHEAR, IDUM, HS, TP, GAMMA, NSVEL, NSCURRN, TIDE, WDIR, MUW, MUCW, MUCN.
    Private Shared Function Offshore(ByVal name As String, ByVal ubar As Double, ByVal ti As Double, ByVal hs As Double, ByVal tide As Double, ByVal wdir As Double, ParamArray ByVal more() As Object) As Object()
        ' Columns 7 to 9, 11, 12, 14 to 17 and 21 to 23 are the same in every Offshore row;
        ' columns 5 and 19 stay empty. The wind file in column 10 is "s_" plus the name, which the
        ' WINDF checks rebuild as "\s_" & run. The pairs in more go through R too, so dlc11's 24,
        ' 5, 25, 600 sets column 24 to 5 and column 25 to the 600 checked as ENDT.
        Return R(New Object() {3, name, 4, ubar, 6, ti, 7, 9.6, 8, 6, 9, 8, 10, "s_" & name, 11, 0.14, 12, 7, 13, hs, 14, 8.5,
                               15, 3.3, 16, 0.5, 17, 0.2, 18, tide, 20, wdir, 21, 15, 22, 20, 23, 25}.Concat(more).ToArray())
    End Function

    ' Texts that the run files of label must hold: {file under run\, text}; "{out}" stands for the
    ' output folder. The sheets of the case are returned in sheets.
    Private Shared Function Expected(ByVal label As String, ByRef sheets As Dictionary(Of String, Dictionary(Of Integer, Object()))) As List(Of String())
        ' Each entry is {path under run\, text}; the test requires the text, followed by a line
        ' break, somewhere in that file.
        Dim checks As New List(Of String())
        ' both adds one check for the run's .$PJ, at folder/run/run.$PJ, and one for its
        ' dtbladed.IN, for values that both files write the same way.
        Dim both = Sub(folder As String, run As String, text As String)
                       checks.Add({folder & "/" & run & "/" & run & ".$PJ", text})
                       checks.Add({folder & "/" & run & "/dtbladed.IN", text})
                   End Sub
        ' pj and dtbladed add a check for a single file, for values only one file holds or that
        ' the two files lay out differently.
        Dim pj = Sub(folder As String, run As String, text As String) checks.Add({folder & "/" & run & "/" & run & ".$PJ", text})
        Dim dtbladed = Sub(folder As String, run As String, text As String) checks.Add({folder & "/" & run & "/dtbladed.IN", text})
        ' paths adds the lines every non-SWT run has. For dlc11 r1 the PATH line must read
        ' {out}\run\DLC11\r1 once the test puts the output folder in place of {out}, and
        ' calculation 10 is checked under CALCULATION in the .$PJ and under CALCN in the .IN.
        Dim paths = Sub(folder As String, run As String, path As String)
                        dtbladed(folder, run, "PATH" & vbTab & "{out}\run\" & path & "\" & run)
                        dtbladed(folder, run, "RUNNAME" & vbTab & run)
                        pj(folder, run, "CALCULATION" & vbTab & "10")
                        dtbladed(folder, run, "CALCN" & vbTab & "10")
                    End Sub
        ' Each case builds both the sheets handed to RunCase and the checks from the same literal
        ' values, so changing a sheet cell means changing the matching entry of the row tuple in
        ' its loop.
        Select Case label
            Case "dlc11", "dlc13"
                ' The sheet name is the label in upper case; row 9 column 13 holds ETM and row 10
                ' column 13 holds the 30 checked as NSDEPTH.
                Dim dlc As String = label.ToUpper()
                Dim f As Double = 0.01745327777777778
                sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
                    {dlc, Sheet(9, R(13, "ETM"), 10, R(13, 30),
                                15, Offshore("r1", 10, 12, 2.5, 1.2, 30, 24, 5, 25, 600),
                                16, Offshore("r2", 14, 15, 3.5, -0.8, 60, 24, 6, 25, 660))}}
                ' The run folder for dlc13 is DLC13_ETM although its sheet is DLC13, and its wind
                ' files come from the DLC12(13_72) folder that dlc12 also uses.
                Dim folder As String = If(label = "dlc11", "DLC11", "DLC13_ETM")
                Dim wind As String = If(label = "dlc11", "DLC11", "DLC12(13_72)")
                ' Each tuple holds run name, UBAR, TI as a fraction, HS, tide, WDIR in degrees and
                ' end time, copied from the Offshore row of the same name; the sheet holds TI as
                ' 12 and the file must show 0.12.
                For Each row In {New Object() {"r1", 10, 0.12, 2.5, 1.2, 30, 600}, New Object() {"r2", 14, 0.15, 3.5, -0.8, 60, 660}}
                    Dim run As String = row(0)
                    paths(folder, run, folder)
                    ' UBAR comes from the tuple as an Integer and is concatenated directly, so 10
                    ' appears as "10" without going through Num.
                    both(folder, run, "UBAR" & vbTab & vbTab & row(1))
                    both(folder, run, "TI" & vbTab & vbTab & Num(row(2)))
                    ' The same 8 from column 9 for every row, since Offshore fixes that column.
                    both(folder, run, "FLINC" & vbTab & vbTab & Num(8 * f))
                    ' The wind path is the wind folder, then UBAR as subfolder, then the file
                    ' name, so r2 expects W:\wind\DLC11\14\s_r2.wnd.
                    both(folder, run, "WINDF" & vbTab & "W:\wind\" & wind & "\" & row(1) & "\s_" & run & ".wnd")
                    ' Separators differ by key (two tabs after UBAR, a tab and a space after HS)
                    ' and must be copied exactly, since the whole line with its break is searched
                    ' for.
                    both(folder, run, "HS" & vbTab & " " & Num(row(3)))
                    both(folder, run, "NSDEPTH" & vbTab & " 30")
                    both(folder, run, "ICURRN" & vbTab & "1")
                    both(folder, run, "TIDE" & vbTab & " " & Num(row(4)))
                    ' The degrees from column 20 are multiplied by f: 30 for r1 and 60 for r2.
                    both(folder, run, "WDIR" & vbTab & vbTab & Num(row(5) * f))
                    ' Column 23 is fixed at 25 by Offshore, so every row expects the same MUCN.
                    both(folder, run, "MUCN" & vbTab & " " & Num(25 * f))
                    ' The end time is column 25, given through Offshore's extra pairs: 600 for r1,
                    ' 660 for r2.
                    both(folder, run, "ENDT" & vbTab & " " & row(6))
                    ' The controller parameters are expected with the &lt; and &gt; entities left
                    ' in, and with the name and the initial value on consecutive lines.
                    both(folder, run, "&lt;Name&gt;P_MaxGeneratorSpeedForSwTrip&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;999&lt;/InitialValue&gt;")
                    both(folder, run, "&lt;Name&gt;P_DisconStateMachineStartTime&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;9999&lt;/InitialValue&gt;")
                Next
            Case "dlc12"
                ' The expected WDIR and MUW are built with this case's factor 3.14159 / 180;
                ' swapping in another case's factor would change their digits.
                Dim f As Double = 3.14159 / 180
                ' This sheet is not built with Offshore: wind file is in column 10, HS in 13, tide
                ' in 16, WDIR in 18, MUW in 19 and end time in 21.
                sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
                    {"DLC12", Sheet(15, R(3, "r1", 4, 10, 6, 12, 7, 9.6, 8, 6, 9, 8, 10, "s1", 11, 0.14, 12, 7, 13, 2.5, 14, 8.5, 15, 3.3, 16, 1.2, 18, 30, 19, 15, 20, 5, 21, 600),
                                    16, R(3, "r2", 4, 14, 6, 15, 7, 12, 8, 7.5, 9, -8, 10, "s2", 11, 0.2, 12, 8, 13, 3.5, 14, 9.5, 15, 1, 16, -0.8, 18, 60, 19, 45, 20, 6, 21, 660))}}
                ' Tuple order: run, UBAR, TI, wind file, HS, tide, WDIR, MUW, end time.
                For Each row In {New Object() {"r1", 10, 0.12, "s1", 2.5, 1.2, 30, 15, 600}, New Object() {"r2", 14, 0.15, "s2", 3.5, -0.8, 60, 45, 660}}
                    Dim run As String = row(0)
                    paths("DLC12", run, "DLC12")
                    both("DLC12", run, "UBAR" & vbTab & vbTab & row(1))
                    both("DLC12", run, "TI" & vbTab & vbTab & Num(row(2)))
                    ' Here the wind file is taken from column 10 with no prefix added, so r1
                    ' expects W:\wind\DLC12(13_72)\10\s1.wnd.
                    both("DLC12", run, "WINDF" & vbTab & "W:\wind\DLC12(13_72)\" & row(1) & "\" & row(3) & ".wnd")
                    both("DLC12", run, "HS" & vbTab & " " & Num(row(4)))
                    both("DLC12", run, "TIDE" & vbTab & " " & Num(row(5)))
                    both("DLC12", run, "WDIR" & vbTab & vbTab & Num(row(6) * f))
                    both("DLC12", run, "MUW" & vbTab & " " & Num(row(7) * f))
                    both("DLC12", run, "ENDT" & vbTab & " " & row(8))
                Next
            Case "dlc14"
                Dim f As Double = 0.01745327777777777777777777777778
                ' Columns 4, 5, 6 and 8 give start speed, speed amplitude, direction amplitude in
                ' degrees and the shared time; column 9 the direction start time, 12 the azimuth,
                ' 14 HS, 21 the direction start in degrees and 26 the end time.
                sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
                    {"DLC14", Sheet(10, R(13, 30),
                                    15, R(3, "r1", 4, 10, 5, 15, 6, 40, 8, 10, 9, 50, 10, 8, 11, 0.14, 12, 90, 13, 7, 14, 2.5, 15, 8.5, 16, 3.3, 17, 0.5, 18, 0.2, 19, 1.2, 21, 30, 22, 15, 23, 20, 24, 25, 25, 5, 26, 600),
                                    16, R(3, "r2", 4, 12, 5, -15, 6, -40, 8, 12, 9, 60, 10, 8, 11, 0.2, 12, 180, 13, 8, 14, 3.5, 15, 9.5, 16, 1, 17, 0.6, 18, 0.3, 19, -0.8, 21, 60, 22, 45, 23, 10, 24, 5, 25, 6, 26, 660))}}
                For Each row In {New Object() {"r1", 10, 15, 40, 10, 50, 90, 2.5, 30, 600}, New Object() {"r2", 12, -15, -40, 12, 60, 180, 3.5, 60, 660}}
                    Dim run As String = row(0)
                    paths("DLC14", run, "DLC14")
                    ' WMODEL 4 and WSTYPE H are the same for every row; neither comes from the
                    ' sheet.
                    both("DLC14", run, "WMODEL" & vbTab & "4")
                    both("DLC14", run, "WSSTRT" & vbTab & vbTab & row(1))
                    both("DLC14", run, "WSAMP" & vbTab & vbTab & row(2))
                    both("DLC14", run, "DIRAMP" & vbTab & vbTab & Num(row(3) * f))
                    both("DLC14", run, "WSTYPE" & vbTab & "H")
                    ' WSTIMEP and DIRTIMEP both come from column 8, so r2 expects 12 for both.
                    both("DLC14", run, "WSTIMEP" & vbTab & vbTab & row(4))
                    both("DLC14", run, "DIRTIMEP" & vbTab & vbTab & row(4))
                    both("DLC14", run, "DIRSTIME" & vbTab & vbTab & row(5))
                    both("DLC14", run, "INAZI" & vbTab & " " & Num(row(6) * f))
                    both("DLC14", run, "HS" & vbTab & " " & Num(row(7)))
                    both("DLC14", run, "NSDEPTH" & vbTab & " 30")
                    both("DLC14", run, "DIRSTRT" & vbTab & vbTab & Num(row(8) * f))
                    both("DLC14", run, "ENDT" & vbTab & " " & row(9))
                Next
            Case "dlc15"
                Dim f As Double = 0.01745327777777778
                ' Column 11 holds Vertical or Horizontal and column 10 an amplitude printed
                ' through Num, so r1 expects 0.3 after VWSAMP.
                sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
                    {"DLC15", Sheet(10, R(13, 30),
                                    15, R(3, "r1", 4, 10, 10, 0.3, 11, "Vertical", 13, 12, 14, 40, 15, 8, 16, 0.14, 17, 90, 18, 7, 19, 2.5, 20, 8.5, 21, 3.3, 22, 0.5, 23, 0.2, 24, 1.2, 26, 30, 27, 15, 28, 20, 29, 25, 30, 5, 31, 600),
                                    16, R(3, "r2", 4, 14, 10, 0.4, 11, "Horizontal", 13, 10, 14, 50, 15, -8, 16, 0.2, 17, 180, 18, 8, 19, 3.5, 20, 9.5, 21, 1, 22, 0.6, 23, 0.3, 24, -0.8, 26, 60, 27, 45, 28, 10, 29, 5, 30, 6, 31, 660))}}
                For Each row In {New Object() {"r1", 10, "V", 0.3, 12, 40, 90, 2.5, 30, 600}, New Object() {"r2", 14, "H", 0.4, 10, 50, 180, 3.5, 60, 660}}
                    Dim run As String = row(0)
                    paths("DLC15", run, "DLC15")
                    both("DLC15", run, "WSSTRT" & vbTab & vbTab & row(1))
                    ' The key is prefixed with the first letter of the direction word, so r1
                    ' writes VWSAMP and r2 HWSAMP; the same prefix applies to WSTIMEP and WSSTIME.
                    both("DLC15", run, row(2) & "WSAMP" & vbTab & vbTab & Num(row(3)))
                    both("DLC15", run, row(2) & "WSTIMEP" & vbTab & vbTab & row(4))
                    both("DLC15", run, row(2) & "WSSTIME" & vbTab & vbTab & row(5))
                    both("DLC15", run, "INAZI" & vbTab & " " & Num(row(6) * f))
                    both("DLC15", run, "HS" & vbTab & " " & Num(row(7)))
                    both("DLC15", run, "NSDEPTH" & vbTab & " 30")
                    both("DLC15", run, "DIRSTRT" & vbTab & vbTab & Num(row(8) * f))
                    both("DLC15", run, "ENDT" & vbTab & " " & row(9))
                Next
            Case "dlc16a"
                Dim f As Double = 0.01745327777777778
                sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
                    {"DLC16a", Sheet(10, R(13, 30),
                                     15, R(3, "r1", 4, 10, 6, 12, 7, 9.6, 8, 6, 9, 8, 10, "s1", 11, 0.14, 12, 7, 13, 2.5, 14, 8.5, 15, 3.3, 16, 9, 17, 12, 18, 0.5, 19, 0.2, 20, 1.2, 22, 30, 23, 15, 24, 20, 25, 25, 26, 5, 27, 11, 28, 600),
                                     16, R(3, "r2", 4, 14, 6, 15, 7, 12, 8, 7.5, 9, -8, 10, "s2", 11, 0.2, 12, 8, 13, 3.5, 14, 9.5, 15, 1, 16, 10, 17, 13, 18, 0.6, 19, 0.3, 20, -0.8, 22, 60, 23, 45, 24, 10, 25, 5, 26, 6, 27, 12, 28, 660))}}
                ' Tuple order: run, UBAR, TI, wind file, HC (column 16), TNW (column 17), tide
                ' (column 20), WDIR (column 22), TC (column 27), end time (column 28).
                For Each row In {New Object() {"r1", 10, 0.12, "s1", 9, 12, 1.2, 30, 11, 600}, New Object() {"r2", 14, 0.15, "s2", 10, 13, -0.8, 60, 12, 660}}
                    Dim run As String = row(0)
                    paths("DLC16a", run, "DLC16a")
                    both("DLC16a", run, "UBAR" & vbTab & vbTab & row(1))
                    both("DLC16a", run, "TI" & vbTab & vbTab & Num(row(2)))
                    both("DLC16a", run, "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_51)\" & row(1) & "\" & row(3) & ".wnd")
                    ' CONSTRAIN 2 is fixed for every row.
                    both("DLC16a", run, "CONSTRAIN" & vbTab & "2")
                    both("DLC16a", run, "HC" & vbTab & " " & row(4))
                    ' TNW has only a tab before its value in the .$PJ but a tab and a space in the
                    ' .IN, so each file gets its own check.
                    pj("DLC16a", run, "TNW" & vbTab & row(5))
                    dtbladed("DLC16a", run, "TNW" & vbTab & " " & row(5))
                    ' TC takes the ninth tuple entry, out of tuple order, to keep the tuple in
                    ' column order.
                    both("DLC16a", run, "TC" & vbTab & " " & row(8))
                    both("DLC16a", run, "NSDEPTH" & vbTab & " 30")
                    both("DLC16a", run, "TIDE" & vbTab & " " & Num(row(6)))
                    both("DLC16a", run, "WDIR" & vbTab & vbTab & Num(row(7) * f))
                    both("DLC16a", run, "ENDT" & vbTab & " " & row(9))
                Next
            Case "dlc21"
                ' Row 15 is fault b (pitch runaway), row 16 fault d (pitch stuck and controller fault 6).
                Dim f As Double = 3.14159 / 180
                ' The extra pairs set column 24 (5 or 6), column 25 the failure time (20 or 30),
                ' column 26 the end time, column 27 the fault letter and column 28 the rate in
                ' degrees.
                sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
                    {"DLC21", Sheet(10, R(13, 30),
                                    15, Offshore("r1", 10, 12, 2.5, 1.2, 30, 24, 5, 25, 20, 26, 600, 27, "b", 28, 4),
                                    16, Offshore("r2", 14, 15, 3.5, -0.8, 60, 24, 6, 25, 30, 26, 660, 27, "d", 28, 5))}}
                For Each row In {New Object() {"r1", 10, 0.12, 1.2, 30, 600}, New Object() {"r2", 14, 0.15, -0.8, 60, 660}}
                    Dim run As String = row(0)
                    paths("DLC21", run, "DLC21")
                    both("DLC21", run, "UBAR" & vbTab & vbTab & row(1))
                    both("DLC21", run, "TI" & vbTab & vbTab & Num(row(2)))
                    both("DLC21", run, "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_51)\" & row(1) & "\s_" & run & ".wnd")
                    both("DLC21", run, "NSDEPTH" & vbTab & " 30")
                    both("DLC21", run, "TIDE" & vbTab & " " & Num(row(3)))
                    both("DLC21", run, "WDIR" & vbTab & vbTab & Num(row(4) * f))
                    both("DLC21", run, "ENDT" & vbTab & " " & row(5))
                Next
                ' The rate is r1's column 28 value 4 times f, and is repeated for all three
                ' entries of FAILRATE.
                Dim rate As String = Num(4 * f)
                ' The same failure is laid out differently: the .$PJ has RECOV -1, 0, 0 after
                ' PFAIL, while the .IN has one block with RECOV Y,N,N and ATOLAZ 0 that ends in
                ' MEND; FAILTIME 20 is r1's column 25.
                pj("DLC21", "r1", "PFAIL" & vbTab & "R,M,M")
                pj("DLC21", "r1", "FAILTIME" & vbTab & " 20" & vbCrLf & "RECOV" & vbTab & " -1, 0, 0" & vbCrLf & "FAILRATE" & vbTab & " " & rate & ", " & rate & ", " & rate)
                dtbladed("DLC21", "r1", "PFAIL" & vbTab & "R,M,M" & vbCrLf & "FAILTIME" & vbTab & " 20" & vbCrLf & "RECOV" & vbTab & " Y,N,N" & vbCrLf & "ATOLAZ" & vbTab & " 0" & vbCrLf & "FAILRATE" & vbTab & " " & rate & ", " & rate & ", " & rate & vbCrLf & "MEND")
                ' r2's column 28 value 5 times f is expected as this initial value in both files.
                both("DLC21", "r2", "&lt;Name&gt;P_FaultPitchRunawayRate&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;" & Num(5 * f) & "&lt;/InitialValue&gt;")
                ' FAULTTIME 30 is r2's column 25 and FAULTVAL 6 its column 24; the .IN form below
                ' separates them with spaces instead of tabs.
                pj("DLC21", "r2", "FAULTENABLED" & vbTab & "True" & vbCrLf & "FAULTTIME" & vbTab & " 30" & vbCrLf & "FAULTVAL" & vbTab & " 6")
                dtbladed("DLC21", "r2", "FAULTTIME  30" & vbCrLf & "FAULTVAL 6" & vbCrLf & "MEND")
            Case "dlc21_swt"
                ' Row 15 is fault a (timer stop), row 16 fault d (pitch runaway on all blades).
                Dim f As Double = 0.0174532777777777778
                ' Same cells as dlc21 except fault letter a in row 15; the sheet keeps the name
                ' DLC21 because the test strips _swt before RunCase.
                sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
                    {"DLC21", Sheet(10, R(13, 30),
                                    15, Offshore("r1", 10, 12, 2.5, 1.2, 30, 24, 5, 25, 20, 26, 600, 27, "a", 28, 4),
                                    16, Offshore("r2", 14, 15, 3.5, -0.8, 60, 24, 6, 25, 30, 26, 660, 27, "d", 28, 5))}}
                ' SWT runs are checked only in the .$PJ; paths is not called, so PATH and RUNNAME
                ' go unchecked and CALCULATION is added here by hand.
                For Each row In {New Object() {"r1", 10, 0.12, 1.2, 30, 600}, New Object() {"r2", 14, 0.15, -0.8, 60, 660}}
                    Dim run As String = row(0)
                    pj("DLC21", run, "CALCULATION" & vbTab & "10")
                    pj("DLC21", run, "UBAR" & vbTab & vbTab & row(1))
                    pj("DLC21", run, "TI" & vbTab & vbTab & Num(row(2)))
                    pj("DLC21", run, "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_51)\" & row(1) & "\s_" & run & ".wnd")
                    pj("DLC21", run, "NSDEPTH" & vbTab & " 30")
                    pj("DLC21", run, "TIDE" & vbTab & " " & Num(row(3)))
                    pj("DLC21", run, "WDIR" & vbTab & vbTab & Num(row(4) * f))
                    pj("DLC21", run, "ENDT" & vbTab & " " & row(5))
                Next
                ' The timer threshold 20 is r1's column 25.
                pj("DLC21", "r1", "TIMER1::Threshold" & vbTab & " 20" & vbCrLf & "TIMER1::Output" & vbTab & "StopCommand=60")
                ' The rate is r2's column 28 value 5 times this case's own factor literal.
                Dim rate As String = Num(5 * f)
                pj("DLC21", "r2", "PFAIL" & vbTab & "R,R,R")
                pj("DLC21", "r2", "FAILTIME" & vbTab & " 30" & vbCrLf & "RECOV" & vbTab & " -1, -1, -1" & vbCrLf & "FAILRATE" & vbTab & " " & rate & ", " & rate & ", " & rate)
                ' TIMEVAL is expected as Num(30.4), from 30 + 2 / 5.
                pj("DLC21", "r2", "TIMEON" & vbTab & " -1" & vbCrLf & "TIME" & vbTab & " 2" & vbCrLf & "TIMEVAL" & vbTab & " " & Num(30 + 2 / 5))
                ' 14 matches r2's UBAR.
                pj("DLC21", "r2", "WspSimAvg::Constant" & vbTab & " 14")
            Case "dlc22"
                ' Row 15 is fault c (yaw runaway), row 16 fault d (generator short circuit, which
                ' also reads sheet DLC22d).
                Dim f As Double = 0.01745327777777778
                ' Row 3 column 20 holds 0.25; sheet DLC22d gives 0.002 in row 4 and 25 in row 5,
                ' both in column 20, checked below as r2's time step and TLOGBUF. r2's column 28
                ' holds the text sc01 rather than a rate, expected as GENSCFILE 'sc01' in quotes.
                sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
                    {"DLC22", Sheet(3, R(20, 0.25), 10, R(13, 30),
                                    15, Offshore("r1", 10, 12, 2.5, 1.2, 30, 24, 5, 25, 20, 26, 600, 27, "c", 28, 6),
                                    16, Offshore("r2", 14, 15, 3.5, -0.8, 60, 24, 7, 25, 30, 26, 660, 27, "d", 28, "sc01"))},
                    {"DLC22d", Sheet(4, R(20, 0.002), 5, R(20, 25))}}
                For Each row In {New Object() {"r1", 10, 0.12, 1.2, 30, 600}, New Object() {"r2", 14, 0.15, -0.8, 60, 660}}
                    Dim run As String = row(0)
                    paths("DLC22", run, "DLC22")
                    both("DLC22", run, "UBAR" & vbTab & vbTab & row(1))
                    both("DLC22", run, "TI" & vbTab & vbTab & Num(row(2)))
                    both("DLC22", run, "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_51)\" & row(1) & "\s_" & run & ".wnd")
                    both("DLC22", run, "NSDEPTH" & vbTab & " 30")
                    both("DLC22", run, "TIDE" & vbTab & " " & Num(row(3)))
                    both("DLC22", run, "WDIR" & vbTab & vbTab & Num(row(4) * f))
                    both("DLC22", run, "ENDT" & vbTab & " " & row(5))
                Next
                ' OPTNS is checked only in r1's .IN.
                dtbladed("DLC22", "r1", "OPTNS" & vbTab & "151991")
                ' The initial value 5 is r1's column 24; r2 expects its own column 24 value, 7.
                both("DLC22", "r1", "&lt;Name&gt;P_DisconStateMachineStartTime&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;5&lt;/InitialValue&gt;")
                both("DLC22", "r1", "QCOUL" & vbTab & " 250")
                ' The .$PJ block ends with USEENDSTOP 0 while the .IN block stops at FAILRATE; the
                ' rate is r1's column 28 value 6 times f.
                pj("DLC22", "r1", "MSTART YAWFAIL" & vbCrLf & "FAILTIME" & vbTab & " 20" & vbCrLf & "FAILTYPE" & vbTab & "R" & vbCrLf & "FAILRATE" & vbTab & " " & Num(6 * f) & vbCrLf & "USEENDSTOP" & vbTab & " 0")
                dtbladed("DLC22", "r1", "MSTART YAWFAIL" & vbCrLf & "FAILTIME" & vbTab & " 20" & vbCrLf & "FAILTYPE" & vbTab & "R" & vbCrLf & "FAILRATE" & vbTab & " " & Num(6 * f))
                ' The TimeStep element is expected as plain XML, unlike the entity-escaped
                ' controller parameters.
                both("DLC22", "r2", "<TimeStep> 0.002</TimeStep>")
                both("DLC22", "r2", "OPSTP" & vbTab & " 0.002")
                pj("DLC22", "r2", "TLOGBUF" & vbTab & " 25")
                pj("DLC22", "r2", "SHORTCIRC" & vbTab & " 1" & vbCrLf & "SCFAILTIME" & vbTab & " 30" & vbCrLf & "GENSCFILE" & vbTab & "'sc01'")
                ' SCFAILTIME and its value are separated by two spaces here, with MEND on the next
                ' line.
                dtbladed("DLC22", "r2", "SCFAILTIME  30" & vbCrLf & "MEND")
                dtbladed("DLC22", "r2", "GENSCFILE" & vbTab & "'sc01'" & vbCrLf & "VARSLIP" & vbTab & "0")
                both("DLC22", "r2", "&lt;Name&gt;P_DisconStateMachineStartTime&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;7&lt;/InitialValue&gt;")
            Case "dlc22_swt"
                ' Row 15 is fault b (pitch seizure), row 16 fault d (drivetrain and short circuit,
                ' with settings from fixed cells of rows 3 to 8).
                Dim f As Double = 0.01745327777777778
                ' Fixed cells: 1500 and 1800 from rows 3 and 4 for clutch friction and stiction, 1
                ' from row 5 as OPSTP, 25 from row 6 column 20 as TLOGBUF, and 0.0001 and 0.01
                ' from rows 7 and 8 as MINSTP and MAXSTP.
                sheets = New Dictionary(Of String, Dictionary(Of Integer, Object())) From {
                    {"DLC22", Sheet(3, R(18, 1500), 4, R(18, 1800), 5, R(18, 1), 6, R(20, 25), 7, R(18, 0.0001), 8, R(18, 0.01), 10, R(13, 30),
                                    15, Offshore("r1", 10, 12, 2.5, 1.2, 30, 24, 5, 25, 20, 26, 600, 27, "b", 28, 6),
                                    16, Offshore("r2", 14, 15, 3.5, -0.8, 60, 24, 7, 25, 30, 26, 660, 27, "d", 28, "sc01"))}}
                For Each row In {New Object() {"r1", 10, 0.12, 1.2, 30, 600}, New Object() {"r2", 14, 0.15, -0.8, 60, 660}}
                    Dim run As String = row(0)
                    pj("DLC22", run, "CALCULATION" & vbTab & "10")
                    pj("DLC22", run, "UBAR" & vbTab & vbTab & row(1))
                    pj("DLC22", run, "TI" & vbTab & vbTab & Num(row(2)))
                    pj("DLC22", run, "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_51)\" & row(1) & "\s_" & run & ".wnd")
                    pj("DLC22", run, "NSDEPTH" & vbTab & " 30")
                    pj("DLC22", run, "TIDE" & vbTab & " " & Num(row(3)))
                    pj("DLC22", run, "WDIR" & vbTab & vbTab & Num(row(4) * f))
                    pj("DLC22", run, "ENDT" & vbTab & " " & row(5))
                Next
                ' Failure T,M,M with RECOV 0, 0, 0; FAILTIME 20 is r1's column 25.
                pj("DLC22", "r1", "PFAIL" & vbTab & "T,M,M")
                pj("DLC22", "r1", "FAILTIME" & vbTab & " 20" & vbCrLf & "RECOV" & vbTab & " 0, 0, 0")
                pj("DLC22", "r1", "TIMER1::Threshold" & vbTab & " 20.5" & vbCrLf & "TIMER1::Output" & vbTab & "StopCommand=10")
                pj("DLC22", "r2", "SLIPCLUTCH" & vbTab & " 1" & vbCrLf & "SLIPCLUTCHFRICTION" & vbTab & " 1500" & vbCrLf & "SLIPCLUTCHSTICTION" & vbTab & " 1800")
                pj("DLC22", "r2", "OPSTP" & vbTab & " 1" & vbCrLf & "TLOGBUF" & vbTab & " 25" & vbCrLf & "MINSTP" & vbTab & " 0.0001" & vbCrLf & "MAXSTP" & vbTab & " 0.01")
                pj("DLC22", "r2", "SHORTCIRC" & vbTab & " 1" & vbCrLf & "SCFAILTIME" & vbTab & " 30" & vbCrLf & "GENSCFILE" & vbTab & "'sc01'")
                pj("DLC22", "r2", "WspSimAvg::Constant" & vbTab & " 14")
                ' Checked only in the .$PJ, as every SWT check is.
                pj("DLC22", "r2", "&lt;Name&gt;P_DisconStateMachineStartTime&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;7&lt;/InitialValue&gt;")
        End Select
        Return checks
    End Function

    ' Each generator writes a run folder per row of its sheet, and its files hold the row's values.
    <Theory>
    <InlineData("dlc11")>
    <InlineData("dlc12")>
    <InlineData("dlc13")>
    <InlineData("dlc14")>
    <InlineData("dlc15")>
    <InlineData("dlc16a")>
    <InlineData("dlc21")>
    <InlineData("dlc21_swt")>
    <InlineData("dlc22")>
    <InlineData("dlc22_swt")>
    Public Sub Generator_writes_the_rows_of_its_sheet(ByVal label As String)
        ' Filled by Expected through its ByRef parameter.
        Dim sheets As Dictionary(Of String, Dictionary(Of Integer, Object())) = Nothing
        Dim checks = Expected(label, sheets)
        ' The suffix becomes a flag; RunCase gets the plain case name, so both variants read
        ' sheets of the same names.
        Dim swt As Boolean = label.EndsWith("_swt")
        ' Each check path is relative to the run folder under the returned output folder.
        Dim folder As String = RunCase(label.Replace("_swt", ""), sheets, template:="iec_3_power_a", iec_3:=True, swt:=swt)
        For Each check In checks
            Dim file As String = folder & "/run/" & check(0)
            Assert.True(System.IO.File.Exists(file), file)
            ' A line break is appended, so the text must end a line: "ENDT" & vbTab & " 60" cannot
            ' match a line that reads 600. {out} is replaced with the real folder first.
            Assert.Contains(check(1).Replace("{out}", folder) & vbCrLf, System.IO.File.ReadAllText(file))
        Next
        ' In SWT cases the first check is r1's .$PJ, so replacing r1.$PJ with dtbladed.IN gives
        ' r1's .IN path, which must not exist.
        If swt Then Assert.False(System.IO.File.Exists(folder & "/run/" & checks(0)(0).Replace("r1.$PJ", "dtbladed.IN")))
    End Sub

End Class
