Imports System.Threading
Imports System.Globalization
Imports Microsoft.Office.Interop
''' <summary>
''' Every routine reassigns its ByRef string, because String is immutable and Remove, Insert and
''' Replace each return a new string that has to be stored back for the caller to see the change.
''' </summary>
Module dlc_p
    ''' <summary>
    ''' Replaces the value at the end of the first line, at or after the 1-based position, that
    ''' contains strkey: the text between the last tab or space on that line and its CRLF. Example:
    ''' with 'INAZI', a tab, ' 30' and CRLF at the start of the text and position 1, a = 1 and b =
    ''' 10 (the CR); the loop stops at d = 8, where character 7 is the space, so c = 7 and Remove(7,
    ''' 2) cuts '30' before strvalue goes in at index 7.
    ''' </summary>
    Sub process_replace_para(ByRef strcontent As String, ByVal strkey As String, ByVal strvalue As String, ByVal position As Integer)
        ' The key is matched as plain text, so it can sit inside a longer word, and the first
        ' match at or after position is used; the key's line must end with CRLF, because the next
        ' vbCrLf marks the end of the value.
        Dim a As Integer = InStr(position, strcontent, strkey)
        Dim b As Integer
        b = InStr(a, strcontent, vbCrLf)
        Dim c As Integer
        Dim d As Integer
        ' Walks back from the line end; Mid with d - 1 reads the character just before 1-based
        ' position d, so the first hit is the last tab or space on the line, and c = d - 1, read
        ' as a 0-based index, points at the first character after it.
        For d = b To a Step (-1)
            If Mid(strcontent, d - 1, 1) = vbTab Or Mid(strcontent, d - 1, 1) = " " Then
                c = d - 1
                Exit For
            End If
        Next

        ' b is the 1-based position of the CR, which is 0-based index b - 1, so b - c - 1
        ' characters reach exactly up to the line break, which stays. A value containing spaces,
        ' such as ' -1, 0, 0', would lose only its last piece; the RECOV and PTLOCK lines further
        ' down are rewritten as whole lines instead.
        strcontent = strcontent.Remove(c, b - c - 1)
        ' strvalue goes in as given, right after the kept separator, so a value with a line break
        ' in it would split the line.
        strcontent = strcontent.Insert(c, strvalue)

    End Sub
    '---------------------------------
    Sub process_replace_para_before_comma(ByRef strcontent As String, ByVal strkey As String, ByVal strvalue As String, ByVal position As Integer)
        ' Same key search and backward walk as process_replace_para, but the value ends at the
        ' first comma after the key instead of at the line end, so only the first item of a comma
        ' list is swapped. Example: for 'PTLOCK', a tab and ' 1, 0, 0', b is the comma after '1',
        ' the walk stops at the space before it, and only '1' is replaced, leaving ', 0, 0'.
        Dim a As Integer = InStr(position, strcontent, strkey)
        Dim b As Integer
        ' If the key's line holds no comma, the next comma in a later line is taken, and the walk
        ' back then stops at the last tab or space before that comma.
        b = InStr(a, strcontent, ",")
        Dim c As Integer
        Dim d As Integer
        ' The walk runs from the comma down to the key's position, so a tab or space anywhere
        ' between them ends it.
        For d = b To a Step (-1)
            If Mid(strcontent, d - 1, 1) = vbTab Or Mid(strcontent, d - 1, 1) = " " Then
                c = d - 1
                Exit For
            End If
        Next

        ' b is the comma's 1-based position, so removal stops one character before it and the
        ' comma and everything after it survive.
        strcontent = strcontent.Remove(c, b - c - 1)
        strcontent = strcontent.Insert(c, strvalue)

    End Sub
    '------------------------------------
    Sub process_wind_model(ByRef StrTobeUpdated As String, ByVal Wind_type As String)
        ' Swaps the first wind model section, which runs from the text 'WMODEL' to the following
        ' 'MEND', for one of four fixed templates chosen by Wind_type, with every parameter at the
        ' value written in the template. Each template starts with WMODEL and its number and ends
        ' with MEND and no line break, because the cut below also stops right after the old MEND,
        ' so whatever followed it is kept.
        Dim model1 As String = "WMODEL" & vbTab & "1" & vbCrLf & _
                  "MEANHTTYPE" & vbTab & "1" & vbCrLf & _
                  "USPD" & vbTab & vbTab & "0" & vbCrLf & _
                  "REFHT" & vbTab & vbTab & "0" & vbCrLf & _
                  "WDIR" & vbTab & vbTab & "0" & vbCrLf & _
                  "FLINC" & vbTab & vbTab & "0" & vbCrLf & _
                  "MEND"

        Dim model2 As String = "WMODEL" & vbTab & "2" & vbCrLf & _
                         "MEANHTTYPE" & vbTab & "1" & vbCrLf & _
                         "NWSP" & vbTab & "3" & vbCrLf & _
                         "REFHT" & vbTab & vbTab & "0" & vbCrLf & _
                         "FLINC" & vbTab & vbTab & "0" & vbCrLf & _
                         "TIME" & vbTab & "0,0,0" & vbCrLf & _
                         "WSPEED" & vbTab & "0,0,0" & vbCrLf & _
                         "WDIREC" & vbTab & "0,0,0" & vbCrLf & _
                         "MEND"

        ' Template 3 here carries TURBHTTYPE, INTERPYZ and DIRRATE lines that the template of the
        ' same number in process_wind_model_in lacks.
        Dim model3 As String = "WMODEL" & vbTab & "3" & vbCrLf & _
                 "MEANHTTYPE" & vbTab & "1" & vbCrLf & _
                 "UBAR" & vbTab & vbTab & "0" & vbCrLf & _
                 "REFHT" & vbTab & vbTab & "0" & vbCrLf & _
                 "TURBHTTYPE" & vbTab & "0" & vbCrLf & _
                 "TI" & vbTab & vbTab & "0" & vbCrLf & _
                 "TI_V" & vbTab & vbTab & "0" & vbCrLf & _
                 "TI_W" & vbTab & vbTab & "0" & vbCrLf & _
                 "WDIR" & vbTab & vbTab & "0" & vbCrLf & _
                 "FLINC" & vbTab & vbTab & "0" & vbCrLf & _
                 "WINDF" & vbTab & "0" & vbCrLf & _
                 "INTERPYZ" & vbTab & "1" & vbCrLf & _
                 "CIRCWIND" & vbTab & vbTab & "1" & vbCrLf & _
                 "DIRAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRTYPE" & vbTab & "F" & vbCrLf & _
                 "DIRRATE" & vbTab & vbTab & "0" & vbCrLf & _
                 "GUSTPROPAGATION" & vbTab & "1" & vbCrLf & _
                 "MEND"

        ' Template 4 ends with the VDCSTRT to VDCTYPE group, which the template of the same number
        ' in process_wind_model_in leaves out.
        Dim model4 As String = "WMODEL" & vbTab & "4" & vbCrLf & _
                 "MEANHTTYPE" & vbTab & "1" & vbCrLf & _
                 "FLINC" & vbTab & vbTab & "0" & vbCrLf & _
                 "REFHT" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSSTRT" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSTYPE" & vbTab & "F" & vbCrLf & _
                 "DIRSTRT" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRTYPE" & vbTab & "F" & vbCrLf & _
                 "HWSSTRT" & vbTab & vbTab & "0" & vbCrLf & _
                 "HWSAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "HWSSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "HWSTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "HWSTYPE" & vbTab & "F" & vbCrLf & _
                 "VWSSTRT" & vbTab & vbTab & "0" & vbCrLf & _
                 "VWSAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "VWSSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "VWSTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "VWSTYPE" & vbTab & "F" & vbCrLf & _
                 "VDCSTRT" & vbTab & vbTab & "0" & vbCrLf & _
                 "VDCAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "VDCSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "VDCTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "VDCTYPE" & vbTab & "F" & vbCrLf & _
                 "MEND"
        '---Wind model -----------------------

        Dim strcontent As String = StrTobeUpdated
        ' Both markers are matched anywhere in the text, not only at line starts, so the first
        ' occurrence of the text WMODEL decides where the template goes.
        Dim strbegin As String = "WMODEL"
        Dim strend As String = "MEND"
        ' Only the first "WMODEL" in the file and the first "MEND" after it are used. Adding the
        ' length of strend removes MEND too, so that the template brings its own. Text
        ' before WMODEL is kept.
        Dim a As Integer = strcontent.IndexOf(strbegin)
        ' The text must contain 'WMODEL', since IndexOf from a = -1 throws, and a 'MEND' after it.
        ' Example: WMODEL at index 200 and the next MEND at 350 give b = 354, so 154 characters
        ' are cut, ending with the D of MEND.
        Dim b As Integer = strcontent.IndexOf(strend, a) + strend.Length
        ' d is the text with the old section removed; it is stored back only when Wind_type
        ' matches one of the four cases, so any other value leaves StrTobeUpdated exactly as it
        ' came in.
        Dim d As String = strcontent.Remove(a, b - a)
        '1---
        If (Wind_type = 1) Then
            ' Wind_type is a String compared with integers, so Visual Basic converts it to a
            ' number before comparing, and text that is not numeric throws InvalidCastException.
            ' The template goes in at the same index a, so the text before and after the old
            ' section keeps its place.
            StrTobeUpdated = d.Insert(a, model1)
        End If
        '2---
        If (Wind_type = 2) Then
            StrTobeUpdated = d.Insert(a, model2)
        End If
        '3--
        If (Wind_type = 3) Then
            StrTobeUpdated = d.Insert(a, model3)
        End If
        '4--
        If (Wind_type = 4) Then
            StrTobeUpdated = d.Insert(a, model4)
        End If

    End Sub
    '-------------------------------------------------
    Sub process_seismic(ByRef strcontent As String)
        ' Adds a seismic section only when the exact header 'MSTART SEISMIC' is absent; an
        ' existing section is left untouched, so a second call inserts nothing.
        Dim seismic_loc As Integer = strcontent.IndexOf("MSTART SEISMIC")
        If seismic_loc = (-1) Then
            'Insert Seismic  ---------------
            Dim b As Integer
            Dim seismic As String
            ' The new section goes directly in front of 'MSTART TMASS'; if that header is missing,
            ' b is -1 and Insert throws ArgumentOutOfRangeException.
            b = strcontent.IndexOf("MSTART TMASS")
            ' The section ends with MEND and a blank line, so the TMASS header it is placed before
            ' still starts on its own line.
            seismic = "MSTART SEISMIC" & vbCrLf & "INUSE" & vbTab & "1" & vbCrLf & "FNAME" & vbTab & "Path" & vbCrLf & "STTIME" & vbTab & " 0" & vbCrLf & "SDIR" & vbTab & " 0" & vbCrLf & "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(b, seismic)
            '''''''''''''''''''''' Insert 0SEISMIC line
            Dim c As Integer
            ' The '0SEISMIC' line goes before '0TOWSDW'; the search runs on the text after the
            ' first insert, so its index already counts the inserted section.
            c = strcontent.IndexOf("0TOWSDW")
            strcontent = strcontent.Insert(c, "0SEISMIC" & vbCrLf)
            '--------------in process seismic--------------------------------------
        End If

    End Sub

    '-----------------Max brake--------------------------------------
    Sub process_maxbrake(ByRef strcontent As String)
        
        ' Sets the brake section to this fixed template: an existing 'MSTART BRAKE' section is cut
        ' from its header through the first following MEND and replaced, and a missing one is
        ' inserted before 'MSTART CONSTANTS' with a blank line after it. No '0BRAKE' line is added
        ' in either case. The template ends at MEND with no line break, like the cut text, so
        ' whatever followed the old MEND is unchanged.
        Dim newbrake As String = "MSTART BRAKE" & vbCrLf & _
                           "BMODEL" & vbTab & "1" & vbCrLf & _
                           "BRKMAX" & vbTab & " 1E+20" & vbCrLf & _
                           "RAMPTIME" & vbTab & " .05" & vbCrLf & _
                           "MEND"
        Dim loc_brake As Integer
        loc_brake = strcontent.IndexOf("MSTART BRAKE")  ' Judge whether the original Brake exists in original file
        Dim a As Integer
        If (loc_brake <> (-1)) Then
            ' InStr gives the header's 1-based position; with b one past the end of MEND, Mid(a, b
            ' - a) spans the header through MEND. Example: header at 101 and MEND at 180 give b =
            ' 184 and an 83-character span ending at the D.
            a = InStr(1, strcontent, "MSTART BRAKE")
            Dim b As Integer
            b = InStr(a, strcontent, "MEND") + ("MEND").Length
            Dim c As String
            c = Mid(strcontent, a, (b - a))
            ' Replace swaps every occurrence of the old section text, not just the first, so an
            ' identical copy elsewhere in the text changes too.
            strcontent = Replace(strcontent, c, newbrake)
        Else
            a = InStr(1, strcontent, "MSTART CONSTANTS")
            ' a is 1-based, so a - 1 is the header's 0-based index; if 'MSTART CONSTANTS' is
            ' absent, InStr gives 0 and Insert at -1 throws.
            strcontent = strcontent.Insert(a - 1, newbrake & vbCrLf & vbCrLf)
        End If
    End Sub
    '------------------Statemachine------------------------------------------------
    Sub process_statemachinetime(ByRef strcontent As String)
        '-----For Fault_3A,2B,3B-----------------
        Dim loc_fault_3A As Integer
        ' Sets the value in the first escaped InitialValue tag after the parameter name
        ' P_DisconStateMachineStartTime to 9999; if the name is absent nothing changes.
        Dim b, a As Integer
        ' The trailing "&lt" makes the match end where the parameter name ends, so a longer name
        ' that starts with the same text is not taken.
        loc_fault_3A = strcontent.IndexOf("P_DisconStateMachineStartTime&lt")

        If (loc_fault_3A <> (-1)) Then
            ' The tag is searched in escaped form (&lt; &gt;) because the file stores the value as
            ' escaped text. loc_fault_3A is 0-based and is used as InStr's 1-based start, so the
            ' search begins one character early and still covers the match.
            a = InStr(loc_fault_3A, strcontent, "&lt;InitialValue&gt;")
            ' b is the 1-based position of the CR that ends the line holding the tag.
            b = InStr(a, strcontent, vbCrLf)
            ' a - 1 is the tag's 0-based index and b - a characters reach up to, not including,
            ' the CR, so the rest of that line from the tag on, closing tag and any trailing text
            ' included, is replaced. Example: tag at 500 and CR at 540 remove indexes 499 to 538.
            strcontent = strcontent.Remove(a - 1, b - a)
            ' The closing tag is written back in the same escaped form as the opening one, and the
            ' whole element stays on one line.
            strcontent = strcontent.Insert(a - 1, "&lt;InitialValue&gt;" & "9999" & "&lt;/InitialValue&gt;")
        End If

    End Sub
    ''' <summary>
    ''' Same search and splice as process_statemachinetime, but the caller supplies the value;
    ''' Disconstate_time is inserted as given, so a line break in it would split the element.
    ''' </summary>
    Sub process_statemachinetime_others(ByRef strcontent As String, ByVal Disconstate_time As String)
        '-----For Fault_3A,2B,3B-----------------
        Dim loc_fault_3A As Integer
        Dim b, a As Integer
        loc_fault_3A = strcontent.IndexOf("P_DisconStateMachineStartTime&lt")

        If (loc_fault_3A <> (-1)) Then
            ' As in process_statemachinetime, the 0-based index of the name serves as InStr's
            ' 1-based start, one character early, which still finds the first tag after the name.
            a = InStr(loc_fault_3A, strcontent, "&lt;InitialValue&gt;")
            b = InStr(a, strcontent, vbCrLf)
            strcontent = strcontent.Remove(a - 1, b - a)
            ' Anything that followed the closing tag on the old line is gone after this insert;
            ' the CR and what follows it are kept.
            strcontent = strcontent.Insert(a - 1, "&lt;InitialValue&gt;" & Disconstate_time & "&lt;/InitialValue&gt;")
        End If

    End Sub
    ''' <summary>
    ''' Replaces the content of the first &lt;Calculation&gt; element with CalcuType; unlike the
    ''' InitialValue routines, this tag is searched unescaped.
    ''' </summary>
    Sub process_calculation_type(ByRef strcontent As String, ByVal CalcuType As String)
        Dim local As Integer
        Dim b, a As Integer
        ' IndexOf only decides whether to edit; InStr from that 0-based index, read as a 1-based
        ' start, begins one character early and returns the same tag as a 1-based position.
        local = strcontent.IndexOf("<Calculation>")

        If (local <> (-1)) Then
            a = InStr(local, strcontent, "<Calculation>")
            b = InStr(a, strcontent, vbCrLf)
            ' From the tag to the line's CR is removed, and the element is then written back whole
            ' on one line, so the line must end with CRLF.
            strcontent = strcontent.Remove(a - 1, b - a)
            strcontent = strcontent.Insert(a - 1, "<Calculation>" & CalcuType & "</Calculation>")
        End If
    End Sub

    '----------------set run name---------------------------

    Sub process_run_name(ByRef strcontent As String, ByVal runname As String)

        ' Writes runname into the first <Name> element of the whole text, whatever section it
        ' belongs to; only that one element changes, so its position in the text decides which
        ' entry gets the run name.
        Dim local As Integer
        Dim b, a As Integer
        ' The key is the bare opening tag, so the first <Name> anywhere is taken, including the
        ' mode names that process_bladedamping searches for if one of them comes first.
        local = strcontent.IndexOf("<Name>")

        If (local <> (-1)) Then
            a = InStr(local, strcontent, "<Name>")
            b = InStr(a, strcontent, vbCrLf)
            ' Same splice as process_calculation_type: from the tag up to the line's CR is
            ' replaced by the full element.
            strcontent = strcontent.Remove(a - 1, b - a)
            strcontent = strcontent.Insert(a - 1, "<Name>" & runname & "</Name>")
        End If
    End Sub
    '---------------for blade natural frequency-------------------------------------------------------------
    Sub process_bladedamping2(ByRef strcontent As String, ByVal excel_go As String)
        ' Reads one damping value from cell T2 of sheet 'DLC62' in the workbook at excel_go and
        ' writes it into the first <Damping> element after '</Components>'; unlike
        ' process_bladedamping, it leaves the per-mode damping entries alone.
        Dim loca, loc1, loc2, loc3 As Integer
        ' The thread culture is saved here so the Finally block can put it back even when opening
        ' the workbook or finding the sheet throws.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture

        ' Under en-US, concatenating a numeric cell value with & gives a period as decimal
        ' separator, so 0.005 is written as 0.005 and not with a comma under a culture that uses
        ' one.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        ' CreateObject starts Excel through COM late binding; the Try that follows makes the quit
        ' and release steps run once Excel exists.
        Dim oApp As Excel.Application = CreateObject("Excel.Application")
        Try
            oApp.Visible = False
            ' Nothing is written to the workbook; it is only read, and DisplayAlerts is switched
            ' off before Quit so no save prompt appears.
            Dim oBook As Excel.Workbook = oApp.Workbooks.Open(excel_go)
            ' The sheet is looked up by its name; a workbook without a 'DLC62' sheet makes this
            ' throw, and Finally still runs.
            Dim ows As Excel.Worksheet = oBook.Sheets("DLC62")

            ' Cells(2, 20) is row 2, column 20, that is cell T2; Value comes back as Object, so
            ' damping holds whatever Excel stores there, and an empty cell gives Nothing, which
            ' concatenates as empty text.
            Dim damping = ows.Cells(2, 20).Value

            '-------------Service type for input ---------------------------------------------------

            loca = -1
            ' The loop body runs once; see the note before loca = loc2.
            Do Until loca <> (-1)
                ' The search starts at the end of the components list, so the first <Damping>
                ' after it is taken and any <Damping> inside the list is not changed here.
                loc1 = strcontent.IndexOf("</Components>")
                If (loc1 <> (-1)) Then
                    ' InStr gives 0 when no <Damping> follows, and then nothing is written.
                    loc2 = InStr(loc1, strcontent, "<Damping>")
                    If (loc2 <> 0) Then
                        loc3 = InStr(loc2, strcontent, vbCrLf)
                        ' loc2 - 1 is the tag's 0-based index and loc3 - loc2 characters reach the
                        ' CR, which is kept. Example: tag at 1201 and CR at 1230 remove indexes
                        ' 1200 to 1228.
                        strcontent = strcontent.Remove(loc2 - 1, loc3 - loc2)
                        strcontent = strcontent.Insert(loc2 - 1, "<Damping>" & damping & "</Damping>")
                    End If
                End If
                ' loc2 is 0 or the position of the <Damping> replaced, never -1, so the loop ends after
                ' one pass.
                loca = loc2
            Loop
        Finally
            ' Switching alerts off first keeps Quit from prompting to save the open workbook.
            oApp.DisplayAlerts = False
            oApp.Quit()

            ' ReleaseComObject drops the reference to the Excel application, and GC.Collect lets
            ' the runtime reclaim the other COM wrappers, oBook and ows, which are not released by
            ' hand.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oApp)
            GC.Collect()

            ' Restored last, after Excel is gone, so the caller's thread continues with the
            ' culture it had on entry.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
    ''' <summary>
    ''' Reads cell T2 from sheet 'DLC62' and writes it into the first &lt;Damping&gt; after
    ''' '&lt;/Components&gt;' and into the &lt;Damping&gt; that follows each listed mode name, so
    ''' every listed mode gets the same damping value. Each lookup runs IndexOf again on the current
    ''' text, so the length changes from earlier replacements never leave a stale index.
    ''' </summary>
    Sub process_bladedamping(ByRef strcontent As String, ByVal excel_go As String)
        Dim loc, loc1, loc2, local As Integer

        ' The culture is saved for the Finally block, as in process_bladedamping2.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture

        ' en-US makes the concatenated damping value use a period as decimal separator in every
        ' replacement below.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        Dim oApp As Excel.Application = CreateObject("Excel.Application")
        Try
            oApp.Visible = False
            Dim oBook As Excel.Workbook = oApp.Workbooks.Open(excel_go)
            ' The same sheet name as process_bladedamping2; process_bladedamping_nearshore reads
            ' 'DLC62a' instead.
            Dim ows As Excel.Worksheet = oBook.Sheets("DLC62")

            ' Read once and reused for every replacement below, so all entries receive identical
            ' text.
            Dim damping = ows.Cells(2, 20).Value

            '--------------Service type for input ---------------------------------------------------


            loc = strcontent.IndexOf("</Components>")
            If (loc <> (-1)) Then
                ' loc is 0-based from IndexOf; used as InStr's 1-based start it begins one
                ' character before '</Components>', which still finds the first <Damping> after
                ' it.
                loc1 = InStr(loc, strcontent, "<Damping>")
                If (loc1 <> 0) Then
                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            ' The name must match exactly, including the three spaces before </Name>; a name
            ' stored with other padding is skipped without an error. The first <Damping> after the
            ' name is taken, even when it belongs to a later entry.
            local = strcontent.IndexOf("<Name>1st flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)

                    ' Same splice as above: from the <Damping> tag up to the line's CR.
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            ' Each following block repeats the lookup for one more mode name; the order of the
            ' blocks does not change the result, because each one searches the whole current text
            ' from the start.
            local = strcontent.IndexOf("<Name>1st edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If


            ' This key starts at 'Name>' without '<'; local is then one character later, but the
            ' <Damping> search from there finds the same element.
            local = strcontent.IndexOf("Name>2nd flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")

                If (local <> (-1)) Then
                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If


            ' The third flapwise entry, handled exactly like the first.
            local = strcontent.IndexOf("<Name>3rd flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")

                End If
            End If

            local = strcontent.IndexOf("<Name>4th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>5th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If


            ' The edgewise and flapwise entries are interleaved in this list; only the exact names
            ' matter, not their order in the file.
            local = strcontent.IndexOf("<Name>2nd edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>6th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If
            '-----------torsional mode--------------------

            local = strcontent.IndexOf("<Name>1st torsional mode  </Name>")
            ' The 1st torsional name has two spaces before </Name>, while the 2nd to 5th torsional
            ' names further down have three; the key must match the stored text character for
            ' character.
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            ' Edgewise modes 3 to 9 follow, then flapwise 7 to 9, each with the same search and
            ' splice.
            local = strcontent.IndexOf("<Name>3rd edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If
            local = strcontent.IndexOf("<Name>4th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If

            local = strcontent.IndexOf("<Name>5th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If

            local = strcontent.IndexOf("<Name>6th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If
            local = strcontent.IndexOf("<Name>7th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>8th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If
            local = strcontent.IndexOf("<Name>9th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If

            local = strcontent.IndexOf("<Name>7th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>8th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If
            local = strcontent.IndexOf("<Name>9th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If

            ' Torsional modes 2 to 5 close the list, each written with the same damping value.
            local = strcontent.IndexOf("<Name>2nd torsional mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If
            local = strcontent.IndexOf("<Name>3rd torsional mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If
            local = strcontent.IndexOf("<Name>4th torsional mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If
            local = strcontent.IndexOf("<Name>5th torsional mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If
        Finally
            ' Same cleanup as in process_bladedamping2: no alerts, quit, release, collect, then
            ' the saved culture.
            oApp.DisplayAlerts = False
            oApp.Quit()

            System.Runtime.InteropServices.Marshal.ReleaseComObject(oApp)
            GC.Collect()

            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    '--------------For nearshore type------------------------------------------------------------------
    Sub process_bladedamping_nearshore(ByRef strcontent As String, ByVal excel_go As String)
        ' Identical to process_bladedamping, including the list and order of mode names, except
        ' that the damping value comes from cell T2 of sheet 'DLC62a'.
        Dim loc, loc1, loc2, local As Integer
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture

        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        Dim oApp As Excel.Application = CreateObject("Excel.Application")
        Try
            oApp.Visible = False
            Dim oBook As Excel.Workbook = oApp.Workbooks.Open(excel_go)
            ' A workbook without a 'DLC62a' sheet makes this lookup throw; Finally still quits
            ' Excel and restores the culture.
            Dim ows As Excel.Worksheet = oBook.Sheets("DLC62a")

            Dim damping = ows.Cells(2, 20).Value

            '--------------Service type for input ---------------------------------------------------

            loc = strcontent.IndexOf("</Components>")

            If (loc <> (-1)) Then
                ' Same components step as process_bladedamping: the first <Damping> after
                ' '</Components>' gets the value.
                loc1 = InStr(loc, strcontent, "<Damping>")

                If (loc1 <> 0) Then
                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If

            ' From here each mode name is handled as in process_bladedamping, with the same
            ' exact-spacing rule.
            local = strcontent.IndexOf("<Name>1st flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)

                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>1st edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If


            ' As in process_bladedamping, this key lacks the leading '<', which still leads to the
            ' same following <Damping>.
            local = strcontent.IndexOf("Name>2nd flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")

                If (local <> (-1)) Then
                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If


            local = strcontent.IndexOf("<Name>3rd flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")

                End If
            End If

            local = strcontent.IndexOf("<Name>4th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)

                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>5th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If


            local = strcontent.IndexOf("<Name>2nd edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>6th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            '-----------torsional mode--------------------

            local = strcontent.IndexOf("<Name>1st torsional mode  </Name>")
            ' Two spaces before </Name> here, three for the other torsional names.
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If
            '----------------------------
            local = strcontent.IndexOf("<Name>3rd edgewise mode   </Name>")
            ' The remaining blocks cover edgewise 3 to 9, flapwise 7 to 9 and torsional 2 to 5.
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If
            local = strcontent.IndexOf("<Name>4th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)

                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If

            local = strcontent.IndexOf("<Name>5th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If

            local = strcontent.IndexOf("<Name>6th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If
            local = strcontent.IndexOf("<Name>7th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If
            local = strcontent.IndexOf("<Name>8th edgewise mode   </Name>")

            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If
            local = strcontent.IndexOf("<Name>9th edgewise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If

            local = strcontent.IndexOf("<Name>7th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If

            End If

            local = strcontent.IndexOf("<Name>8th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>9th flapwise mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)

                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>2nd torsional mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>3rd torsional mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>4th torsional mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If

            local = strcontent.IndexOf("<Name>5th torsional mode   </Name>")
            If (local <> (-1)) Then
                loc1 = InStr(local, strcontent, "<Damping>")
                If (local <> (-1)) Then

                    loc2 = InStr(loc1, strcontent, vbCrLf)
                    strcontent = strcontent.Remove(loc1 - 1, loc2 - loc1)
                    strcontent = strcontent.Insert(loc1 - 1, "<Damping>" & damping & "</Damping>")
                End If
            End If
        Finally
            ' Runs whether or not the edits above succeeded, leaving no Excel instance and the
            ' caller's culture back in place.
            oApp.DisplayAlerts = False
            oApp.Quit()

            System.Runtime.InteropServices.Marshal.ReleaseComObject(oApp)
            GC.Collect()

            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
    '--------------------------------------------------
    Sub process_azimuth_initial(ByRef strcontent As String, ByVal strvalue As String)
        ' Sets INAZI: if an INITCON section exists, only its INAZI value is swapped; otherwise a
        ' new section holding INAZI = strvalue with INIMD and AUTOIC at 0 is added before 'MSTART
        ' WINDSEL', plus a '0INITCON' line before '0LOSS'.
        Dim a As Integer
        a = strcontent.IndexOf("MSTART INITCON")
        If a <> (-1) Then
            ' The INAZI search starts at the INITCON header, so an INAZI text earlier in the file
            ' is skipped; the header's 0-based index serves as InStr's 1-based start, one
            ' character early.
            process_replace_para(strcontent, "INAZI", strvalue, strcontent.IndexOf("MSTART INITCON"))
        Else
            ' Insert new paragraph and add
            Dim b As Integer
            Dim initcon As String
            ' If 'MSTART WINDSEL' is missing, b is -1 and Insert throws.
            b = strcontent.IndexOf("MSTART WINDSEL")
            ' The INAZI line is written as key, tab, space, value, so a later call finds that
            ' space and swaps just the value.
            initcon = "MSTART INITCON" & vbCrLf & _
                                "INAZI" & vbTab & " " & strvalue & vbCrLf & _
                                "INIMD" & vbTab & " 0" & vbCrLf & _
                                "AUTOIC" & vbTab & " 0" & vbCrLf & _
                                "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(b, initcon)
            '''''''''''''''''''''' Insert 0INITCON line
            Dim c As Integer
            ' Searched after the section insert, on the changed text, so the index is current; the
            ' list line goes right before '0LOSS'.
            c = strcontent.IndexOf("0LOSS")
            strcontent = strcontent.Insert(c, "0INITCON" & vbCrLf)
        End If
    End Sub
    '------------------------------------------------------------------
    Sub process_pitch_srunaway(ByRef strcontent As String, ByVal strvalue As String)
        ' Sets PFAIL to 'R,M,M', RECOV to '-1, 0, 0' and FAILRATE to strvalue, editing those three
        ' lines when a PITCHFAIL section exists and otherwise inserting a full section before
        ' 'MSTART SLOAD' with a '0PITCHFAIL' line before '0RCON'.
        Dim a As Integer
        a = strcontent.IndexOf("MSTART PITCHFAIL")
        If a <> (-1) Then
            ' Runs before the RECOV and FAILRATE edits; a stays valid afterwards because it points
            ' at the header, which lies before PFAIL and does not move.
            process_replace_para(strcontent, "PFAIL", "R,M,M", strcontent.IndexOf("MSTART PITCHFAIL"))

            Dim loc_eff As Integer
            Dim b As Integer

            ' InStr gives the 1-based position of RECOV, so subtracting 1 yields its 0-based
            ' index; the whole line is rewritten because the value ' -1, 0, 0' has spaces, which
            ' process_replace_para would split.
            loc_eff = InStr(a, strcontent, "RECOV") - (1)
            b = InStr(loc_eff, strcontent, vbCrLf)
            ' b is the 1-based CR, so b - loc_eff - 1 characters run from the key up to the CR,
            ' which is kept. Example: RECOV at index 300 and CR at 1-based 318 remove 17
            ' characters, indexes 300 to 316.
            strcontent = strcontent.Remove(loc_eff, b - loc_eff - 1)
            strcontent = strcontent.Insert(loc_eff, "RECOV" & vbTab & " -1, 0, 0")

            ' Searched again from the header after the RECOV change, so the shifted text is
            ' accounted for; the first FAILRATE after the header is rewritten with strvalue.
            loc_eff = InStr(a, strcontent, "FAILRATE") - (1)
            b = InStr(loc_eff, strcontent, vbCrLf)
            strcontent = strcontent.Remove(loc_eff, b - loc_eff - 1)
            strcontent = strcontent.Insert(loc_eff, "FAILRATE" & vbTab & " " & strvalue)

        Else
            ' Insert new paragraph and add
            Dim b As Integer
            Dim pitchfail As String
            b = strcontent.IndexOf("MSTART SLOAD")
            ' A full section with the other fields at zero; strvalue goes into FAILRATE as given.
            pitchfail = "MSTART PITCHFAIL" & vbCrLf & _
                        "PFAIL" & vbTab & "R,M,M" & vbCrLf & _
                        "PTLOCK" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "PTANG" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FAILTIME" & vbTab & " 0" & vbCrLf & _
                        "RECOV" & vbTab & " -1, 0, 0" & vbCrLf & _
                        "FAILRATE" & vbTab & " " & strvalue & vbCrLf & _
                        "FAILTRQ" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FRICON" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(b, pitchfail)
            '''''''''''''''''''''' Insert 0PITCHFAIL line
            Dim c As Integer
            ' Added after the section, on the changed text; if '0RCON' is missing, IndexOf gives
            ' -1 and Insert throws.
            c = strcontent.IndexOf("0RCON")
            strcontent = strcontent.Insert(c, "0PITCHFAIL" & vbCrLf)
        End If
    End Sub
    '------------------------------------------------------------
    Sub process_pitch_cfine(ByRef strcontent As String, ByVal strvalue As String)
        ' Writes strvalue into the first escaped InitialValue tag after 'P_FaultPitchRunawayRate',
        ' with the same line splice as process_statemachinetime_others.
        Dim Loc As Integer
        Dim b, a As Integer
        ' The name is matched as a plain prefix, so a longer parameter name starting with this
        ' text would also match if it came first.
        Loc = strcontent.IndexOf("P_FaultPitchRunawayRate")

        If (Loc <> (-1)) Then
            a = InStr(Loc, strcontent, "&lt;InitialValue&gt;")
            b = InStr(a, strcontent, vbCrLf)
            strcontent = strcontent.Remove(a - 1, b - a)
            strcontent = strcontent.Insert(a - 1, "&lt;InitialValue&gt;" & strvalue & "&lt;/InitialValue&gt;")
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Sub process_genfail_model(ByRef strcontent As String)

        ' Resets the GENFAIL section to this fixed template: an old section is replaced from its
        ' header through the first MEND, or, if absent, the template goes before 'MSTART PCOEFF'
        ' with a blank line after it; no '0GENFAIL' line is added. The VOLTDISTTIME and
        ' VOLTDISTCHANGE lines hold five space-separated values each, the same count as the NVD
        ' line's 5.
        Dim new_content As String = "MSTART GENFAIL" & vbCrLf & _
                                    "GRIDLOSS" & vbTab & " 0" & vbCrLf & _
                                    "GENFAILTIME" & vbTab & " 0" & vbCrLf & _
                                    "SHORTCIRC" & vbTab & " 0" & vbCrLf & _
                                    "SCFAILTIME" & vbTab & " 0" & vbCrLf & _
                                    "GenFaultType" & vbTab & " 0" & vbCrLf & _
                                    "GENSCFILE" & vbTab & "''" & vbCrLf & _
                                    "AdjGenFault" & vbTab & " 0" & vbCrLf & _
                                    "GenFaultAngle" & vbTab & " 0" & vbCrLf & _
                                    "VOLTDIST" & vbTab & " -1" & vbCrLf & _
                                    "VOLTTIME" & vbTab & " 0" & vbCrLf & _
                                    "USELOOKUP" & vbTab & "-1" & vbCrLf & _
                                    "VOLTFILE" & vbTab & "''" & vbCrLf & _
                                    "NVD" & vbTab & " 5" & vbCrLf & vbCrLf & _
                                    "VOLTDISTTIME 0 .02 .625 2 30" & vbCrLf & _
                                    "VOLTDISTCHANGE 0 .8 .8 0 0" & vbCrLf & _
                                    "FREQDIST" & vbTab & " 0" & vbCrLf & _
                                    "FREQTIME" & vbTab & " 0" & vbCrLf & _
                                    "USELOOKUP_F" & vbTab & "-1" & vbCrLf & _
                                    "FREQFILE" & vbTab & "''" & vbCrLf & _
                                    "NFD" & vbTab & " 0" & vbCrLf & _
                                    "MEND"

        Dim Loc As Integer
        Dim B, A As Integer
        Loc = strcontent.IndexOf("MSTART GENFAIL")

        ' Loc decides between replace and insert; A repeats the search as a 1-based position for
        ' Mid.
        If (Loc <> (-1)) Then
            A = InStr(1, strcontent, "MSTART GENFAIL")
            ' B is one past the end of the first MEND after the header, so the cut text ends with
            ' MEND.
            B = InStr(A, strcontent, "MEND") + ("MEND").Length
            Dim mytext As String
            mytext = Mid(strcontent, A, (B - A))
            ' As in process_maxbrake, Replace swaps every occurrence of the old section text.
            strcontent = Replace(strcontent, mytext, new_content)
        Else

            A = InStr(1, strcontent, "MSTART PCOEFF")
            ' A is 1-based, so A - 1 is the PCOEFF header's 0-based index, and the new section
            ' ends up directly before it.
            strcontent = strcontent.Insert(A - 1, new_content & vbCrLf & vbCrLf)

            ' Insert new paragraph and add

        End If
    End Sub
    '--------------------------------------------------------------------------
    Sub process_genfail_model_in(ByRef strcontent As String)

        ' Writes a GENER header with GMODEL 2 and voltage lines. When a GENER section exists, only
        ' the part from 'MSTART GENER' through the first exact 'VARSLIP', tab, '0' is replaced, so
        ' any lines after VARSLIP and the section's MEND stay; otherwise the template is inserted
        ' before 'MSTART INITCON'.
        Dim new_content As String = "MSTART GENER" & vbCrLf & _
                                    "GMODEL" & vbTab & "2" & vbCrLf & _
                                    "NVD" & vbTab & " 5" & vbCrLf & _
                                    "VOLTDISTTIME 0 .02 .625 2 30" & vbCrLf & _
                                     "VOLTDISTCHANGE 0 .8 .8 0 0" & vbCrLf & _
                                    "VOLTTIME" & vbTab & " 0" & vbCrLf & _
                                    "VARSLIP" & vbTab & "0"
        Dim Loc As Integer
        Dim B, A As Integer
        Loc = strcontent.IndexOf("MSTART GENER")

        If (Loc <> (-1)) Then
            A = InStr(1, strcontent, "MSTART GENER")
            ' The end marker is the exact text VARSLIP, a tab and 0; with other spacing or another
            ' value InStr gives 0, B becomes 9 and Mid is given a negative length, which throws.
            B = InStr(A, strcontent, "VARSLIP" & vbTab & "0") + ("VARSLIP" & vbTab & "0").Length
            Dim mytext As String
            mytext = Mid(strcontent, A, (B - A))
            strcontent = Replace(strcontent, mytext, new_content)
        Else
            ' With no INITCON header, InStr gives 0 and Insert at -1 throws.
            A = InStr(1, strcontent, "MSTART INITCON")
            strcontent = strcontent.Insert(A - 1, new_content & vbCrLf & vbCrLf)
            ' Insert new paragraph and add
        End If
    End Sub
    '----------------Short circuit model ---------------------------------------------
    Sub process_shortcircuit_model(ByRef strcontent As String, ByVal excel_go As String)

        ' Replaces or adds the <IntegratorSettings> element with a fixed-step integrator whose
        ' time step is read from cell T4 of sheet 'DLC22d'; the other settings are fixed in the
        ' template. The Excel handling and culture switch match process_bladedamping2.
        Dim A As Integer

        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture

        ' en-US gives the time step a period as decimal separator when it is concatenated into the
        ' element.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        Dim oApp As Excel.Application = CreateObject("Excel.Application")
        Try
            oApp.Visible = False
            Dim oBook As Excel.Workbook = oApp.Workbooks.Open(excel_go)
            ' A workbook without this sheet makes the lookup throw; Finally still cleans up.
            Dim ows As Excel.Worksheet = oBook.Sheets("DLC22d")

            ' Cells(4, 20) is row 4, column 20, cell T4; the value is inserted as is, so an empty
            ' cell leaves <TimeStep> holding only a space.
            Dim time_step = ows.Cells(4, 20).Value

            ' The closing tag is written with one leading space, the same text the replace branch
            ' searches for, so a later call finds and replaces this output.
            Dim NREL_Integrator As String = "<IntegratorSettings>" & vbCrLf & _
                                           "<Integrator xsi:type=""FixedStepIntegrator"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""> " & vbCrLf & _
                                           "<Tolerance>0.005</Tolerance>" & vbCrLf & _
                                           "<Method>GeneralisedAlpha</Method>" & vbCrLf & _
                                           "<TimeStep> " & time_step & "</TimeStep>" & vbCrLf & _
                                           " <MaximumIterations>1</MaximumIterations>" & vbCrLf & _
                                           "<Beta>0.25</Beta>" & vbCrLf & _
                                           "<Gamma>0.5</Gamma>" & vbCrLf & _
                                           "<RoInf>0.8</RoInf>" & vbCrLf & _
                                           "</Integrator>" & vbCrLf & _
                                           " </IntegratorSettings>"


            A = strcontent.IndexOf("<IntegratorSettings>")

            If (A <> (-1)) Then
                Dim B, loc_b As Integer
                ' IndexOf only tests presence; InStr from 1 returns the same first match as a
                ' 1-based position for Mid.
                loc_b = InStr(1, strcontent, "<IntegratorSettings>")
                ' B lands one past the last character of the space-led closing tag, so Mid(loc_b,
                ' B - loc_b) spans the whole element; the old element must close with a space
                ' before '</IntegratorSettings>'.
                B = InStr(loc_b, strcontent, " </IntegratorSettings>") + (" </IntegratorSettings>").Length
                Dim mytext As String
                mytext = Mid(strcontent, loc_b, (B - loc_b))
                ' Replace changes every copy of that exact element text in the content.
                strcontent = Replace(strcontent, mytext, NREL_Integrator)
            Else

                Dim pos As Integer
                ' The anchor also starts with a space; pos - 1 turns InStr's 1-based result into
                ' Insert's 0-based index, and if the anchor is absent pos is 0 and Insert throws.
                pos = InStr(1, strcontent, " <FlexibilitySettings>")
                strcontent = strcontent.Insert(pos - 1, NREL_Integrator & vbCrLf & vbCrLf)

            End If
        Finally
            ' Same cleanup order as the damping routines, ending with the saved culture.
            oApp.DisplayAlerts = False
            oApp.Quit()

            System.Runtime.InteropServices.Marshal.ReleaseComObject(oApp)
            GC.Collect()

            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------------
    Sub process_pitch_spseizure(ByRef strcontent As String)
        ' Like process_pitch_srunaway with PFAIL 'T,M,M' and RECOV '0, 0, 0', but FAILRATE is left
        ' as it is in an existing section and set to '0, 0, 0' in a new one.
        Dim a As Integer
        a = strcontent.IndexOf("MSTART PITCHFAIL")
        If a <> (-1) Then
            ' The PFAIL search starts at the PITCHFAIL header, so only a PFAIL in or after that
            ' section is changed.
            process_replace_para(strcontent, "PFAIL", "T,M,M", strcontent.IndexOf("MSTART PITCHFAIL"))

            Dim loc_eff As Integer
            Dim b As Integer

            ' a, taken before process_replace_para ran, still marks the section header, which that
            ' call does not move.
            loc_eff = InStr(a, strcontent, "RECOV") - (1)
            b = InStr(loc_eff, strcontent, vbCrLf)
            strcontent = strcontent.Remove(loc_eff, b - loc_eff - 1)
            strcontent = strcontent.Insert(loc_eff, "RECOV" & vbTab & " 0, 0, 0")

        Else
            ' Insert new paragraph and add
            Dim b As Integer
            Dim pitchfail As String
            ' The new section, when needed, goes before 'MSTART SLOAD' and its list line before
            ' '0RCON', as in process_pitch_srunaway.
            b = strcontent.IndexOf("MSTART SLOAD")
            pitchfail = "MSTART PITCHFAIL" & vbCrLf & _
                        "PFAIL" & vbTab & "T,M,M" & vbCrLf & _
                        "PTLOCK" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "PTANG" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FAILTIME" & vbTab & " 0" & vbCrLf & _
                        "RECOV" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FAILRATE" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FAILTRQ" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FRICON" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(b, pitchfail)
            '''''''''''''''''''''' Insert 0PITCHFAIL line
            Dim c As Integer
            c = strcontent.IndexOf("0RCON")
            strcontent = strcontent.Insert(c, "0PITCHFAIL" & vbCrLf)
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------------
    Sub process_supervisor_on(ByRef strcontent As String, ByVal strvalue As String)
        ' Writes strvalue into the first escaped InitialValue tag after the parameter name, with
        ' the same splice as process_statemachinetime_others.
        Dim Loc As Integer
        Dim b, a As Integer
        ' Unlike process_statemachinetime, the key has no trailing "&lt", so the first name that
        ' begins with this text is taken.
        Loc = strcontent.IndexOf("P_DisconStateMachineStartTime")

        If (Loc <> (-1)) Then
            a = InStr(Loc, strcontent, "&lt;InitialValue&gt;")
            b = InStr(a, strcontent, vbCrLf)
            strcontent = strcontent.Remove(a - 1, b - a)
            strcontent = strcontent.Insert(a - 1, "&lt;InitialValue&gt;" & strvalue & "&lt;/InitialValue&gt;")
        End If

    End Sub
    '--------------------------------------------------------------------------
    Sub process_n4_off(ByRef strcontent As String)
        ' Sets the first escaped InitialValue after 'P_MaxGeneratorSpeedForSwTrip' to 999 by
        ' replacing from the tag to the end of its line; nothing changes if the name is absent.
        Dim Loc As Integer
        Dim b, a As Integer
        ' The name is matched as plain text, so the first occurrence anywhere in the content is
        ' used.
        Loc = strcontent.IndexOf("P_MaxGeneratorSpeedForSwTrip")

        If (Loc <> (-1)) Then
            a = InStr(Loc, strcontent, "&lt;InitialValue&gt;")
            b = InStr(a, strcontent, vbCrLf)
            strcontent = strcontent.Remove(a - 1, b - a)
            strcontent = strcontent.Insert(a - 1, "&lt;InitialValue&gt;999&lt;/InitialValue&gt;")
        End If
    End Sub
    '----------------------------------------------------
    Sub process_n4_off_in(ByRef strcontent_in As String)
        ' Same edit as process_n4_off, applied to the text passed as strcontent_in.
        Dim Loc As Integer
        Dim b, a As Integer
        Loc = strcontent_in.IndexOf("P_MaxGeneratorSpeedForSwTrip")

        If (Loc <> (-1)) Then
            a = InStr(Loc, strcontent_in, "&lt;InitialValue&gt;")
            b = InStr(a, strcontent_in, vbCrLf)
            strcontent_in = strcontent_in.Remove(a - 1, b - a)
            strcontent_in = strcontent_in.Insert(a - 1, "&lt;InitialValue&gt;999&lt;/InitialValue&gt;")
        End If
    End Sub
    '-----------------------------------------------------
    Sub process_set_brake(ByRef strcontent As String, ByVal strkey As String, ByVal strvalue As String, ByVal position As Integer)
        ' Multiplies the number at the end of the key's line by strvalue instead of replacing it,
        ' using the same key search as process_replace_para.
        Dim a As Integer = InStr(position, strcontent, strkey)
        Dim b As Integer
        b = InStr(a, strcontent, vbCrLf)
        Dim c As Integer
        Dim d As Integer
        ' Same backward walk as process_replace_para, so c is the 0-based index of the first value
        ' character after the last tab or space.
        For d = b To a Step (-1)
            If Mid(strcontent, d - 1, 1) = vbTab Or Mid(strcontent, d - 1, 1) = " " Then
                c = d - 1
                Exit For
            End If
        Next
        ' Mid is 1-based, so starting at c it takes the separator before the value and the value
        ' itself, stopping before the CR. Example: 'BRKMAX', a tab and ' 2000' at index 0 give a =
        ' 1, b = 13, c = 8 and my_text ' 2000'; the leading space does not stop CSng.
        Dim my_text As String = Mid(strcontent, c, (b - c))
        ' Only the value is removed; the separator stays and the product is inserted right after
        ' it.
        strcontent = strcontent.Remove(c, b - c - 1)
        ' Both CSng conversions and the conversion of the product back to text follow the thread's
        ' current culture, which this routine does not switch; with strvalue '1.5' under en-US,
        ' 2000 becomes 3000 and '2000' is replaced by '3000'.
        strcontent = strcontent.Insert(c, CSng(strvalue) * CSng(my_text))
    End Sub
    '----------------------------------------------------------
    Sub process_pitch_seizure(ByRef strcontent As String, ByVal strvalue As String)
        'For Fault_3d
        Dim a As Integer
        ' Sets PFAIL to 'F,M,M' and the PTLOCK line to strvalue, editing an existing PITCHFAIL
        ' section or inserting a full one before 'MSTART SLOAD' with a '0PITCHFAIL' line before
        ' '0RCON'.
        a = strcontent.IndexOf("MSTART PITCHFAIL")
        If a <> (-1) Then
            process_replace_para(strcontent, "PFAIL", "F,M,M", strcontent.IndexOf("MSTART PITCHFAIL"))

            Dim loc_eff As Integer
            Dim b As Integer
            Dim c As Integer

            ' The header is found again after process_replace_para so the PTLOCK search starts
            ' from it; the first PTLOCK after the header is the one rewritten.
            c = strcontent.IndexOf("MSTART PITCHFAIL")
            loc_eff = InStr(c, strcontent, "PTLOCK") - (1)
            b = InStr(loc_eff, strcontent, vbCrLf)
            ' Same whole-line splice as the RECOV edit in process_pitch_srunaway; the whole line
            ' is rewritten because a PTLOCK value is a list with spaces.
            strcontent = strcontent.Remove(loc_eff, b - loc_eff - 1)
            strcontent = strcontent.Insert(loc_eff, "PTLOCK" & vbTab & " " & strvalue)
        Else
            ' Insert new paragraph and add
            Dim b As Integer
            Dim pitchfail As String
            b = strcontent.IndexOf("MSTART SLOAD")
            pitchfail = "MSTART PITCHFAIL" & vbCrLf & _
                        "PFAIL" & vbTab & "F,M,M" & vbCrLf & _
                        "PTLOCK" & vbTab & " " & strvalue & vbCrLf & _
                        "PTANG" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FAILTIME" & vbTab & " 0" & vbCrLf & _
                        "RECOV" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FAILRATE" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FAILTRQ" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "FRICON" & vbTab & " 0, 0, 0" & vbCrLf & _
                        "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(b, pitchfail)
            '''''''''''''''''''''' Insert 0PITCHFAIL line
            Dim c As Integer
            c = strcontent.IndexOf("0RCON")
            strcontent = strcontent.Insert(c, "0PITCHFAIL" & vbCrLf)
        End If

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------
    Sub process_startup_model(ByRef strcontent As String, ByVal start_rpm As String, ByVal start_pitch As String)

        ' Sets the START section to STARTMODEL 2 with the given speed and pitch and the other
        ' fields at zero, replacing an existing section through its first MEND or inserting it
        ' before 'MSTART DTRAIN' with a '0START' line before '0DTRAIN'.
        Dim newstart As String = "MSTART START" & vbCrLf & _
                                   "STARTMODEL" & vbTab & "2" & vbCrLf & _
                                   "STARTOMG" & vbTab & " " & start_rpm & vbCrLf & _
                                   "STARTPIT" & vbTab & " " & start_pitch & vbCrLf & _
                                   "SPITRT" & vbTab & " 0" & vbCrLf & _
                                   "OMGGEN" & vbTab & " 0" & vbCrLf & _
                                   "ENDPIT" & vbTab & " 0" & vbCrLf & _
                                   "MEND"

        Dim a As Integer
        a = strcontent.IndexOf("MSTART START")  ' Judge wherher the original start exists
        If (a <> (-1)) Then
            Dim B As Integer
            Dim loc_b As Integer
            loc_b = InStr(1, strcontent, "MSTART START")
            ' B is one past the end of the first MEND after the header, so Mid covers the whole
            ' old section.
            B = InStr(loc_b, strcontent, "MEND") + ("MEND").Length
            Dim mytext As String
            mytext = Mid(strcontent, loc_b, (B - loc_b))
            ' Replace swaps every copy of that old section text.
            strcontent = Replace(strcontent, mytext, newstart)
        Else
            Dim loc_dtrain As Integer
            loc_dtrain = InStr(1, strcontent, "MSTART DTRAIN")
            ' process_nstop_model uses the same anchor, so sections added by both end up in call
            ' order, each right before DTRAIN. Example: calling this first and process_nstop_model
            ' second gives START, NSTOP, DTRAIN.
            strcontent = strcontent.Insert(loc_dtrain - 1, newstart & vbCrLf & vbCrLf)

            Dim c As Integer
            ' c is 1-based, so c - 1 puts '0START' right before '0DTRAIN', searched on the text
            ' after the section insert.
            c = InStr(1, strcontent, "0DTRAIN")
            strcontent = strcontent.Insert(c - 1, "0START" & vbCrLf)
        End If

    End Sub
    '-------------------------------------------------------------
    Sub process_nstop_model(ByRef strcontent As String)
        ' Sets the NSTOP section to NSTOPMODEL 2 with zero fields, with the same replace-or-insert
        ' pattern and anchors as process_startup_model and a '0NSTOP' line before '0DTRAIN'.
        Dim newstop As String = "MSTART NSTOP" & vbCrLf & _
                                    "NSTOPMODEL" & vbTab & "2" & vbCrLf & _
                                    "PITRAT" & vbTab & " 0" & vbCrLf & _
                                    "PITMAX" & vbTab & " 0" & vbCrLf & _
                                    "BRKTRP" & vbTab & " 0" & vbCrLf & _
                                    "MEND"

        Dim Loc As Integer
        Loc = strcontent.IndexOf("MSTART NSTOP")
        Dim a As Integer
        If (Loc <> (-1)) Then
            a = InStr(1, strcontent, "MSTART NSTOP")
            Dim b As Integer
            b = InStr(a, strcontent, "MEND") + ("MEND").Length
            Dim c As String
            c = Mid(strcontent, a, (b - a))
            strcontent = Replace(strcontent, c, newstop)
        Else
            ' Inserted before 'MSTART DTRAIN'; a missing DTRAIN header gives 0 here and Insert at
            ' -1 throws.
            a = InStr(1, strcontent, "MSTART DTRAIN")
            strcontent = strcontent.Insert(a - 1, newstop & vbCrLf & vbCrLf)

            Dim b As Integer
            ' Searched after the section insert, so the index reflects the added text.
            b = InStr(1, strcontent, "0DTRAIN")
            strcontent = strcontent.Insert(b - 1, "0NSTOP" & vbCrLf)

        End If

    End Sub
    '--------------------------------------------------------------
    Sub process_current_model(ByRef strcontent As String)

        ' Sets the CURRENT section to this template, with ICURRW, ICURRS and ICURRN at 0,
        ' ICURRNDIR at 1 and the other values at zero, replacing it through the first MEND or
        ' inserting it before 'MSTART DISCON' with a '0CURRENT' line before '0WINDSEL'.
        Dim newcurrent As String = "MSTART CURRENT" & vbCrLf & _
                             "ICURRW" & vbTab & "0" & vbCrLf & _
                             "NSVEL" & vbTab & " 0" & vbCrLf & _
                             "NSDEPTH" & vbTab & " 0" & vbCrLf & _
                             "MUCW" & vbTab & " 0" & vbCrLf & _
                             "ICURRS" & vbTab & "0" & vbCrLf & _
                             "US0Z0" & vbTab & " 0" & vbCrLf & _
                             "MUCS" & vbTab & " 0" & vbCrLf & _
                             "ICURRN" & vbTab & "0" & vbCrLf & _
                             "ICURRNDIR" & vbTab & " 1" & vbCrLf & _
                             "NSCURRN" & vbTab & " 0" & vbCrLf & _
                             "SLOPE" & vbTab & " 0" & vbCrLf & _
                             "DB" & vbTab & " 0" & vbCrLf & _
                             "TB" & vbTab & " 0" & vbCrLf & _
                             "MUCN" & vbTab & " 0" & vbCrLf & _
                             "MEND"
        Dim Loc As Integer
        Loc = strcontent.IndexOf("MSTART CURRENT")
        Dim a As Integer
        If (Loc <> (-1)) Then
            a = InStr(1, strcontent, "MSTART CURRENT")
            Dim b As Integer
            b = InStr(a, strcontent, "MEND") + ("MEND").Length
            Dim c As String
            c = Mid(strcontent, a, (b - a))
            strcontent = Replace(strcontent, c, newcurrent)
        Else
            ' The section anchor and the list anchor differ: the section goes before DISCON, but
            ' its list line goes before 0WINDSEL.
            a = InStr(1, strcontent, "MSTART DISCON")
            strcontent = strcontent.Insert(a - 1, newcurrent & vbCrLf & vbCrLf)

            Dim b As Integer
            ' Several routines add list lines before '0WINDSEL', so their order there follows the
            ' order of the calls.
            b = InStr(1, strcontent, "0WINDSEL")
            strcontent = strcontent.Insert(b - 1, "0CURRENT" & vbCrLf)

        End If

    End Sub
    '-----------------------------------------------------------------
    Sub process_current_model_in(ByRef strcontent As String)

        ' Same as process_current_model with a shorter template that has no ICURRNDIR, SLOPE, DB
        ' or TB lines.
        Dim newcurrent As String = "MSTART CURRENT" & vbCrLf & _
                                   "ICURRW" & vbTab & "0" & vbCrLf & _
                                   "NSVEL" & vbTab & " 0" & vbCrLf & _
                                   "NSDEPTH" & vbTab & " 0" & vbCrLf & _
                                   "MUCW" & vbTab & " 0" & vbCrLf & _
                                   "ICURRS" & vbTab & "0" & vbCrLf & _
                                   "US0Z0" & vbTab & " 0" & vbCrLf & _
                                   "MUCS" & vbTab & " 0" & vbCrLf & _
                                   "ICURRN" & vbTab & "0" & vbCrLf & _
                                   "NSCURRN" & vbTab & " 0" & vbCrLf & _
                                   "MUCN" & vbTab & " 0" & vbCrLf & _
                                   "MEND"
        Dim Loc As Integer
        Loc = strcontent.IndexOf("MSTART CURRENT")
        Dim a As Integer
        If (Loc <> (-1)) Then
            a = InStr(1, strcontent, "MSTART CURRENT")
            Dim b As Integer
            b = InStr(a, strcontent, "MEND") + ("MEND").Length
            Dim c As String
            c = Mid(strcontent, a, (b - a))
            strcontent = Replace(strcontent, c, newcurrent)
        Else
            ' A missing section goes before 'MSTART ESTOP', and no list line is added.
            a = InStr(1, strcontent, "MSTART ESTOP")
            strcontent = strcontent.Insert(a - 1, newcurrent & vbCrLf & vbCrLf)
        End If

    End Sub


    ''' <summary>
    ''' Sets the TIDES section to CONSTTIDE 1 and TIDE 0, replacing it or inserting it before
    ''' 'MSTART WINDSEL' with a '0TIDES' line before '0WINDSEL'.
    ''' </summary>
    Sub process_tide_model(ByRef strcontent As String)
        ' CONSTTIDE comes before TIDE; process_tide_update depends on this order to skip the
        ' 'TIDE' inside 'CONSTTIDE'.
        Dim newtide As String = "MSTART TIDES" & vbCrLf & _
                               "CONSTTIDE" & vbTab & "1" & vbCrLf & _
                               "TIDE" & vbTab & " 0" & vbCrLf & _
                               "MEND"

        Dim Loc As Integer
        Loc = strcontent.IndexOf("MSTART TIDES")
        Dim a As Integer
        If (Loc <> (-1)) Then
            a = InStr(1, strcontent, "MSTART TIDES")
            Dim b As Integer
            b = InStr(a, strcontent, "MEND") + ("MEND").Length
            Dim c As String
            c = Mid(strcontent, a, (b - a))
            strcontent = Replace(strcontent, c, newtide)
        Else
            a = InStr(1, strcontent, "MSTART WINDSEL")
            strcontent = strcontent.Insert(a - 1, newtide & vbCrLf & vbCrLf)

            Dim b As Integer
            ' If process_current_model has already added '0CURRENT' before '0WINDSEL', this line
            ' goes between them, giving 0CURRENT, 0TIDES, 0WINDSEL.
            b = InStr(1, strcontent, "0WINDSEL")
            strcontent = strcontent.Insert(b - 1, "0TIDES" & vbCrLf)

        End If
    End Sub

    ''' <summary>
    ''' Same as process_tide_model, but the template has only the TIDE line and no list line is
    ''' added.
    ''' </summary>
    Sub process_tide_model_in(ByRef strcontent As String)
        Dim newtide As String = "MSTART TIDES" & vbCrLf & _
                               "TIDE" & vbTab & " 0" & vbCrLf & _
                               "MEND"


        Dim Loc As Integer
        Loc = strcontent.IndexOf("MSTART TIDES")
        Dim a As Integer
        If (Loc <> (-1)) Then
            a = InStr(1, strcontent, "MSTART TIDES")
            Dim b As Integer
            b = InStr(a, strcontent, "MEND") + ("MEND").Length
            Dim c As String
            c = Mid(strcontent, a, (b - a))
            strcontent = Replace(strcontent, c, newtide)
        Else
            a = InStr(1, strcontent, "MSTART WINDSEL")
            strcontent = strcontent.Insert(a - 1, newtide & vbCrLf & vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Writes a WAVE section: i_constrain 0 picks the plain template, any other value the one with
    ''' CONSTRAIN, TC, HC and TNW lines. An existing section is replaced through its first MEND; a
    ''' missing one goes before 'MSTART YAWFAIL' with a '0WAVE' line before '0WINDSEL'.
    ''' </summary>
    Sub process_wave_model(ByRef strcontent As String, ByVal i_constrain As Integer)

        Dim newwave As String = "MSTART WAVE" & vbCrLf & _
                                   "WAVESPEC" & vbTab & "1" & vbCrLf & _
                                   "TP" & vbTab & " 0" & vbCrLf & _
                                   "HS" & vbTab & " 0" & vbCrLf & _
                                   "GAMMA" & vbTab & " 0" & vbCrLf & _
                                   "MUW" & vbTab & " 0" & vbCrLf & _
                                   "NUSER" & vbTab & "0" & vbCrLf & _
                                   "FUSER" & vbCrLf & _
                                   "SUSER" & vbCrLf & _
                                   "IDUM" & vbTab & "0" & vbCrLf & _
                                   "IDIFF" & vbTab & "1" & vbCrLf & _
                                   "MFDIA" & vbTab & " 0" & vbCrLf & _
                                   "FCUT" & vbTab & " 0" & vbCrLf & _
                                   "TX" & vbTab & " 0" & vbCrLf & _
                                   "HX" & vbTab & " 0" & vbCrLf & _
                                   "MEND"


        Dim newwave_con As String = "MSTART WAVE" & vbCrLf & _
                                   "WAVESPEC" & vbTab & "1" & vbCrLf & _
                                   "TP" & vbTab & " 0" & vbCrLf & _
                                   "HS" & vbTab & " 0" & vbCrLf & _
                                   "GAMMA" & vbTab & " 0" & vbCrLf & _
                                   "MUW" & vbTab & " 0" & vbCrLf & _
                                   "NUSER" & vbTab & "0" & vbCrLf & _
                                   "FUSER" & vbCrLf & _
                                   "SUSER" & vbCrLf & _
                                   "CONSTRAIN" & vbTab & "2" & vbCrLf & _
                                   "TC" & vbTab & " 0" & vbCrLf & _
                                   "HC" & vbTab & " 0" & vbCrLf & _
                                   "TNW" & vbTab & "0" & vbCrLf & _
                                   "IDUM" & vbTab & " 0" & vbCrLf & _
                                   "IDIFF" & vbTab & " 1" & vbCrLf & _
                                   "MFDIA" & vbTab & " 0" & vbCrLf & _
                                   "FCUT" & vbTab & " 0" & vbCrLf & _
                                   "TX" & vbTab & " 0" & vbCrLf & _
                                   "HX" & vbTab & " 0" & vbCrLf & _
                                   "MEND"

        Dim a As Integer
        a = strcontent.IndexOf("MSTART WAVE")

        Dim new_content As String
        ' The template is chosen before the branch, so the replace and the insert write the same
        ' text.
        If (i_constrain = 0) Then
            new_content = newwave
        Else
            new_content = newwave_con
        End If

        If (a <> (-1)) Then
            Dim b, c As Integer
            Dim d As String
            b = InStr(1, strcontent, "MSTART WAVE")

            ' c is one past the first MEND after the header; the cut includes MEND, which the
            ' template supplies again.
            c = InStr(b, strcontent, "MEND") + ("MEND").Length
            d = Mid(strcontent, b, (c - b))

            ' Replace changes every copy of the old section text.
            strcontent = Replace(strcontent, d, new_content)
        Else
            Dim b As Integer

            ' The insert needs a YAWFAIL header in the text; without one InStr gives 0 and Insert
            ' at -1 throws, so when the file lacks it, process_YawRunaway, which adds that
            ' section, has to run first.
            b = InStr(1, strcontent, "MSTART YAWFAIL")
            strcontent = strcontent.Insert(b - 1, new_content & vbCrLf & vbCrLf)

            Dim c As Integer
            ' '0WAVE' also goes before '0WINDSEL', so with 0CURRENT and 0TIDES added too, the call
            ' order fixes their order in front of 0WINDSEL.
            c = InStr(1, strcontent, "0WINDSEL")
            strcontent = strcontent.Insert(c - 1, "0WAVE" & vbCrLf)

        End If
    End Sub

    ''' <summary>
    ''' Like process_wave_model with templates that drop MFDIA and FCUT, the constrained one adding
    ''' NONLINCONSTRAINED and CONSTRAINTS lines; a missing section goes before 'MSTART IDLING' and
    ''' no list line is added.
    ''' </summary>
    Sub process_wave_model_in(ByRef strcontent As String, ByVal i_constrain As Integer)

        Dim newwave_in As String = "MSTART WAVE" & vbCrLf & _
                           "WAVESPEC" & vbTab & "1" & vbCrLf & _
                           "TP" & vbTab & " 0" & vbCrLf & _
                           "HS" & vbTab & " 0" & vbCrLf & _
                           "GAMMA" & vbTab & " 0" & vbCrLf & _
                           "MUW" & vbTab & " 0" & vbCrLf & _
                           "NUSER" & vbTab & "0" & vbCrLf & _
                           "FUSER" & vbCrLf & _
                           "SUSER" & vbCrLf & _
                           "IDUM" & vbTab & "0" & vbCrLf & _
                           "IDIFF" & vbTab & "1" & vbCrLf & _
                           "TX" & vbTab & " 0" & vbCrLf & _
                           "HX" & vbTab & " 0" & vbCrLf & _
                           "MEND"


        Dim newwave_con_in As String = "MSTART WAVE" & vbCrLf & _
                                        "WAVESPEC" & vbTab & "1" & vbCrLf & _
                                        "TP" & vbTab & " 0" & vbCrLf & _
                                        "HS" & vbTab & " 0" & vbCrLf & _
                                        "GAMMA" & vbTab & " 0" & vbCrLf & _
                                        "MUW" & vbTab & " 0" & vbCrLf & _
                                        "NUSER" & vbTab & "0" & vbCrLf & _
                                        "FUSER" & vbCrLf & _
                                        "SUSER" & vbCrLf & _
                                        "CONSTRAIN" & vbTab & "2" & vbCrLf & _
                                        "TC" & vbTab & " 0" & vbCrLf & _
                                        "HC" & vbTab & " 0" & vbCrLf & _
                                        "NONLINCONSTRAINED" & vbTab & "1" & vbCrLf & _
                                        "CONSTRAINTS" & vbTab & "3" & vbCrLf & _
                                        "TNW" & vbTab & " 0" & vbCrLf & _
                                        "IDUM" & vbTab & "0" & vbCrLf & _
                                        "IDIFF" & vbTab & "1" & vbCrLf & _
                                        "TX" & vbTab & " 0" & vbCrLf & _
                                        "HX" & vbTab & " 0" & vbCrLf & _
                                        "MEND"

        Dim a As Integer
        a = strcontent.IndexOf("MSTART WAVE")

        Dim new_content As String
        ' As in process_wave_model, 0 selects the plain template and any other value the
        ' constrained one.
        If (i_constrain = 0) Then
            new_content = newwave_in
        Else
            new_content = newwave_con_in
        End If

        If (a <> (-1)) Then
            Dim b, c As Integer
            Dim d As String

            b = InStr(1, strcontent, "MSTART WAVE")

            c = InStr(b, strcontent, "MEND") + ("MEND").Length
            d = Mid(strcontent, b, (c - b))

            strcontent = Replace(strcontent, d, new_content)

        Else
            Dim b As Integer

            ' Without 'MSTART IDLING', InStr gives 0 and Insert at -1 throws.
            b = InStr(1, strcontent, "MSTART IDLING")
            strcontent = strcontent.Insert(b - 1, new_content & vbCrLf & vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the value of strkey inside the TIDES section, skipping the first match of strkey
    ''' after the header. Example: for key 'TIDE' with the process_tide_model template, the first
    ''' match after the header is inside 'CONSTTIDE', so the search resumes after it and the 0 on
    ''' the TIDE line is replaced.
    ''' </summary>
    Sub process_tide_update(ByRef strcontent As String, ByVal strkey As String, ByVal strvalue As String)
        Dim position As Integer
        ' InStr plus the header length is the 1-based position just after 'MSTART TIDES', so the
        ' header's own 'TIDES' is never matched.
        position = InStr(1, strcontent, "MSTART TIDES") + ("MSTART TIDES").Length
        ' This moves past the first match, so process_replace_para works on the second one; the
        ' key must occur at least twice after the header, as 'TIDE' does with the template of
        ' process_tide_model.
        position = InStr(position, strcontent, strkey) + strkey.Length
        process_replace_para(strcontent, strkey, strvalue, position)
    End Sub

    ''' <summary>
    ''' Only skips the header, so the first match of strkey after it is replaced; the template of
    ''' process_tide_model_in has no CONSTTIDE line, so 'TIDE' there is found on the TIDE line
    ''' itself.
    ''' </summary>
    Sub process_tide_update_in(ByRef strcontent As String, ByVal strkey As String, ByVal strvalue As String)
        Dim position As Integer
        ' The 1-based position just after the header text, passed as the start of the key search.
        position = InStr(1, strcontent, "MSTART TIDES") + ("MSTART TIDES").Length
        process_replace_para(strcontent, strkey, strvalue, position)
    End Sub

    '----------------------------------
    Sub process_azimuth_initial_in(ByRef strcontent As String, ByVal strvalue As String)
        ' Same as process_azimuth_initial, except that a new INITCON section has no AUTOIC line
        ' and no '0INITCON' line is added.
        Dim a As Integer
        a = strcontent.IndexOf("MSTART INITCON")
        If a <> (-1) Then
            process_replace_para(strcontent, "INAZI", strvalue, strcontent.IndexOf("MSTART INITCON"))
        Else
            ' Insert new paragraph and add
            Dim b As Integer
            Dim initcon As String
            b = strcontent.IndexOf("MSTART WINDSEL")
            ' INAZI is written as key, tab, space, value, so process_replace_para can later swap
            ' just the value.
            initcon = "MSTART INITCON" & vbCrLf & _
                                "INAZI" & vbTab & " " & strvalue & vbCrLf & _
                                "INIMD" & vbTab & " 0" & vbCrLf & _
                                "MEND" + vbCrLf + vbCrLf

            strcontent = strcontent.Insert(b, initcon)

        End If
    End Sub
    '==================================================
    Sub process_wind_model_in(ByRef StrTobeUpdated As String, ByVal Wind_type As String)
        ' Same cut and insert as process_wind_model: the first WMODEL through the next MEND is
        ' replaced by the template chosen by Wind_type.
        Dim model1 As String = "WMODEL" & vbTab & "1" & vbCrLf & _
                  "MEANHTTYPE" & vbTab & "1" & vbCrLf & _
                  "USPD" & vbTab & vbTab & "0" & vbCrLf & _
                  "REFHT" & vbTab & vbTab & "0" & vbCrLf & _
                  "WDIR" & vbTab & vbTab & "0" & vbCrLf & _
                  "FLINC" & vbTab & vbTab & "0" & vbCrLf & _
                  "MEND"

        Dim model2 As String = "WMODEL" & vbTab & "2" & vbCrLf & _
                         "MEANHTTYPE" & vbTab & "1" & vbCrLf & _
                         "NWSP" & vbTab & "3" & vbCrLf & _
                         "REFHT" & vbTab & vbTab & "0" & vbCrLf & _
                         "FLINC" & vbTab & vbTab & "0" & vbCrLf & _
                         "TIME" & vbTab & "0,0,0" & vbCrLf & _
                         "WSPEED" & vbTab & "0,0,0" & vbCrLf & _
                         "WDIREC" & vbTab & "0,0,0" & vbCrLf & _
                         "MEND"

        ' Template 3 here lacks the TURBHTTYPE, INTERPYZ and DIRRATE lines of the
        ' process_wind_model version.
        Dim model3 As String = "WMODEL" & vbTab & "3" & vbCrLf & _
                 "MEANHTTYPE" & vbTab & "1" & vbCrLf & _
                 "UBAR" & vbTab & vbTab & "0" & vbCrLf & _
                 "REFHT" & vbTab & vbTab & "0" & vbCrLf & _
                 "TI" & vbTab & vbTab & "0" & vbCrLf & _
                 "TI_V" & vbTab & vbTab & "0" & vbCrLf & _
                 "TI_W" & vbTab & vbTab & "0" & vbCrLf & _
                 "WDIR" & vbTab & vbTab & "0" & vbCrLf & _
                 "FLINC" & vbTab & vbTab & "0" & vbCrLf & _
                 "WINDF" & vbTab & "0" & vbCrLf & _
                 "CIRCWIND" & vbTab & vbTab & "1" & vbCrLf & _
                 "DIRAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRTYPE" & vbTab & "F" & vbCrLf & _
                 "GUSTPROPAGATION" & vbTab & "1" & vbCrLf & _
                 "MEND"

        ' Template 4 here stops after the VWS group, without the VDC lines.
        Dim model4 As String = "WMODEL" & vbTab & "4" & vbCrLf & _
                 "MEANHTTYPE" & vbTab & "1" & vbCrLf & _
                 "FLINC" & vbTab & vbTab & "0" & vbCrLf & _
                 "REFHT" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSSTRT" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "WSTYPE" & vbTab & "F" & vbCrLf & _
                 "DIRSTRT" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "DIRTYPE" & vbTab & "F" & vbCrLf & _
                 "HWSSTRT" & vbTab & vbTab & "0" & vbCrLf & _
                 "HWSAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "HWSSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "HWSTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "HWSTYPE" & vbTab & "F" & vbCrLf & _
                 "VWSSTRT" & vbTab & vbTab & "0" & vbCrLf & _
                 "VWSAMP" & vbTab & vbTab & "0" & vbCrLf & _
                 "VWSSTIME" & vbTab & vbTab & "0" & vbCrLf & _
                 "VWSTIMEP" & vbTab & vbTab & "0" & vbCrLf & _
                 "VWSTYPE" & vbTab & "F" & vbCrLf & _
                 "MEND"
        '---Wind model -----------------------

        Dim strcontent As String = StrTobeUpdated
        Dim strbegin As String = "WMODEL"
        Dim strend As String = "MEND"
        Dim a As Integer = strcontent.IndexOf(strbegin)
        ' As in process_wind_model, only the first WMODEL and the MEND after it are cut, and a
        ' Wind_type outside 1 to 4 leaves the input unchanged.
        Dim b As Integer = strcontent.IndexOf(strend, a) + strend.Length
        Dim d As String = strcontent.Remove(a, b - a)
        '1---
        If (Wind_type = 1) Then
            StrTobeUpdated = d.Insert(a, model1)
        End If
        '2---
        If (Wind_type = 2) Then
            StrTobeUpdated = d.Insert(a, model2)
        End If
        '3--
        If (Wind_type = 3) Then
            StrTobeUpdated = d.Insert(a, model3)
        End If
        '4--
        If (Wind_type = 4) Then
            StrTobeUpdated = d.Insert(a, model4)
        End If

    End Sub
    '--------------------------------------------------------------------------------------------------------------
    Sub process_startup_model_in(ByRef strcontent As String, ByVal start_rpm As String, ByVal start_pitch As String)

        ' Writes a START section with STARTMODEL 2, STARTOMG and STARTPIT only, replacing an
        ' existing one through its first MEND or inserting it before 'MSTART DTRAIN' without a
        ' list line.
        Dim newstart As String = "MSTART START" & vbCrLf & _
                                   "STARTMODEL" & vbTab & "2" & vbCrLf & _
                                   "STARTOMG" & vbTab & " " & start_rpm & vbCrLf & _
                                   "STARTPIT" & vbTab & " " & start_pitch & vbCrLf & _
                                   "MEND"

        Dim a As Integer
        a = strcontent.IndexOf("MSTART START")
        If (a <> (-1)) Then
            Dim b, c As Integer
            Dim d As String
            b = InStr(1, strcontent, "MSTART START")
            c = InStr(b, strcontent, "MEND") + ("MEND").Length
            d = Mid(strcontent, b, (c - b))
            strcontent = Replace(strcontent, d, newstart)
        Else
            Dim b As Integer
            ' b is 1-based, so b - 1 places the section directly before the DTRAIN header.
            b = InStr(1, strcontent, "MSTART DTRAIN")
            strcontent = strcontent.Insert(b - 1, newstart & vbCrLf & vbCrLf)
        End If

    End Sub
    '----------------------------------------------------------------------
    Sub process_nstop_model_in(ByRef strcontent As String)
        ' Sets NSTOP to NSTOPMODEL 2 alone, replacing an existing section through its first MEND.
        Dim newstop As String = "MSTART NSTOP" & vbCrLf & _
                                    "NSTOPMODEL" & vbTab & "2" & vbCrLf & _
                                    "MEND"

        Dim Loc As Integer
        Loc = strcontent.IndexOf("MSTART NSTOP")
        Dim a As Integer
        If (Loc <> (-1)) Then
            a = InStr(1, strcontent, "MSTART NSTOP")
            Dim b As Integer
            b = InStr(a, strcontent, "MEND") + ("MEND").Length
            Dim c As String
            c = Mid(strcontent, a, (b - a))
            strcontent = Replace(strcontent, c, newstop)
        Else
            ' A missing section goes before 'MSTART GENER', unlike process_nstop_model, which uses
            ' DTRAIN; no list line is added.
            a = InStr(1, strcontent, "MSTART GENER")
            strcontent = strcontent.Insert(a - 1, newstop & vbCrLf & vbCrLf)
        End If

    End Sub
    '-----------------------------------------------------------------------------------------------
    '====================================================
    Sub process_estop_in(ByRef strcontent As String, ByVal strvalue As String)
        ' Only when a SAFETYSYSTEM section exists, adds a 'TIMEVAL' line with strvalue before the
        ' first 'SCIRC' in the text and sets the first TIME line after 'VIBRAT' to 'TIME  1'. Both
        ' searches cover the whole text, not just that section, and nothing checks for an existing
        ' TIMEVAL line, so repeated calls add more.
        Dim Loc As Integer
        Loc = strcontent.IndexOf("MSTART SAFETYSYSTEM")
        Dim B As Integer
        If (Loc <> (-1)) Then
            Dim C As Integer
            ' The new line goes right before SCIRC, which then starts the line after it.
            C = strcontent.IndexOf("SCIRC")
            strcontent = strcontent.Insert(C, "TIMEVAL" & vbTab & vbTab & strvalue & vbCrLf)

            Dim D As Integer
            D = strcontent.IndexOf("VIBRAT")

            Dim A1 As Integer
            ' D is a 0-based index used as a 1-based start, one character early; the first 'TIME'
            ' at or after VIBRAT is taken, whether it starts a line or sits inside a longer word.
            A1 = InStr(D, strcontent, "TIME")
            B = InStr(A1, strcontent, vbCrLf)

            ' my_text runs from TIME up to, not including, the CR. Example: 'TIME', a tab and ' 0'
            ' become 'TIME  1'.
            Dim my_text As String = Mid(strcontent, A1, (B - A1))

            ' Replace changes every occurrence of that line text in the whole content, not only
            ' the one after VIBRAT.
            strcontent = Replace(strcontent, my_text, "TIME  1")

        End If
    End Sub
    '---------------------------------------------------------

    Sub process_pitch_seizure_in(ByRef strcontent As String, ByVal strvalue As String)
        ' Inside an RTOL section, sets PFAIL to 'F,M,M' and rewrites the first PTLOCK line after
        ' the RTOL header with strvalue; without an RTOL section nothing changes.
        Dim Loc As Integer
        Loc = strcontent.IndexOf("MSTART RTOL")
        If (Loc <> (-1)) Then
            ' PFAIL is searched from the RTOL header, so only a PFAIL at or after that header is
            ' changed.
            process_replace_para(strcontent, "PFAIL", "F,M,M", strcontent.IndexOf("MSTART RTOL"))

            Dim loc_eff As Integer
            Dim b As Integer
            Dim c As Integer

            c = strcontent.IndexOf("MSTART RTOL")
            ' The header is looked up again after the PFAIL edit; InStr minus 1 gives PTLOCK's
            ' 0-based index.
            loc_eff = InStr(c, strcontent, "PTLOCK") - (1)
            b = InStr(loc_eff, strcontent, vbCrLf)
            strcontent = strcontent.Remove(loc_eff, b - loc_eff - 1)
            strcontent = strcontent.Insert(loc_eff, "PTLOCK" & vbTab & " " & strvalue)
        End If
    End Sub
    '=============Overspeed fault in==================================
    Sub process_overspeed_in(ByRef strcontent As String, ByVal strvalue1 As String, ByVal strvalue2 As String)
        ' Adds 'FAULTTIME strvalue1' and 'FAULTVAL strvalue2' lines at the end of the DISCON
        ' section, just before its MEND, in that order. Example: with '10' and '1.2' the section
        ' ends FAULTTIME  10, FAULTVAL 1.2, MEND. Nothing checks for existing lines, so each call
        ' adds another pair.
        Dim a As Integer
        a = strcontent.IndexOf("MSTART DISCON")
        If (a <> (-1)) Then
            Dim fault_value As String
            fault_value = "FAULTVAL " & strvalue2 & vbCrLf
            Dim c As Integer
            c = strcontent.IndexOf("MSTART DISCON")
            Dim d As Integer
            ' d is the 0-based index of the first MEND after the DISCON header, so the value line
            ' lands at the start of MEND's line.
            d = InStr(c, strcontent, "MEND") - (1)
            strcontent = strcontent.Insert(d, fault_value)
            Dim dd As Integer
            ' Searched from the header again after the insert; the first FAULTVAL after the header
            ' is the new line unless the section already had one, and FAULTTIME goes right before
            ' it.
            dd = InStr(c, strcontent, "FAULTVAL") - (1)
            strcontent = strcontent.Insert(dd, "FAULTTIME  " & strvalue1 & vbCrLf)
        End If
    End Sub
    '--------------------------------------------------------------------------------------------------
    Sub process_pitch_srunaway_in(ByRef strcontent As String, ByVal strvalue As String)
        'For Fault_3B
        Dim Loc As Integer
        ' Inside an RTOL section, sets PFAIL to 'R,M,M', then adds a RECOV line and a FAILRATE
        ' line; both are added again on every call.
        Loc = strcontent.IndexOf("MSTART RTOL")
        If (Loc <> (-1)) Then
            process_replace_para(strcontent, "PFAIL", "R,M,M", strcontent.IndexOf("MSTART RTOL"))

            Dim recov As Integer
            ' The RECOV line goes before the first 'ATOLAZ' anywhere in the text.
            recov = strcontent.IndexOf("ATOLAZ")
            Dim c_con_recov As String
            c_con_recov = "RECOV" & vbTab & " Y,N,N" & vbCrLf
            strcontent = strcontent.Insert(recov, c_con_recov)

            Dim failrate As Integer
            ' recov now indexes the start of the new RECOV line; FAILRATE goes right before the
            ' first MEND after it, so it ends the section that holds ATOLAZ.
            failrate = InStr(recov, strcontent, "MEND") - (1)
            Dim fail_con As String
            fail_con = "FAILRATE" & vbTab & " " & strvalue & vbCrLf
            strcontent = strcontent.Insert(failrate, fail_con)
        End If
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------------------
    Sub process_pitch_spseizure_in(ByRef strcontent As String)
        'For Fault_3B
        Dim Loc As Integer
        ' Only sets PFAIL to 'T,M,M' inside an RTOL section; RECOV and FAILRATE are not touched.
        Loc = strcontent.IndexOf("MSTART RTOL")
        If (Loc <> (-1)) Then
            ' The search for PFAIL starts at the RTOL header's index.
            process_replace_para(strcontent, "PFAIL", "T,M,M", strcontent.IndexOf("MSTART RTOL"))
        End If
    End Sub
    '---------------------------------------------------------------------------------------------------------
    Sub process_SC_in(ByRef strcontent As String, ByVal strvalue1 As String, ByVal strvalue2 As String)
        ' For fault 3C
        Dim a As Integer
        ' Two independent edits: an 'SCFAILTIME' line with strvalue1 before the first MEND after
        ' 'MSTART RTOL', and, when a GENER section exists, a 'GENSCFILE' line with strvalue2
        ' before the first 'VARSLIP' in the text. Each runs only if its section header is found.
        a = strcontent.IndexOf("MSTART RTOL")
        If (a <> (-1)) Then
            Dim ft As Integer
            ft = InStr(a, strcontent, "MEND") - (1)
            Dim sctime As String
            sctime = "SCFAILTIME  " & strvalue1 & vbCrLf
            ' ft is the 0-based index of that MEND, so the line lands at the end of the RTOL
            ' section.
            strcontent = strcontent.Insert(ft, sctime)
        End If
        ' for gravity_sc
        a = strcontent.IndexOf("MSTART GENER")
        ' a is reused for the second header; this check does not depend on the first edit.
        If (a <> (-1)) Then
            Dim scfile As Integer
            ' VARSLIP is searched from the start of the text, not from the GENER header.
            scfile = strcontent.IndexOf("VARSLIP")
            Dim scfilepath As String
            scfilepath = "GENSCFILE" & vbTab & strvalue2 & vbCrLf
            strcontent = strcontent.Insert(scfile, scfilepath)
        End If
    End Sub
    ' For gravity_seismic-------------------------------------------------------------------------------------------

    Sub process_seismic_in(ByRef strcontent As String)
        ' For gravity_seismic-------------------------------------------------------------------------------------------
        Dim seismic_loc As Integer
        ' Adds a seismic section before 'MSTART TMASS' when none exists, like process_seismic but
        ' without the INUSE line and without a list line.
        seismic_loc = strcontent.IndexOf("MSTART SEISMIC")
        If seismic_loc = (-1) Then
            'Insert Seismic  ---------------
            Dim b As Integer
            Dim seismic As String
            b = strcontent.IndexOf("MSTART TMASS")
            ' Ends with MEND and a blank line so the TMASS header keeps its own line.
            seismic = "MSTART SEISMIC" & vbCrLf & "FNAME" & vbTab & "Path" & vbCrLf & "STTIME" & vbTab & " 0" & vbCrLf & "SDIR" & vbTab & " 0" & vbCrLf & "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(b, seismic)
        End If

    End Sub
    '-----------------------------------------------------------------------------------------------
    Sub process_YawRunaway_in(ByRef strcontent As String)
        ' Adds a YAWFAIL section with FAILTYPE 'R' before 'MSTART IDLING' and a YAWCON section
        ' with YMODEL 2 before 'MSTART LOSS', each only if missing; existing sections are left as
        ' they are and no list lines are added.
        Dim yawfail_loc As Integer
        yawfail_loc = strcontent.IndexOf("MSTART YAWFAIL")
        If yawfail_loc = (-1) Then
            Dim a_con As String
            Dim p As Integer
            p = strcontent.IndexOf("MSTART IDLING")
            ' FAILTIME here is separated from its value by two spaces rather than a tab.
            a_con = "MSTART YAWFAIL" & vbCrLf & "FAILTIME  0" & vbCrLf & "FAILTYPE" & vbTab & "R" & vbCrLf & "FAILRATE" & vbTab & " 0" & vbCrLf & "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(p, a_con)
        End If
        '=============For YAWCON
        Dim yawcon_loc As Integer
        ' Checked after the YAWFAIL step and independent of it.
        yawcon_loc = strcontent.IndexOf("MSTART YAWCON")
        If yawcon_loc = (-1) Then
            Dim para As String
            Dim b As Integer
            b = strcontent.IndexOf("MSTART LOSS")
            ' A shorter YAWCON than process_YawRunaway writes: only YMODEL, QCOUL and YRATE.
            para = "MSTART YAWCON" & vbCrLf & "YMODEL" & vbTab & "2" & vbCrLf & "QCOUL" & vbTab & " 0" & vbCrLf & "YRATE" & vbTab & " 0" & vbCrLf & "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(b, para)
        End If

    End Sub
    '==============yaw runaway fault2B  ===================================================================================================================
    Sub process_YawRunaway(ByRef strcontent As String)
        ' Insert YAWFAIL parameters
        Dim yawfail_loc As Integer
        ' Adds YAWFAIL (FAILTYPE 'N' and zeroed fields) and YAWCON (YMODEL 2 and zeroed fields)
        ' sections when missing, each with its list line; YAWFAIL is handled first because the
        ' '0YAWCON' line is placed relative to '0YAWFAIL'.
        yawfail_loc = strcontent.IndexOf("MSTART YAWFAIL")
        If yawfail_loc = (-1) Then
            Dim a_con As String
            Dim p As Integer
            ' The section goes before 'MSTART IDLING'; process_wave_model uses this YAWFAIL header
            ' as its own insert point.
            p = strcontent.IndexOf("MSTART IDLING")
            a_con = "MSTART YAWFAIL" & vbCrLf & "FAILTIME" & vbTab & " 0" & vbCrLf & "FAILTYPE" & vbTab & "N" & vbCrLf & "FAILRATE" & vbTab & "0" & vbCrLf _
                    & "USEENDSTOP" & vbTab & " 0" & vbCrLf & "ENDSTOP" & vbTab & " 0" & vbCrLf & "FAILTRQ" & vbTab & " 0" & vbCrLf & "FAILFRIC" & vbTab & " 0" & vbCrLf & _
                    "FAILSTIFF" & vbTab & " 0" & vbCrLf & "FAILDAMP" & vbTab & " 0" & vbCrLf & "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(p, a_con)
            ' Its "0YAWFAIL" line goes in front of "0LOSS".
            p = strcontent.IndexOf("0LOSS")
            strcontent = strcontent.Insert(p, "0YAWFAIL" & vbCrLf)
        End If
        '=============For YAWCON
        Dim yawcon_loc As Integer
        yawcon_loc = strcontent.IndexOf("MSTART YAWCON")
        If yawcon_loc = (-1) Then
            Dim para As String
            Dim b As Integer
            ' YAWCON goes before 'MSTART LOSS'; when both sections are added, the list reads
            ' 0YAWCON, 0YAWFAIL, 0LOSS.
            b = strcontent.IndexOf("MSTART LOSS")
            para = "MSTART YAWCON" & vbCrLf & _
                                "YMODEL" & vbTab & "2" & vbCrLf & _
                                "YAWTYPE" & vbTab & "0" & vbCrLf & _
                                "KYAW" & vbTab & " 0" & vbCrLf & _
                                "VOLUME" & vbTab & " 0" & vbCrLf & _
                                "PRESSURE" & vbTab & " 0" & vbCrLf & _
                                "PUMPRATE" & vbTab & " 0" & vbCrLf & _
                                "TRQRATE" & vbTab & " 0" & vbCrLf & _
                                "GAMMA" & vbTab & " 0" & vbCrLf & _
                                "CYAW" & vbTab & " 0" & vbCrLf & _
                                "VTOL" & vbTab & " 0" & vbCrLf & _
                                "QCOUL" & vbTab & " 0" & vbCrLf & _
                                "QSTICK" & vbTab & " 0" & vbCrLf & _
                                "DYAW2" & vbTab & " 0" & vbCrLf & _
                                "DYAW2DB" & vbTab & " 0" & vbCrLf & _
                                "YRATE" & vbTab & " 0" & vbCrLf & _
                                "MEND" + vbCrLf + vbCrLf
            strcontent = strcontent.Insert(b, para)
            ' Insert 0YAWCON line

            Dim p As Integer
            ' "0YAWCON" goes in front of "0YAWFAIL", which is in the file already or was added with
            ' the YAWFAIL block above.
            p = strcontent.IndexOf("0YAWFAIL")
            strcontent = strcontent.Insert(p, "0YAWCON" & vbCrLf)

        End If
    End Sub

End Module
