' The IEC61400-3 power production cases dlc23, dlc24, dlc31, dlc41, dlc42 and dlc51 (with their SWT
' variants) on the template pair data/iec_3_power_b: each reads its sheet from row 15 and writes one
' run folder per row. Its .IN has the WINDV section before WINDSEL, so a key of WINDV is found only
' from its own section.
Public Class IecThreePowerBTests

    ' The two degree-to-radian factors the generators use.
    Private Const D2R As Double = 0.01745327777777778
    ''' <summary>
    ''' Which of the two factors a case uses decides the digits of every angle it expects.
    ''' </summary>
    Private Const P2R As Double = 3.14159 / 180

    ' A number as the generators write it (en-US).
    Private Shared Function N(ByVal value As Double) As String
        ' Invariant formatting keeps the decimal point a period whatever the current culture.
        Return value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ' A controller subcomponent parameter line of the template.
    Private Shared Function Subparameter(ByVal name As String, ByVal value As String) As String
        ' The name is padded to 44 characters: "TIMER1::Threshold" (17) gets 27 spaces before its
        ' value.
        Return name.PadRight(44) & value
    End Function

    ' The sheet of a case: the runs r1 and r2 on rows 15 and 16, and the other rows given.
    Private Shared Function Sheet(ByVal r1 As Object(), ByVal r2 As Object(), ParamArray ByVal others() As KeyValuePair(Of Integer, Object())) As Dictionary(Of Integer, Object())
        ' Each extra pair is set by its row number, replacing any row of that number.
        Dim rows As Dictionary(Of Integer, Object()) = TestForm.Rows(15, r1, r2)
        For Each other In others
            rows(other.Key) = other.Value
        Next
        Return rows
    End Function

    ' Row 10 with the depth point count in column 13.
    Private Shared ReadOnly Depth As New KeyValuePair(Of Integer, Object())(10, {Nothing, Nothing, "run name", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 8})

    ' The sheet for a case, and what the run files of r1 and r2 must hold: {file in the DLC folder, text}.
    Private Shared Function CaseData(ByVal label As String, ByVal swt As Boolean, ByVal folder As String, ByRef checks As List(Of String())) As Dictionary(Of Integer, Object())
        ' The PATH expected for r2 uses folder, so it is right only on the second call, after
        ' RunCase has returned the output folder.
        Dim run As String = folder & "\run\" & label.ToUpper() & "\r2"
        ' Check paths are relative to the DLC folder under run.
        Dim pj1 As String = "r1/r1.$PJ", pj2 As String = "r2/r2.$PJ", in1 As String = "r1/dtbladed.IN", in2 As String = "r2/dtbladed.IN"
        checks = New List(Of String())
        ' SWT runs have no .IN, and their run name element goes unchecked.
        If Not swt Then
            checks.Add({in1, "RUNNAME" & vbTab & "r1" & vbCrLf})
            checks.Add({in2, "PATH" & vbTab & run & vbCrLf})
            checks.Add({in2, "RUNNAME" & vbTab & "r2" & vbCrLf})
            checks.Add({pj2, "<Name>r2</Name>" & vbCrLf})
        End If
        ' The key joins label and flag, so dlc24 and dlc24_swt can share a branch while dlc23 with
        ' SWT falls through to the Throw.
        Select Case label & If(swt, "_swt", "")
            Case "dlc23", "dlc42"
                ' dlc23 uses D2R and calculation 10; dlc42 without SWT uses P2R and calculation
                ' 11.
                Dim f As Double = If(label = "dlc23", D2R, P2R)
                Dim calc As String = If(label = "dlc23", "10", "11")
                checks.Add({pj1, "WSSTRT" & vbTab & vbTab & "11" & vbCrLf})
                checks.Add({pj2, "CALCULATION" & vbTab & calc & vbCrLf})
                checks.Add({in2, "CALCN" & vbTab & calc & vbCrLf})
                checks.Add({pj2, "<Calculation>" & calc & "</Calculation>" & vbCrLf})
                ' Sheet arrays are zero-based, so column c is index c - 1: for r2, column 4 gives
                ' WSSTRT 13, 8 gives WSAMP 4, 11 gives WSSTIME 25, 10 gives WSTIMEP 6, and column
                ' 23's -10 degrees times f gives DIRSTRT; WSTYPE X is fixed.
                checks.Add({pj2, "WSSTRT" & vbTab & vbTab & "13" & vbCrLf & "WSAMP" & vbTab & vbTab & "4" & vbCrLf & "WSSTIME" & vbTab & vbTab & "25" & vbCrLf & "WSTIMEP" & vbTab & vbTab & "6" & vbCrLf & "WSTYPE" & vbTab & "X" & vbCrLf & "DIRSTRT" & vbTab & vbTab & N(-10 * f) & vbCrLf})
                checks.Add({in2, "WSSTRT" & vbTab & vbTab & "13" & vbCrLf})
                ' Column 12 holds 6.
                checks.Add({pj2, "FLINC" & vbTab & vbTab & N(6 * f) & vbCrLf})
                checks.Add({pj2, "WSHEAR" & vbTab & " 0.2" & vbCrLf})
                checks.Add({in2, "WSHEAR" & vbTab & " 0.2" & vbCrLf})
                checks.Add({pj2, "INAZI" & vbTab & " " & N(60 * f) & vbCrLf})
                checks.Add({in2, "INAZI" & vbTab & " " & N(60 * f) & vbCrLf})
                ' HS 7.5, TP 11 and GAMMA 2.5 come from columns 16 to 18 and MUW from column 24,
                ' but must appear in this order.
                checks.Add({pj2, "TP" & vbTab & " 11" & vbCrLf & "HS" & vbTab & " 7.5" & vbCrLf & "GAMMA" & vbTab & " 2.5" & vbCrLf & "MUW" & vbTab & " " & N(35 * f) & vbCrLf})
                checks.Add({in2, "IDUM" & vbTab & "102" & vbCrLf})
                ' NSVEL 4, NSCURRN 5 and tide 2.4 are columns 19 to 21; MUCW 40 and MUCN 45 are
                ' columns 25 and 26.
                checks.Add({pj2, "ICURRW" & vbTab & "1" & vbCrLf & "NSVEL" & vbTab & " 4" & vbCrLf & "NSDEPTH" & vbTab & " 8" & vbCrLf & "MUCW" & vbTab & " " & N(40 * f) & vbCrLf})
                checks.Add({in2, "ICURRN" & vbTab & "1" & vbCrLf & "NSCURRN" & vbTab & " 5" & vbCrLf & "MUCN" & vbTab & " " & N(45 * f) & vbCrLf})
                checks.Add({pj2, "TIDE" & vbTab & " 2.4" & vbCrLf})
                checks.Add({in2, "TIDE" & vbTab & " 2.4" & vbCrLf})
                checks.Add({pj2, "OUTSTR" & vbTab & " 2" & vbCrLf})
                checks.Add({in2, "ENDT" & vbTab & " 630" & vbCrLf})
                ' Column 28's 45 is expected as TIMEVAL for dlc23 but as T_STOP, with NSTOPMODEL
                ' 2, for dlc42.
                If label = "dlc23" Then
                    checks.Add({pj2, "TIMEON" & vbTab & " -1" & vbCrLf & "TIMEVAL" & vbTab & " 45" & vbCrLf})
                    ' In the .IN, SCIRC must follow the TIMEVAL line, so the text ends without a
                    ' break.
                    checks.Add({in2, "TIMEVAL" & vbTab & vbTab & "45" & vbCrLf & "SCIRC"})
                    checks.Add({in2, "VIBRAT" & vbTab & " 0" & vbCrLf & "TIME  1" & vbCrLf})
                Else
                    checks.Add({pj2, "NSTOPMODEL" & vbTab & "2" & vbCrLf})
                    checks.Add({in2, "NSTOPMODEL" & vbTab & "2" & vbCrLf})
                    checks.Add({pj2, "T_STOP" & vbTab & " 45" & vbCrLf})
                    checks.Add({in2, "T_STOP" & vbTab & " 45" & vbCrLf})
                End If
                ' Depth adds row 10, whose column 13 holds the 8 expected as NSDEPTH.
                Return Sheet({Nothing, Nothing, "r1", 11, Nothing, Nothing, Nothing, 3, Nothing, 5, 20, 8, 0.14, 30, 101, 6.5, 10, 3.3, 2, 3, 1.2, Nothing, 15, 20, 25, 30, 1, 40, 600},
                             {Nothing, Nothing, "r2", 13, Nothing, Nothing, Nothing, 4, Nothing, 6, 25, 6, 0.2, 60, 102, 7.5, 11, 2.5, 4, 5, 2.4, Nothing, -10, 35, 40, 45, 2, 45, 630}, Depth)
            Case "dlc24", "dlc24_swt"
                ' Without SWT this case uses P2R, with SWT D2R.
                Dim f As Double = If(swt, D2R, P2R)
                checks.Add({pj1, "UBAR" & vbTab & vbTab & "12" & vbCrLf})
                checks.Add({pj2, "CALCULATION" & vbTab & "10" & vbCrLf})
                checks.Add({pj2, "UBAR" & vbTab & vbTab & "14" & vbCrLf})
                checks.Add({pj2, "TI" & vbTab & vbTab & "0.15" & vbCrLf})
                checks.Add({pj2, "TI_V" & vbTab & vbTab & "0.12" & vbCrLf})
                ' Columns 6 and 7 hold 15 and 12, expected as 0.15 and 0.12; column 8's 7.5 is
                ' expected as N(7.5 / 100), which is 0.075.
                checks.Add({pj2, "TI_W" & vbTab & vbTab & N(7.5 / 100) & vbCrLf})
                ' The wind path joins UBAR 14 with column 10's s2; FLINC is column 9's 4.
                checks.Add({pj2, "WDIR" & vbTab & vbTab & N(-30 * f) & vbCrLf & "FLINC" & vbTab & vbTab & N(4 * f) & vbCrLf & "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_51)\14\s2.wnd" & vbCrLf})
                checks.Add({pj2, "WSHEAR" & vbTab & " 0.2" & vbCrLf})
                checks.Add({pj2, "TP" & vbTab & " 11" & vbCrLf & "HS" & vbTab & " 7" & vbCrLf & "GAMMA" & vbTab & " 2.5" & vbCrLf & "MUW" & vbTab & " " & N(45 * f) & vbCrLf})
                checks.Add({pj2, "IDUM" & vbTab & "202" & vbCrLf})
                checks.Add({pj2, "TIDE" & vbTab & " -0.5" & vbCrLf})
                checks.Add({pj2, "OUTSTR" & vbTab & " 2" & vbCrLf})
                checks.Add({pj2, "ENDT" & vbTab & " 630" & vbCrLf})
                ' Column 21 (35 for r1, 40 for r2) is the timer threshold in SWT runs and, without
                ' SWT, r1's fault time and r2's TIMEVAL.
                If swt Then
                    checks.Add({pj1, Subparameter("TIMER1::Threshold", "35") & vbCrLf & Subparameter("TIMER1::Output", "StopCommand=60") & vbCrLf})
                    checks.Add({pj2, Subparameter("TIMER1::Threshold", "40") & vbCrLf & Subparameter("TIMER1::Output", "StopCommand=1") & vbCrLf})
                Else
                    checks.Add({in2, "CALCN" & vbTab & "10" & vbCrLf})
                    ' In the .IN, REFHT 0 sits between UBAR and TI.
                    checks.Add({in2, "UBAR" & vbTab & vbTab & "14" & vbCrLf & "REFHT" & vbTab & vbTab & "0" & vbCrLf & "TI" & vbTab & vbTab & "0.15" & vbCrLf & "TI_V" & vbTab & vbTab & "0.12" & vbCrLf})
                    checks.Add({in2, "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_51)\14\s2.wnd" & vbCrLf})
                    checks.Add({in2, "HS" & vbTab & " 7" & vbCrLf})
                    checks.Add({pj1, "FAULTENABLED" & vbTab & "True" & vbCrLf & "FAULTTIME" & vbTab & " 35" & vbCrLf & "FAULTVAL" & vbTab & " 7" & vbCrLf})
                    ' The .IN fault block separates key and value with spaces and ends with MEND.
                    checks.Add({in1, "FAULTTIME  35" & vbCrLf & "FAULTVAL 7" & vbCrLf & "MEND"})
                    checks.Add({pj2, "TIMEON" & vbTab & " -1" & vbCrLf & "TIMEVAL" & vbTab & " 40" & vbCrLf})
                    checks.Add({in2, "TIMEVAL" & vbTab & vbTab & "40" & vbCrLf & "SCIRC"})
                End If
                ' Column 23 holds fault letters a and b; no Depth row is given, and no NSDEPTH is
                ' checked.
                Return Sheet({Nothing, Nothing, "r1", 12, Nothing, 12, 9.6, 6, 8, "s1", 0.14, 201, 6, 10, 3.3, 1.5, Nothing, 30, 20, 1, 35, 600, "a"},
                             {Nothing, Nothing, "r2", 14, Nothing, 15, 12, 7.5, 4, "s2", 0.2, 202, 7, 11, 2.5, -0.5, Nothing, -30, 45, 2, 40, 630, "b"})
            ' All four labels share one sheet and always use D2R.
            Case "dlc31", "dlc31_swt", "dlc41", "dlc41_swt"
                checks.Add({pj1, "USPD" & vbTab & vbTab & "4" & vbCrLf})
                ' For r2, USPD 25 is column 4 and FLINC -8 is column 5; WDIR -20 is column 13.
                checks.Add({pj2, "USPD" & vbTab & vbTab & "25" & vbCrLf & "REFHT" & vbTab & vbTab & "0" & vbCrLf & "WDIR" & vbTab & vbTab & N(-20 * D2R) & vbCrLf & "FLINC" & vbTab & vbTab & N(-8 * D2R) & vbCrLf})
                checks.Add({pj2, "WSHEAR" & vbTab & " 0.2" & vbCrLf})
                checks.Add({pj2, "TP" & vbTab & " 8" & vbCrLf & "HS" & vbTab & " 3.5" & vbCrLf & "GAMMA" & vbTab & " 2.5" & vbCrLf & "MUW" & vbTab & " " & N(40 * D2R) & vbCrLf})
                checks.Add({pj2, "IDUM" & vbTab & "302" & vbCrLf})
                checks.Add({pj2, "TIDE" & vbTab & " -1.1" & vbCrLf})
                checks.Add({pj2, "OUTSTR" & vbTab & " 2" & vbCrLf})
                checks.Add({pj2, "ENDT" & vbTab & " 450" & vbCrLf})
                ' Only SWT runs expect calculation 10 here; without SWT it is 13 for dlc31 and 11
                ' for dlc41.
                If swt Then checks.Add({pj2, "CALCULATION" & vbTab & "10" & vbCrLf})
                Select Case label & If(swt, "_swt", "")
                    Case "dlc31"
                        checks.Add({pj2, "CALCULATION" & vbTab & "13" & vbCrLf})
                        checks.Add({in2, "CALCN" & vbTab & "13" & vbCrLf})
                        ' Rows 3 and 4 hold 1100 and 5 in column 15, expected as STARTOMG and as
                        ' STARTPIT after multiplying by D2R.
                        checks.Add({pj2, "STARTOMG" & vbTab & " 1100" & vbCrLf & "STARTPIT" & vbTab & " " & N(5 * D2R) & vbCrLf})
                        checks.Add({in2, "STARTOMG" & vbTab & " 1100" & vbCrLf & "STARTPIT" & vbTab & " " & N(5 * D2R) & vbCrLf})
                        ' Column 16 (30 for r1, 35 for r2) is the initial value; the text starts
                        ' inside the name element.
                        checks.Add({pj1, "P_DisconStateMachineStartTime&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;30&lt;/InitialValue&gt;" & vbCrLf})
                        checks.Add({pj2, "P_DisconStateMachineStartTime&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;35&lt;/InitialValue&gt;" & vbCrLf})
                        checks.Add({in2, "P_DisconStateMachineStartTime&lt;/Name&gt;" & vbCrLf & "&lt;InitialValue&gt;35&lt;/InitialValue&gt;" & vbCrLf})
                        checks.Add({in2, "USPD" & vbTab & vbTab & "25" & vbCrLf})
                        checks.Add({in2, "HS" & vbTab & " 3.5" & vbCrLf})
                    Case "dlc31_swt"
                        ' The TIMER2 settings are fixed and not read from the sheet.
                        checks.Add({pj2, Subparameter("TIMER1::Threshold", "60") & vbCrLf & Subparameter("TIMER1::Output", "StopCommand=50") & vbCrLf & Subparameter("TIMER2::Input", "SimulationPhase") & vbCrLf & Subparameter("TIMER2::Threshold", "2.0") & vbCrLf & Subparameter("TIMER2::Output", "StopCommand=0") & vbCrLf})
                    Case "dlc41"
                        checks.Add({pj2, "CALCULATION" & vbTab & "11" & vbCrLf})
                        checks.Add({in2, "CALCN" & vbTab & "11" & vbCrLf})
                        checks.Add({pj2, "NSTOPMODEL" & vbTab & "2" & vbCrLf})
                        checks.Add({in2, "NSTOPMODEL" & vbTab & "2" & vbCrLf})
                        checks.Add({pj2, "T_STOP" & vbTab & " 35" & vbCrLf})
                        checks.Add({in2, "T_STOP" & vbTab & " 35" & vbCrLf})
                        checks.Add({in2, "USPD" & vbTab & vbTab & "25" & vbCrLf})
                    Case "dlc41_swt"
                        checks.Add({pj1, Subparameter("TIMER1::Threshold", "30") & vbCrLf & Subparameter("TIMER1::Output", "StopCommand=50") & vbCrLf})
                        checks.Add({pj2, Subparameter("TIMER1::Threshold", "35") & vbCrLf})
                        checks.Add({pj2, Subparameter("WspSimAvg::Constant", "25") & vbCrLf})
                End Select
                Return Sheet({Nothing, Nothing, "r1", 4, 8, 0.14, 301, 2.5, 7, 3.3, 1.1, Nothing, 10, 20, 1, 30, 400},
                             {Nothing, Nothing, "r2", 25, -8, 0.2, 302, 3.5, 8, 2.5, -1.1, Nothing, -20, 40, 2, 35, 450},
                             New KeyValuePair(Of Integer, Object())(3, {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1100}),
                             New KeyValuePair(Of Integer, Object())(4, {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 5}))
            ' This branch uses P2R and its own wind folder name; IDUM sits in column 15 here.
            Case "dlc42_swt"
                checks.Add({pj1, "UBAR" & vbTab & vbTab & "12" & vbCrLf})
                checks.Add({pj2, "CALCULATION" & vbTab & "10" & vbCrLf})
                checks.Add({pj2, "UBAR" & vbTab & vbTab & "14" & vbCrLf})
                checks.Add({pj2, "TI" & vbTab & vbTab & "0.15" & vbCrLf & "TI_V" & vbTab & vbTab & "0.12" & vbCrLf})
                checks.Add({pj2, "WDIR" & vbTab & vbTab & N(-10 * P2R) & vbCrLf & "FLINC" & vbTab & vbTab & N(4 * P2R) & vbCrLf & "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_42_51)\14\s2.wnd" & vbCrLf})
                checks.Add({pj2, "WSHEAR" & vbTab & " 0.2" & vbCrLf})
                checks.Add({pj2, "TP" & vbTab & " 11" & vbCrLf & "HS" & vbTab & " 7.5" & vbCrLf & "GAMMA" & vbTab & " 2.5" & vbCrLf & "MUW" & vbTab & " " & N(35 * P2R) & vbCrLf})
                checks.Add({pj2, "ICURRW" & vbTab & "1" & vbCrLf & "NSVEL" & vbTab & " 4" & vbCrLf & "NSDEPTH" & vbTab & " 8" & vbCrLf & "MUCW" & vbTab & " " & N(40 * P2R) & vbCrLf})
                checks.Add({pj2, "TIDE" & vbTab & " 2.4" & vbCrLf})
                checks.Add({pj2, "ENDT" & vbTab & " 630" & vbCrLf})
                checks.Add({pj2, Subparameter("TIMER1::Threshold", "45") & vbCrLf & Subparameter("TIMER1::Output", "StopCommand=50") & vbCrLf})
                ' 14 matches r2's UBAR.
                checks.Add({pj2, Subparameter("WspSimAvg::Constant", "14") & vbCrLf})
                ' Columns 12 to 14 are empty in these rows.
                Return Sheet({Nothing, Nothing, "r1", 12, Nothing, 12, 9.6, 6, 8, "s1", 0.14, Nothing, Nothing, Nothing, 501, 6.5, 10, 3.3, 2, 3, 1.2, Nothing, 15, 20, 25, 30, 1, 40, 600},
                             {Nothing, Nothing, "r2", 14, Nothing, 15, 12, 7.5, 4, "s2", 0.2, Nothing, Nothing, Nothing, 502, 7.5, 11, 2.5, 4, 5, 2.4, Nothing, -10, 35, 40, 45, 2, 45, 630}, Depth)
            Case "dlc51"
                ' Only the non-SWT form exists; angles use D2R.
                checks.Add({pj1, "UBAR" & vbTab & vbTab & "12" & vbCrLf})
                checks.Add({pj2, "CALCULATION" & vbTab & "10" & vbCrLf})
                checks.Add({in2, "CALCN" & vbTab & "10" & vbCrLf})
                checks.Add({pj2, "UBAR" & vbTab & vbTab & "25" & vbCrLf})
                checks.Add({in2, "TI" & vbTab & vbTab & "0.15" & vbCrLf & "TI_V" & vbTab & vbTab & "0.12" & vbCrLf})
                checks.Add({pj2, "WDIR" & vbTab & vbTab & N(-10 * D2R) & vbCrLf & "FLINC" & vbTab & vbTab & N(4 * D2R) & vbCrLf & "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_51)\25\s2.wnd" & vbCrLf})
                checks.Add({in2, "WINDF" & vbTab & "W:\wind\DLC16(21_22_24_51)\25\s2.wnd" & vbCrLf})
                checks.Add({pj2, "WSHEAR" & vbTab & " 0.2" & vbCrLf})
                checks.Add({pj2, "TP" & vbTab & " 11" & vbCrLf & "HS" & vbTab & " 7.5" & vbCrLf & "GAMMA" & vbTab & " 2.5" & vbCrLf & "MUW" & vbTab & " " & N(35 * D2R) & vbCrLf})
                checks.Add({in2, "IDUM" & vbTab & "602" & vbCrLf})
                checks.Add({pj2, "ICURRW" & vbTab & "1" & vbCrLf & "NSVEL" & vbTab & " 4" & vbCrLf & "NSDEPTH" & vbTab & " 8" & vbCrLf & "MUCW" & vbTab & " " & N(40 * D2R) & vbCrLf})
                checks.Add({in2, "ICURRN" & vbTab & "1" & vbCrLf & "NSCURRN" & vbTab & " 5" & vbCrLf & "MUCN" & vbTab & " " & N(45 * D2R) & vbCrLf})
                checks.Add({pj2, "TIDE" & vbTab & " 2.4" & vbCrLf})
                checks.Add({in2, "TIDE" & vbTab & " 2.4" & vbCrLf})
                checks.Add({pj2, "OUTSTR" & vbTab & " 2" & vbCrLf})
                checks.Add({in2, "ENDT" & vbTab & " 630" & vbCrLf})
                checks.Add({pj2, "TIMEON" & vbTab & " -1" & vbCrLf & "TIMEVAL" & vbTab & " 45" & vbCrLf})
                checks.Add({in2, "TIMEVAL" & vbTab & vbTab & "45" & vbCrLf & "SCIRC"})
                Return Sheet({Nothing, Nothing, "r1", 12, Nothing, 12, 9.6, 6, 8, "s1", 0.14, 601, 6.5, 10, 3.3, 2, 3, 1.2, Nothing, 15, 20, 25, 30, 1, 40, 600},
                             {Nothing, Nothing, "r2", 25, Nothing, 15, 12, 7.5, 4, "s2", 0.2, 602, 7.5, 11, 2.5, 4, 5, 2.4, Nothing, -10, 35, 40, 45, 2, 45, 630}, Depth)
        End Select
        ' Reached for any label and flag with no branch, such as dlc51 with SWT.
        Throw New ArgumentException(label)
    End Function

    ' Each generator writes a run folder for each of the rows 15 and 16 of its sheet, with the
    ' project file (and, but for SWT, dtbladed.IN) holding that row's values.
    <Theory>
    <InlineData("dlc23", False)>
    <InlineData("dlc24", False)>
    <InlineData("dlc24", True)>
    <InlineData("dlc31", False)>
    <InlineData("dlc31", True)>
    <InlineData("dlc41", False)>
    <InlineData("dlc41", True)>
    <InlineData("dlc42", False)>
    <InlineData("dlc42", True)>
    <InlineData("dlc51", False)>
    Public Sub Generator_writes_each_row_into_its_run_files(ByVal label As String, ByVal swt As Boolean)
        Dim folder As String
        Dim checks As List(Of String()) = Nothing
        ' The first call, with an empty folder, only gets the sheet; its checks are rebuilt below.
        Dim sheet As Dictionary(Of Integer, Object()) = CaseData(label, swt, "", checks)
        ' The sheet is keyed by the label in upper case.
        folder = RunCase(label, New Dictionary(Of String, Dictionary(Of Integer, Object())) From {{label.ToUpper(), sheet}}, template:="iec_3_power_b", iec_3:=True, swt:=swt)
        ' The second call replaces checks with a new list built from the real folder, so the PATH
        ' check holds the real path; its returned sheet is not used.
        CaseData(label, swt, folder, checks)
        Dim dlc As String = folder & "/run/" & label.ToUpper() & "/"
        For Each name In {"r1", "r2"}
            Assert.True(File.Exists(dlc & name & "/" & name & ".$PJ"), name)
            ' dtbladed.IN must exist exactly when the run is not SWT.
            Assert.Equal(Not swt, File.Exists(dlc & name & "/dtbladed.IN"))
        Next
        For Each check In checks
            ' No line break is appended here; the expected texts carry their own.
            Assert.Contains(check(1), File.ReadAllText(dlc & check(0)))
        Next
    End Sub

End Class
