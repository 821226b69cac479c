' The IEC61400-3 idling and parked cases (offshore: wind, wave, current and tide) run through the
' form on the template pair data/iec_3_idling.$PJ and .IN. Each sheet holds two run rows from row
' 15 and, in row 10 column 13, the current depth; cell (r, c) of run r holds the number c * 10 + r.
Public Class IecThreeIdlingTests

    ' How a cell is written: as it is, in percent, in radians by 0.01745327777777778 or by
    ' 3.14159 / 180.
    Private Const Plain As Integer = 0, Percent As Integer = 1, Radian As Integer = 2, Pi As Integer = 3

    ' Per case: label, sheet, run folder name, calculation, wind folder and the keys checked in both
    ' files as {key, column, how}.
    Public Shared ReadOnly Property Cases As IEnumerable(Of Object())
        Get
            ' Keys come as flat triples of name, column and how. For example, "TI", 6, Percent for
            ' run 1 expects 61 / 100, written "0.61". DLC81 and DLC82 expect calculation 15, the
            ' rest 14.
            Return New List(Of Object()) From {
                New Object() {"dlc61a", "DLC61a", "DLC61a", "14", "DLC61(62)", New Object() {"UBAR", 4, Plain, "TI", 6, Percent, "FLINC", 9, Radian, "HS", 13, Plain, "TNW", 17, Plain, "NSVEL", 19, Plain, "US0Z0", 20, Plain, "TIDE", 22, Plain, "WDIR", 24, Radian, "MUCN", 28, Radian, "ENDT", 30, Plain}},
                New Object() {"dlc62a", "DLC62a", "DLC62a", "14", "DLC61(62)", New Object() {"UBAR", 4, Plain, "TI_W", 8, Percent, "WSHEAR", 11, Plain, "TC", 18, Plain, "NSCURRN", 21, Plain, "TIDE", 22, Plain, "MUW", 25, Radian, "OUTSTR", 29, Plain, "ENDT", 30, Plain}},
                New Object() {"dlc63a", "DLC63a", "DLC63a", "14", "DLC63(71_82)", New Object() {"UBAR", 4, Plain, "TI_V", 7, Percent, "IDUM", 12, Plain, "HC", 16, Plain, "TIDE", 22, Plain, "MUCW", 26, Radian, "MUCS", 27, Radian, "ENDT", 30, Plain}},
                New Object() {"dlc64", "DLC64", "DLC64", "14", "DLC64", New Object() {"UBAR", 4, Plain, "TI", 6, Percent, "FLINC", 9, Pi, "TP", 14, Plain, "GAMMA", 15, Plain, "TIDE", 16, Plain, "WDIR", 18, Pi, "MUW", 19, Pi, "OUTSTR", 20, Plain, "ENDT", 21, Plain}},
                New Object() {"dlc71a", "DLC71a", "DLC71a", "14", "DLC63(71_82)", New Object() {"UBAR", 4, Plain, "TI", 6, Percent, "HS", 13, Plain, "TNW", 17, Plain, "NSVEL", 19, Plain, "TIDE", 22, Plain, "WDIR", 24, Radian, "PTLOCK", 29, Radian, "OUTSTR", 30, Plain, "ENDT", 31, Plain}},
                New Object() {"dlc72", "DLC72", "DLC72", "14", "DLC12(13_72)", New Object() {"UBAR", 4, Plain, "TI", 6, Percent, "FLINC", 9, Radian, "HS", 13, Plain, "TIDE", 16, Plain, "WDIR", 18, Radian, "MUW", 19, Radian, "ENDT", 21, Plain}},
                New Object() {"dlc81_a", "DLC81_a", "DLC81_a", "15", "DLC81", New Object() {"UBAR", 4, Plain, "TI", 6, Percent, "FLINC", 9, Pi, "PARKAZIM", 12, Pi, "IDUM", 13, Plain, "HS", 14, Plain, "NSCURRN", 18, Plain, "TIDE", 19, Plain, "WDIR", 21, Pi, "MUCN", 24, Pi, "OUTSTR", 25, Plain, "ENDT", 26, Plain}},
                New Object() {"dlc81_c", "DLC81_c", "DLC81_c", "15", "DLC81", New Object() {"UBAR", 4, Plain, "TI_V", 7, Percent, "PARKAZIM", 12, Radian, "GAMMA", 16, Plain, "NSVEL", 17, Plain, "TIDE", 19, Plain, "MUW", 22, Radian, "PTLOCK", 25, Radian, "ENDT", 27, Plain}},
                New Object() {"dlc82a", "DLC82a", "DLC82a", "15", "DLC63(71_82)", New Object() {"UBAR", 4, Plain, "TI", 6, Percent, "PARKAZIM", 12, Radian, "HS", 14, Plain, "TC", 19, Plain, "US0Z0", 21, Plain, "TIDE", 23, Plain, "WDIR", 25, Radian, "MUCS", 28, Radian, "OUTSTR", 30, Plain, "ENDT", 31, Plain}}}
        End Get
    End Property

    ''' <summary>
    ''' Runs once per entry of Cases, and both runs of the sheet are checked in the .$PJ and in
    ''' dtbladed.IN.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(Cases))>
    Public Sub Case_writes_a_run_folder_per_row(ByVal label As String, ByVal sheet As String, ByVal dlc As String, ByVal calculation As String, ByVal wind As String, ByVal keys() As Object)
        Dim sheetRows As Dictionary(Of Integer, Object()) = Rows(15, RunRow("r1", 1), RunRow("r2", 2))
        ' Column 20 of row 2 holds 0.02, the value the dlc62a Damping block below expects.
        sheetRows(2) = New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0.02}
        ' Column 13 of row 10 holds 35, which the run is expected to write as NSDEPTH whenever
        ' NSVEL is among the checked keys.
        sheetRows(10) = New Object() {Nothing, Nothing, "run name", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 35}
        Dim folder As String = RunCase(label, New Dictionary(Of String, Dictionary(Of Integer, Object())) From {{sheet, sheetRows}}, template:="iec_3_idling", iec_3:=True)

        For r = 1 To 2
            Dim run As String = "r" & r
            ' Paths use the run folder name dlc, not the sheet name, though the two are equal in
            ' every case here.
            Dim pj As String = File.ReadAllText(folder & "/run/" & dlc & "/" & run & "/" & run & ".$PJ")
            Dim dtbladed As String = File.ReadAllText(folder & "/run/" & dlc & "/" & run & "/dtbladed.IN")
            HasLine(pj, "CALCULATION", calculation)
            HasLine(dtbladed, "CALCN", calculation)
            Assert.Contains("<Name>" & run & "</Name>" & vbCrLf, pj)
            Assert.Contains("<Calculation>" & calculation & "</Calculation>" & vbCrLf, pj)
            ' PATH is expected with backslashes after folder, while the files are opened with
            ' forward slashes.
            HasLine(dtbladed, "PATH", folder & "\run\" & dlc & "\" & run)
            HasLine(dtbladed, "RUNNAME", run)
            For Each content In New String() {pj, dtbladed}
                HasLine(content, "WMODEL", "3")
                ' 40 + r is column 4 (UBAR) of run r, 41 or 42, and s1 or s2 is the seed from
                ' column 10. So the wind file path is built from both cells.
                HasLine(content, "WINDF", "W:\wind\" & wind & "\" & (40 + r) & "\s" & r & ".wnd")
                For k = 0 To keys.Length - 1 Step 3
                    ' The expected number is rebuilt from the column. For example, "WDIR", 24,
                    ' Radian for run 2 gives 242 * 0.01745327777777778.
                    Dim value As Double = CInt(keys(k + 1)) * 10 + r
                    Dim written As String
                    Select Case CInt(keys(k + 2))
                        Case Percent : written = CStr(value / 100)
                        Case Radian : written = CStr(value * 0.01745327777777778)
                        Case Pi : written = CStr(value * (3.14159 / 180))
                        Case Else : written = CStr(value)
                    End Select
                    ' PTLOCK carries two fixed zeros after the converted angle.
                    If keys(k) = "PTLOCK" Then written &= ", 0, 0"
                    HasLine(content, keys(k), written)
                Next
                ' Contains compares against the string key names inside the mixed Object array.
                If keys.Contains("NSVEL") Then HasLine(content, "NSDEPTH", "35")
                If keys.Contains("PTLOCK") Then HasLine(content, "PFAIL", "F,M,M")
                ' Both DLC81 cases expect BRKMAX written as 1E+20.
                If label.StartsWith("dlc81") Then HasLine(content, "BRKMAX", "1E+20")
            Next
            ' Only the .$PJ is checked for this block, and the flapwise mode name keeps its
            ' trailing spaces.
            If label = "dlc62a" Then Assert.Contains("</Components>" & vbCrLf & "<Damping>0.02</Damping>" & vbCrLf & "<Name>7th flapwise mode   </Name>" & vbCrLf & "<Damping>0.02</Damping>" & vbCrLf, pj)
        Next
    End Sub

    ' A run row: the run name in column 3, the wind seed in column 10 and c * 10 + r in every
    ' other column c up to 31.
    Private Shared Function RunRow(ByVal name As String, ByVal r As Integer) As Object()
        ' Thirty-one slots cover columns 1 to 31. Columns 1 to 3 get no number from the loop.
        Dim row(30) As Object
        For c = 4 To 31
            row(c - 1) = c * 10 + r
        Next
        row(2) = name
        ' The seed replaces the number 100 + r, so column 10 never holds a number.
        row(9) = "s" & r
        Return row
    End Function

    ' content holds a line of key, then tabs or spaces, then value.
    Private Shared Sub HasLine(ByVal content As String, ByVal key As String, ByVal value As String)
        ' "(^|\n)" puts the key at a line start without a multiline option. The trailing "\r\n"
        ' makes the value the whole rest of a CRLF line. Escape keeps "+", "." and "\" literal.
        Assert.Matches("(^|\n)" & Text.RegularExpressions.Regex.Escape(key) & "[\t ]+" & Text.RegularExpressions.Regex.Escape(value) & "\r\n", content)
    End Sub

End Class
