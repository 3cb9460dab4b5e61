' Turns one deal's fixed-width score table into a sorted, merged table of score differences and
' points, and can also write a statistics log. fParseScores builds the mapping between the
' header's column names and the standard score slots, or reuses it when the header is unchanged.
' It then cuts each data row into fields by the widths given in the header and passes each row's
' NS-minus-EW difference, points and multiplicity to fScoreFirst, which fills a column of the
' shared module array iArAllTe. After all rows it trims the spare trailing column, sorts iArAllTe,
' and calls fScoreMultiple and then fScoreTruncate. myOutLog must be called with 1 to open
' stat.log before 2, 3 or 4 write to it, and with 0 to close it.
Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.InteropServices.Marshal

Partial Module veltazo_bridgeCommon

    ''' <summary>
    ''' Parses one deal's score table into iArAllTe and, through fScoreTruncate, into ArRe and ArSc.
    ''' </summary>
    ''' <param name="datain">all the relevant part of one deal</param>
    ''' <param name="sScoreHeader">##[scoreTable "deal#C"; "#C"; .... .........</param>
    ''' <param name="iZeroBasedDealIndex">Zerobased deal#</param>
    Public Function fParseScores(ByRef sScoreHeader As String,
                                    ByRef dataIn As String,
                                    ByVal iZeroBasedDealIndex As Integer, ByRef bDbg As Boolean) As Boolean
        Dim ii As Integer
        Dim jj As Integer
        Dim kk As Integer
        Dim uu1 As Integer
        Dim uu2 As Integer
        Dim uu3 As Integer
        Dim iCol As Integer
        Dim iDec As Integer
        Dim iScoreMP As Integer
        Dim iScoreNS As Integer
        Dim iScoreEW As Integer
        Dim iScoreMP2 As Integer
        Dim sScoreDataIn As String
        Dim sScoreheader_found As String
        Dim tmp2 As String
        Dim sScoresHeader As String
        Dim sScoreData As String
        Dim tmps As String
        Dim tmp3 As String
        Dim sHeaderNames() As String
        Dim sRows() As String
        Dim sFields() As String
        Dim wrkmn(33) As Integer
        Dim wrkmx(33) As Integer
        Dim dbg As Boolean
        Dim bBrennaonStandardScorecardOK As Boolean = False
        Dim bPercent As Boolean
        ' Static, so the error message box appears at most once while the program runs; nothing
        ' here resets it.
        Static bIsError As Boolean
        dbg = bDbg
        ' Debug output is forced off here, whatever the caller passes in bDbg.
        dbg = False

        On Error GoTo errorhandling

        'use of parameters until full replaceed
        sScoresHeader = sScoreHeader
        sScoreData = dataIn
        System.Diagnostics.Debug.WriteLineIf(dbg, "header: " & sScoresHeader)
        System.Diagnostics.Debug.WriteLineIf(dbg, "data: " & sScoreData)


        'so it must be reset because it might be resized
        ReDim Preserve iArAllTe(3, 0) '(after last  part of session
        'nothing means true in case long deals
        If Len(dataIn) < 5 Then GoTo Myexit

        ' Reached only when dataIn has at least five characters; shorter data has already jumped
        ' to Myexit and returned True, after iArAllTe was cut back to its column 0. Only the error
        ' handler returns False.
        fParseScores = False
        veltazo_error.myRoutine = "myparsescore"


        sScoreDataIn = dataIn
        System.Diagnostics.Debug.WriteLineIf(dbg, "input score data" & vbCrLf & sScoreDataIn)


        'i don't like this stuff
        If InStr(sScoreHeader, "###""]") > 0 Then
            'alwayssameincasefolder
            System.Diagnostics.Debug.WriteLineIf(False, "repeated tag ### model")
        ElseIf sScoreHeader = sScoreHeaderMem Then
            'same
            System.Diagnostics.Debug.WriteLineIf(False, "repeated tag memory model")
        Else
            'not the same
            System.Diagnostics.Debug.WriteLineIf(False, "non repeated tag must make everything again")
            ' Remembering the header lets the next deal with identical header text skip this
            ' rebuild and reuse the SP_ mapping arrays; a header containing three hashes followed
            ' by a quote and a bracket is also treated as a repeat.
            sScoreHeaderMem = sScoreHeader
            '1. make sScoresHeader in standardformat and an array to map datain with

            sScoreheader_found = sScoreHeader
            ' Clears every slot from 0 to iMaxScoreTag: -1 means unmatched, width 0 means no
            ' column, and "-" marks a standard score with no value.
            For jj = 0 To iMaxScoreTag
                SP_IndexFromStandardToFound(jj) = -1
                SP_IndexFromFoundToStandard(jj) = -1
                SP_ScoreCharLength(jj) = 0
                SP_FoundScoreHeaders(jj) = ""
                SP_StandardScore(jj) = "-"
                wrkmn(jj) = 0
                wrkmx(jj) = 0
            Next
            'step1
            '2. delete bad characters

            jj = InStr(sScoreheader_found, "##")
            ' A leading ## is dropped so that only the bracketed tag text remains.
            If jj = 1 Then
                sScoreheader_found = Mid(sScoreheader_found, 3)
            End If
            sScoreheader_found = sScoreheader_found.Replace("[ScoreTable ", "")

            '2a remove repeated blanks
            Do While InStr(sScoreheader_found, "  ") > 0
                ' Runs of blanks are halved until none remain, so names are separated by single
                ' spaces; Trim also removes blanks at the edges.
                sScoreheader_found = sScoreheader_found.Replace("  ", " ")
                sScoreheader_found = sScoreheader_found.Trim
            Loop
            sScoreheader_found = sScoreheader_found.Replace("""", "")
            sScoreheader_found = sScoreheader_found.Replace("]", "")

            '3. now split record
            System.Diagnostics.Debug.WriteLineIf(False, sScoreheader_found)
            ' Each ;-separated entry describes one column, optionally with a width written after a
            ' backslash.
            sHeaderNames = sScoreheader_found.Split(";"c)
            For jj = 0 To sHeaderNames.GetUpperBound(0)
                ' For an entry "Name\6R", tmp2 is "6R" and Left drops its last character, so width
                ' 6 is stored at index jj + 1 and the name becomes "Name"; a non-numeric width
                ' raises an error that ends in errorhandling.
                kk = InStr(sHeaderNames(jj), "\", CompareMethod.Binary)
                If kk > 0 Then
                    tmp2 = Mid(sHeaderNames(jj), kk + 1)
                    uu2 = Len(tmp2)
                    SP_ScoreCharLength(1 + jj) = CInt(Left(tmp2, uu2 - 1))
                    sHeaderNames(jj) = Left(sHeaderNames(jj), kk - 1)
                End If
                ' Everything up to a - or + is dropped, so only the text after it is compared with
                ' the standard tags.
                kk = InStr(sHeaderNames(jj), "-", CompareMethod.Binary)
                If kk > 0 Then
                    sHeaderNames(jj) = Mid(sHeaderNames(jj), kk + 1)
                End If
                kk = InStr(sHeaderNames(jj), "+", CompareMethod.Binary)
                If kk > 0 Then
                    sHeaderNames(jj) = Mid(sHeaderNames(jj), kk + 1)
                End If
            Next
            ' Names are matched case-insensitively against standard tags 1 to iMaxScoreTag,
            ' filling both index maps; if two found columns match the same tag,
            ' SP_IndexFromStandardToFound keeps the later one.
            For kk = 0 To sHeaderNames.GetUpperBound(0)
                SP_FoundScoreHeaders(kk) = sHeaderNames(kk).Trim
                For jj = 1 To iMaxScoreTag
                    If UCase(SP_FoundScoreHeaders(kk).Trim) = UCase(SP_StandardScoreHeaderTag(jj).Trim) Then
                        SP_IndexFromStandardToFound(jj) = kk
                        SP_IndexFromFoundToStandard(kk) = jj
                    Else
                    End If
                Next
                ' An unknown name only triggers a warning; its column stays mapped to -1 and its
                ' field is ignored later.
                If SP_IndexFromFoundToStandard(kk) = -1 Then
                    MsgBox("Obviously we do have a new tag" & vbCrLf _
                            & "----------------------------------------" & vbCrLf _
                            & SP_FoundScoreHeaders(kk) & vbCrLf _
                            & "----------------------------------------" & vbCrLf _
                            & "that is not in the program, Add it " & vbCrLf _
                            & "and caompile again", MsgBoxStyle.Critical, "HandprintPBN")

                End If
            Next

            For uu1 = 1 To iMaxScoreTag
                System.Diagnostics.Debug.WriteLineIf(dbg, "SP_IndexFromStandardToFound: " _
                                                    & SP_IndexFromStandardToFound(uu1).ToString _
                                                    & "  SP_IndexFromFoundToStandard: " _
                                                    & SP_IndexFromFoundToStandard(uu1).ToString _
                                                    & "  " _
                                                    & uu1.ToString _
                                                    & "  " _
                                                    & SP_StandardScoreHeaderTag(uu1))
            Next
        End If
        'return only flag


        'Now parse data

        'COMMENT
        If sNoScores = sScoreDataIn Then GoTo commnt


        ' Data equal to sNoScores has already returned True, leaving iArAllTe at its reset size.
        System.Diagnostics.Debug.WriteLineIf(dbg, "we have new score data" & vbCrLf & sScoreDataIn)

        'data rows seperator
        sScoreDataIn = sScoreDataIn.Replace(vbCrLf, vbLf)

        'strip last lf
        kk = sScoreDataIn.Length
        'last row seperator
        If sScoreDataIn.Substring(kk - 1, 1) = vbLf Then
            ' A single trailing LF is removed so that the table does not end in an empty row.
            sScoreDataIn = sScoreDataIn.Substring(0, kk - 1)
        End If

        ' The two blanks are added to the last row only; every other row keeps its own length.
        sScoreDataIn = sScoreDataIn & "  "   'added later anway in skript
        sRows = sScoreDataIn.Split(vbLf)

        System.Diagnostics.Debug.WriteLineIf(dbg, "rows in score iZeroBasedDealIndex " & iZeroBasedDealIndex.ToString)
        For jj = 0 To sRows.GetUpperBound(0)
            System.Diagnostics.Debug.WriteLineIf(dbg, sRows(jj))
        Next

        ' Column ranges are rebuilt for every row because the clamping below shortens them to each
        ' row's length.
        For jj = 0 To sRows.GetUpperBound(0)
            uu2 = 1
            ReDim sFields(33)
            wrkmn(0) = 0
            ' Field kk spans wrkmn to wrkmx, counted from zero. With widths 3 and 4, field 0
            ' covers 0 to 2, and field 1 starts one separator later at 4 and ends at 7.
            wrkmx(0) = SP_ScoreCharLength(1) - 1
            sFields(0) = ""
            For kk = 1 To 32
                If SP_ScoreCharLength(1 + kk) <> 0 Then
                    wrkmn(kk) = 2 + wrkmx(kk - 1)
                    wrkmx(kk) = wrkmn(kk) - 1 + SP_ScoreCharLength(1 + kk)
                Else
                    ' A column with no width collapses onto a single position at the previous end,
                    ' which the cut below reads as an empty field.
                    wrkmn(kk) = wrkmx(kk - 1)
                    wrkmx(kk) = wrkmn(kk)
                End If
                sFields(kk) = ""
            Next
            dbg = False
            For kk = 0 To iMaxScoreTag
                System.Diagnostics.Debug.WriteLineIf(dbg, "score# " & kk.ToString & "<> begins at " & wrkmn(kk) & " ends " & wrkmx(kk))
            Next
            dbg = False
            sRows(jj) = sRows(jj).Replace("-", "¿")
            uu3 = sRows(jj).Length
            ' Each range is clamped to the row so that Substring never reads past the end; in a
            ' 10-character row, a range of 8 to 12 becomes 8 to 9.
            For kk = 0 To iMaxScoreTag
                If Not (wrkmx(kk) < uu3) Then
                    wrkmx(kk) = uu3 - 1
                End If
                If wrkmn(kk) > wrkmx(kk) Then wrkmn(kk) = wrkmx(kk)
            Next
            System.Diagnostics.Debug.WriteLineIf(False And jj = 0, "Split positions zerobound:" & vbCrLf & sScoreData)
            System.Diagnostics.Debug.WriteLineIf(False And jj = 0, "this is going to split1: " & vbCrLf & sRows(jj) & "<<--")
            dbg = False
            For kk = 0 To 32
                ' Only a range whose start differs from its end is cut, so a range reduced to one
                ' position, including a one-character column, yields an empty field.
                If Not (wrkmn(kk) = wrkmx(kk)) Then
                    sFields(kk) = sRows(jj).Substring(wrkmn(kk), 1 + wrkmx(kk) - wrkmn(kk))
                Else
                    sFields(kk) = ""
                End If
                System.Diagnostics.Debug.WriteLineIf(dbg, kk.ToString & "  " & sFields(kk))
            Next
            System.Diagnostics.Debug.WriteLineIf(dbg, "splitting ok  ")
            dbg = False
            uu3 = iNotCorrect
            ' Finds the last non-empty field; sFields is then shortened to end there, or to field
            ' 0 alone when every field is empty.
            For kk = 32 To 0 Step -1
                uu3 = kk
                If sFields(kk) <> "" Then
                    Exit For
                End If
            Next
            ReDim Preserve sFields(uu3)
            sScoreData = ""
            For iCol = 0 To sFields.GetUpperBound(0)
                ' Strings from row 1 of sXchange are turned back into their row 0 counterparts,
                ' then quotes and edge blanks are removed; sScoreData joins the results with <>
                ' for the error message.
                sFields(iCol) = sFields(iCol).Replace(sXchange(1, 0), sXchange(0, 0))
                sFields(iCol) = sFields(iCol).Replace(sXchange(1, 1), sXchange(0, 1))
                sFields(iCol) = sFields(iCol).Replace(sXchange(1, 2), sXchange(0, 2))
                sFields(iCol) = sFields(iCol).Replace("""", "")
                sFields(iCol) = sFields(iCol).Trim
                sScoreData = sScoreData & sFields(iCol) & "<>"
            Next
            System.Diagnostics.Debug.WriteLineIf(False And jj = 0, "splitted data: " & vbCrLf & sScoreData)
            tmps = "´Brenning and Standard ok"
            ' Multiplicity defaults to 1 for each row unless one of the columns maps to slot 17.
            SP_StandardScore(17) = CStr(1)
            ' SP_StandardScore is not cleared for each row, so a slot this row does not fill keeps
            ' the previous row's value, or the "-" set by the last header rebuild.
            For kk = 0 To sFields.GetUpperBound(0)
                If SP_IndexFromFoundToStandard(kk) > 0 Then
                    SP_StandardScore(SP_IndexFromFoundToStandard(kk)) = sFields(kk)
                End If
            Next
            ' The flag is local, so this slot dump runs once per call, on the first row.
            If Not bBrennaonStandardScorecardOK Then
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(1) & " 1  >" & SP_StandardScore(1) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(2) & " 2  >" & SP_StandardScore(2) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(3) & " 3  >" & SP_StandardScore(3) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(4) & " 4  >" & SP_StandardScore(4) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(5) & " 5  >" & SP_StandardScore(5) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(6) & " 6  >" & SP_StandardScore(6) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(7) & " 7  >" & SP_StandardScore(7) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(8) & " 8  >" & SP_StandardScore(8) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(9) & " 9  >" & SP_StandardScore(9) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(10) & " 10 >" & SP_StandardScore(10) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(11) & " 11 >" & SP_StandardScore(11) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(12) & " 12 >" & SP_StandardScore(12) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(13) & " 13 >" & SP_StandardScore(13) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(14) & " 14 >" & SP_StandardScore(14) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(15) & " 15 >" & SP_StandardScore(15) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(16) & " 16 >" & SP_StandardScore(16) & "<")
                System.Diagnostics.Debug.WriteLineIf(dbg, SP_StandardScoreHeaderTag(17) & " 17 >" & SP_StandardScore(17) & "<")
                bBrennaonStandardScorecardOK = True
            End If
            ' Slots 9 and 10 give the NS and EW scores. A value containing %, A, Bye or Pen counts
            ' as 0 and sets bPercent, while CShort raises an error for any other non-numeric text
            ' or a value outside -32768 to 32767.
            If SP_StandardScore(9) <> "-" Then
                If InStr(SP_StandardScore(9), "%", CompareMethod.Binary) = 0 And InStr(SP_StandardScore(9), "A", CompareMethod.Binary) = 0 And InStr(SP_StandardScore(9), "Bye", CompareMethod.Binary) = 0 And InStr(SP_StandardScore(9), "Pen", CompareMethod.Binary) = 0 Then
                    bPercent = False
                    iScoreNS = CShort(SP_StandardScore(9))
                Else
                    bPercent = True
                    iScoreNS = 0
                End If
            Else
                iScoreNS = 0
            End If
            ' bPercent is decided by slot 10 when it has a value; otherwise it keeps slot 9's
            ' result. It is not reset between rows.
            If SP_StandardScore(10) <> "-" Then
                If InStr(SP_StandardScore(10), "%", CompareMethod.Binary) = 0 And InStr(SP_StandardScore(10), "A", CompareMethod.Binary) = 0 And InStr(SP_StandardScore(10), "Bye", CompareMethod.Binary) = 0 And InStr(SP_StandardScore(10), "Pen", CompareMethod.Binary) = 0 Then
                    bPercent = False
                    iScoreEW = CShort(SP_StandardScore(10))
                Else
                    bPercent = True
                    iScoreEW = 0
                End If
            Else
                iScoreEW = 0
            End If
            ' The wrong decimal delimiter is swapped for the expected one in slots 11 to 14 and 24
            ' to 27 before CDbl and CInt read them.
            For iDec = 0 To 3
                SP_StandardScore(11 + iDec) = SP_StandardScore(11 + iDec).Replace(veltazo_realCommon.wroDelim, veltazo_realCommon.DecDeLim)
                SP_StandardScore(24 + iDec) = SP_StandardScore(24 + iDec).Replace(veltazo_realCommon.wroDelim, veltazo_realCommon.DecDeLim)
            Next
            If bIsIMP Then
                System.Diagnostics.Debug.WriteLineIf(dbg, "is imp")
                If SP_StandardScore(11) <> "-" Then
                    ' IMP values are multiplied by ten so that one decimal survives as an integer;
                    ' for example, 2.5 becomes 25.
                    SP_StandardScore(11) = CStr(10 * CDbl(SP_StandardScore(11)))
                    iScoreMP = CInt(SP_StandardScore(11))
                    iScoreMP2 = 0
                Else
                    iScoreMP = 0
                    iScoreMP2 = 0
                End If
            Else
                System.Diagnostics.Debug.WriteLineIf(dbg, "is pairs")
                ' For pairs scoring, slots 13 and 14 supply iScoreMP and iScoreMP2.
                If SP_StandardScore(13) <> "-" Then
                    iScoreMP = CInt(SP_StandardScore(13))
                Else
                    iScoreMP = 0
                End If
                If SP_StandardScore(14) <> "-" Then
                    iScoreMP2 = CInt(SP_StandardScore(14))
                Else
                    iScoreMP2 = 0
                End If
            End If
            ' Rows with a percent-type marker are left out of iArAllTe; every other row adds one
            ' column. For example, NS 420 with EW "-" gives a difference of 420.
            If Not bPercent Then
                veltazoMain.bOK = fScoreFirst(iScoreNS - iScoreEW, iScoreMP, CInt(SP_StandardScore(17)), False)
                ' Row jj is stored in iResults at row 1 + jj, in the column for deal iDealFacit.
                iResults(1 + jj, iDealFacit) = CInt(SP_StandardScore(17))
            End If
        Next
        ' fScoreFirst always leaves one unused column at the end; it is dropped unless it is the
        ' only column.
        If Not (iArAllTe.GetUpperBound(1) < 1) Then
            ReDim Preserve iArAllTe(3, UBound(iArAllTe, 2) - 1)
        End If
        dbg = False
        System.Diagnostics.Debug.WriteLineIf(dbg, "before sorting")
        For jj = 0 To iArAllTe.GetUpperBound(1)
            System.Diagnostics.Debug.WriteLineIf(dbg, iArAllTe(1, jj) & " " & iArAllTe(2, jj) & "  " & iArAllTe(3, jj) & "<<" & jj.ToString)
        Next
        dbg = False
        ' iArAllTe must be sorted here, on rows 1 and 2, before fScoreMultiple, which only merges
        ' equal differences in neighbouring columns.
        veltazo_realCommon.BubbleSort(iArAllTe, True, Nothing, Nothing, 1, 2)
        sScoresHeader = "is sorted"
        dbg = False
        System.Diagnostics.Debug.WriteLineIf(dbg, "after sorting")
        For jj = 0 To iArAllTe.GetUpperBound(1)
            System.Diagnostics.Debug.WriteLineIf(dbg, iArAllTe(1, jj) & " " & iArAllTe(2, jj) & "  " & iArAllTe(3, jj))
        Next
        dbg = False
        veltazoMain.bOK = fScoreMultiple(False)
        sScoresHeader = "is multiple " & veltazoMain.bOK.ToString
        dbg = False
        System.Diagnostics.Debug.WriteLineIf(dbg, "after multiple")
        For jj = 0 To iArAllTe.GetUpperBound(1)
            System.Diagnostics.Debug.WriteLineIf(dbg, iArAllTe(1, jj) & " " & iArAllTe(2, jj) & "  " & iArAllTe(3, jj))
        Next
        dbg = False
        ' fScoreTruncate runs last, on the merged table; its Boolean result is stored as an
        ' Integer in myOK.
        veltazo_realCommon.myOK = CInt(fScoreTruncate(False))
        sScoresHeader = "is truncate " & veltazo_realCommon.myOK.ToString
        ' This per-deal dump stays silent because dbg is False on every branch.
        If iZeroBasedDealIndex = 13 Or iZeroBasedDealIndex = 6 Or iZeroBasedDealIndex = 7 Then
            dbg = False
            System.Diagnostics.Debug.WriteLineIf(dbg, "after truncate")
            For jj = 0 To iArAllTe.GetUpperBound(1)
                System.Diagnostics.Debug.WriteLineIf(dbg, iArAllTe(1, jj) & " " & iArAllTe(2, jj) & "  " & iArAllTe(3, jj))
            Next
        Else
            dbg = False
        End If

' Both labels fall through to Return True, so every path that avoids an error reports success.
Myexit:
commnt:
        Return True


errorhandling:
        ' After the first error, later errors only return False, without a message.
        If bIsError = False Then
            MsgBox("error in fParseScores" & vbCrLf _
                   & "ii= " & ii.ToString _
                   & "  jj= " & jj.ToString _
                   & "   kk= " & kk.ToString _
                    & vbCrLf _
                    & "deal zerobased= " & iZeroBasedDealIndex.ToString _
                    & vbCrLf _
                    & sScoresHeader _
                    & vbCrLf _
                    & sScoreData _
                    & vbCrLf _
                    & tmps _
                    & vbCrLf _
                    & tmp3 _
                    & vbCrLf _
                    & Err.Description _
                    , MsgBoxStyle.Critical, "VELTAZO informs of error , this is shown only once")
            bIsError = True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Writes stat.log under myMenuPath according to do_what: 1 opens it, 2 starts a competition, 3
    ''' writes one deal line, 4 writes a separator, and 0 writes the total and closes the file. It
    ''' does nothing while chkPrintLog_myValue is 0 and returns 0 in every case.
    ''' </summary>
    Public Function myOutLog(ByRef do_what As Integer,
                         Optional ByVal fn As String = "") As Integer
        Dim stat As String
        Dim fNamex As String


        On Error GoTo 0

        If chkPrintLog_myValue = 0 Then
            myOutLog = 0
            Exit Function
        End If
        fNamex = myMenuPath & "\stat.log"
        fNamex = myDelDouble(fNamex)

        Select Case do_what
            Case Is = 0
                ' Errors while writing the total and closing are ignored, for example when the log
                ' was never opened.
                On Error Resume Next
                PrintLine(myHdlOutLog, "*********************************")
                On Error Resume Next
                PrintLine(myHdlOutLog, "Total number of competitions: " & CompetitionCount)
                On Error Resume Next
                FileClose(myHdlOutLog)
                On Error GoTo 0
            Case Is = 1
                ' The handle from FreeFile is kept in myHdlOutLog for all later calls, so call 1
                ' must come before 2, 3, 4 and 0.
                myHdlOutLog = FreeFile()
                'delete?
                If File.Exists(fNamex) Then
                    Kill(fNamex)
                End If

                FileOpen(myHdlOutLog, myMenuPath & "\stat.log", OpenMode.Output)
            Case Is = 2
                PrintLine(myHdlOutLog, fn)
                PrintLine(myHdlOutLog, " deal diff diff tota")
                PrintLine(myHdlOutLog, "   #  Resu Scor Resu")
                ' CompetitionCount counts the calls with 2 and is printed by the closing call with
                ' 0.
                CompetitionCount += 1
            Case Is = 3
                stat = ""
                ' Each value is right-aligned to three characters by padding and keeping the last
                ' three; 7 becomes "  7" and 1234 becomes "234".
                stat = stat & " " & Right("   " & iDealFacit, 3) & "  "
                stat = stat & " " & Right("   " & iResu, 3) & " "
                stat = stat & " " & Right("   " & iScor, 3) & " "
                stat = stat & " " & Right("   " & iSumSC(iDealFacit), 3)
                PrintLine(myHdlOutLog, stat)
            Case Is = 4
                PrintLine(myHdlOutLog, "********************")
        End Select
    End Function

    ''' <summary>
    ''' Stores one score-table row in the last column of iArAllTe: NS minus EW score, points, multiplicity.
    ''' </summary>
    Public Function fScoreFirst(ByRef iScoreDiff As Integer,
                                ByRef iPoints As Integer,
                                ByRef iMultiplicity As Integer,
                                ByVal bdbg As Boolean) As Boolean
        Dim uub As Integer
        Dim dbg As Boolean

        fScoreFirst = False
        dbg = bdbg

        ' The last column is always the free one: it is filled, then the array grows by one. After
        ' n calls on an array reset to one column, there are n filled columns plus a spare.
        uub = iArAllTe.GetUpperBound(1)
        If dbg Then Debug.Print("fscorefirst upper bound of 'iArAllTe' before: " & uub.ToString)

        iArAllTe(1, uub) = iScoreDiff
        iArAllTe(2, uub) = iPoints
        iArAllTe(3, uub) = iMultiplicity
        ' ReDim Preserve may only change the last dimension, which here is the column index.
        ReDim Preserve iArAllTe(3, uub + 1)
        Return True
    End Function


    ''' <summary>
    ''' Merges the columns of the sorted iArAllTe that share a score difference, drops the emptied
    ''' ones and sets each column's points from the counts.
    ''' </summary>
    Public Function fScoreMultiple(ByVal bdbg As Boolean) As Boolean
        Dim i As Integer
        Dim ii As Integer
        Dim iii As Integer
        Dim t(,) As String = New String(3, 0) {}
        Dim sum1(,) As Integer = New Integer(3, 0) {}
        Dim sum2(,) As Integer = New Integer(3, 0) {}
        Dim dbg As Boolean
        dbg = bdbg

        On Error GoTo errorhandling

        fScoreMultiple = False
        Dim bIsChanged As Boolean = False

        ' sum1 and sum2 are working copies sized to iArAllTe, with row 0 set to 0.
        ReDim sum1(3, iArAllTe.GetUpperBound(1))
        ReDim sum2(3, iArAllTe.GetUpperBound(1))

        For i = 0 To iArAllTe.GetUpperBound(1)
            sum1(0, i) = 0
            For ii = 1 To 3
                sum1(ii, i) = iArAllTe(ii, i)
            Next
        Next

        ' Walking from the right, a column whose difference equals its left neighbour's adds its
        ' multiplicity there and is zeroed, so each run of equal differences collects in its first
        ' column. For example, (420,1),(420,1),(-50,1) becomes (420,2),(0,0),(-50,1).
        For i = sum1.GetUpperBound(1) To 1 Step -1
            If sum1(1, i) = sum1(1, i - 1) Then
                sum1(3, i - 1) += sum1(3, i)
                sum1(1, i) = 0
                sum1(2, i) = 0
                sum1(3, i) = 0
            End If
        Next


        System.Diagnostics.Debug.WriteLineIf(dbg, "search for equal with upper bound " & sum1.GetUpperBound(1).ToString)

        For i = 0 To sum1.GetUpperBound(1)
            System.Diagnostics.Debug.WriteLineIf(dbg, sum1(1, i) & " " & sum1(2, i) & "  " & sum1(3, i))
        Next
        i = 0
        ' Only columns with non-zero multiplicity are kept, packed to the left in their original
        ' order.
        For ii = 0 To sum1.GetUpperBound(1)
            If sum1(3, ii) <> 0 Then
                sum2(1, i) = sum1(1, ii)
                sum2(2, i) = sum1(2, ii)
                sum2(3, i) = sum1(3, ii)
                i += 1
            End If
        Next

        ' i now holds the number of kept columns.
        ReDim Preserve sum2(3, i - 1)

        ii = 0
        iii = -1
        ' Points are rebuilt from the right: each column gets twice the total multiplicity of all
        ' columns to its right, plus its own multiplicity minus one. Counts 1, 2, 1 from left to
        ' right give points 6, 3, 0.
        For i = sum2.GetUpperBound(1) To 0 Step -1

            sum2(2, i) = ii + iii + sum2(3, i)
            ii = sum2(2, i)
            iii = sum2(3, i)

        Next
        ' iArAllTe is replaced by the packed table, with row 0 set to 0 and row 2 holding these
        ' points instead of the values passed to fScoreFirst.
        ReDim iArAllTe(3, sum2.GetUpperBound(1))
        For i = 0 To sum2.GetUpperBound(1)
            iArAllTe(0, i) = 0
            For ii = 1 To 3
                iArAllTe(ii, i) = sum2(ii, i)
            Next
        Next

        System.Diagnostics.Debug.WriteLineIf(dbg, "scored " & iArAllTe.GetUpperBound(1).ToString)
        For i = 0 To iArAllTe.GetUpperBound(1)
            System.Diagnostics.Debug.WriteLineIf(dbg, iArAllTe(0, i) & " " & iArAllTe(1, i) & " " & iArAllTe(2, i) & "  " & iArAllTe(3, i))
        Next

        Return True

errorhandling:
        ' After this message the function returns False.
        MsgBox("error in myscoremultiple" & Err.Description, MsgBoxStyle.Critical, "VELTAZO informs")

    End Function

End Module
