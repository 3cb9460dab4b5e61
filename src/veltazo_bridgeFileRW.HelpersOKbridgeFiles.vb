' Converts bridge deal text into the formats the rest of the module uses: hands are packed into a
' 52-character string, card ranks are sorted, score lines are rewritten as a space-separated row,
' and board counts are split into boundary lists. Results are left in module-level variables
' (MeadowCrd, mySplitD, M8ScoreRow, OKbArr, myOK) rather than returned, and the return values are
' only status codes. The two readers load the whole file named by myFileIn, so myFileIn must be
' set before they run. They fill OKbArr from index 1 upward and then pass the number of filled
' slots to rdOKbridge.
Partial Public Module veltazo_bridgeFileRW

    ''' <summary>
    ''' Walks MyCrdN with j from 0 to 3 and k from 3 down to 0, reading each string last character
    ''' first and writing one character per card to the next position of MeadowCrd. The code is the
    ''' rank index ('x'=0, '2'=1 … 'A'=13) plus 31 plus (3-k)*13. For example, 'A' at k=3 gives
    ''' Chr(44) and 'A' at k=0 gives Chr(83). The function always returns 1.
    ''' </summary>
    Public Function mkMeadowCrd() As Integer
        Dim i, j, k, t, h2, h As Integer
        Dim aa As String = " "

        ' The Mid statement only overwrites existing characters, so the string is pre-sized to 52
        ' spaces; any positions left unwritten stay as spaces.
        MeadowCrd = Space(52)

        h2 = 1
        j = 0
        Do While j <= 3
            k = 3
            Do While k >= 0
                t = Len(MyCrdN(j, k))
                If t > 0 Then
                    For i = t To 1 Step -1
                        aa = Mid(MyCrdN(j, k), i, 1)
                        h = InStr("x23456789TJQKA", aa) - 1
                        Mid(MeadowCrd, h2, 1) = Chr(h + 31 + (3 - k) * 13)
                        h2 = h2 + 1
                    Next i
                End If
                k = k - 1
            Loop
            j = j + 1
        Loop
        Return 1
    End Function
    ''' <summary>
    ''' An index in one of the listed groups makes the user confirm or replace it through an
    ''' InputBox prefilled with jInd; any other index is returned unchanged without a prompt.
    ''' </summary>
    Public Function fManuallySelectFileType(ByVal sExt As String, ByVal jInd As Integer) As Integer
        Dim sGroup As String = ""
        Dim sMsg, ans As String
        Dim bMany As Boolean = False
        Debug.WriteLine("jind " & jInd.ToString)
        If jInd = 6 Or jInd = 7 Then
            sGroup = "(6 Or 7)"
            bMany = True
        ElseIf jInd = 21 Or jInd = 25 Then
            sGroup = "(21 Or 25)"
            bMany = True
        ElseIf jInd = 23 Or jInd = 28 Then
            sGroup = "(23 Or 28)"
            bMany = True
        ElseIf jInd = 2 Or jInd = 3 Or jInd = 10 Or jInd = 11 Or jInd = 19 Or jInd = 24 Then
            sGroup = "(2, 3, 10, 11, 19 Or 24)"
            bMany = True
        End If
        If bMany Then
            sMsg = "You must select the correct file type manually because the extension '" & sExt & "' with first index: " & jInd.ToString & " can belong to many file types " & sGroup
            Debug.WriteLine(sMsg)
            ans = InputBox(sMsg, "Give the correct index", jInd.ToString)
            ' InputBox returns an empty string when the prompt is cancelled, so that case keeps
            ' the original index; any other answer goes through CInt and must be numeric.
            If ans = "" Then
                Return jInd
            Else
                Return CInt(ans)
            End If
        Else
            Return jInd
        End If
    End Function
    ''' <summary>
    ''' mySplitD(0) holds the number of segments and is followed by one more boundary than that,
    ''' with -1 in unused slots. For example, 40 gives {2,0,16,40,-1} and 100 gives nCountRows=3 and
    ''' {4,0,32,64,96,100}. The function always returns -1 and does not change ijk.
    ''' </summary>
    Public Function mySplitDeal(ByRef ijk As Integer) As Integer
        Dim nCountRows, j As Integer
        Dim qq As Integer = ijk
        ReDim mySplitD(4)

        If qq <= 32 Then
            mySplitD(0) = 1
            mySplitD(1) = 0
            mySplitD(2) = qq
            mySplitD(3) = -1
            mySplitD(4) = -1
        ElseIf qq <= 48 Then
            mySplitD(0) = 2
            mySplitD(1) = 0
            mySplitD(2) = 16
            mySplitD(3) = qq
            mySplitD(4) = -1
        ElseIf qq <= 64 Then
            mySplitD(0) = 2
            mySplitD(1) = 0
            mySplitD(2) = 32
            mySplitD(3) = qq
            mySplitD(4) = -1
        ElseIf qq <= 80 Then
            mySplitD(0) = 3
            mySplitD(1) = 0
            mySplitD(2) = 32
            mySplitD(3) = 48
            mySplitD(4) = qq
        ElseIf qq <= 96 Then
            mySplitD(0) = 3
            mySplitD(1) = 0
            mySplitD(2) = 32
            mySplitD(3) = 64
            mySplitD(4) = qq
        Else
            nCountRows = qq \ 32
            ReDim mySplitD(0 To nCountRows + 2)
            mySplitD(0) = nCountRows + 1
            For j = 1 To nCountRows + 1
                mySplitD(j) = 32 * (j - 1)
            Next j
            mySplitD(nCountRows + 2) = qq
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Builds M8ScoreRow from one result line, either tab-separated or in fixed columns when there
    ''' is no tab. The row holds level or Pass, declarer or "-", tricks, two pair fields, the
    ''' doubled score, and the remaining name text. The function always returns 1.
    ''' </summary>
    Public Function mySplitScores(ByRef te As String) As Integer
        Dim myScoreI, myPlusPass, it, z1, z2 As Integer
        Dim s As String = te
        Dim myPar1, myPar2 As String
        Dim mayScore As String
        Dim myScoreSum As Integer

        M8ScoreRow = ""
        myPar1 = ""
        myPar2 = ""
        mayScore = ""
        it = InStr(s, vbTab)
        If it > 0 Then

            ' synthetic peyxnidi
            If it > 0 Then mayScore = Left(s, it - 1)
            If it > 0 Then s = Mid(s, it + 1)
            it = InStr(s, vbTab)

            ' De/Cle
            If it > 0 Then mayScore = Left(s, it - 1)
            If it > 0 Then s = Mid(s, it + 1)
            it = InStr(s, vbTab)

            ' row
            If it > 0 Then mayScore = Left(s, it - 1)
            ' "P.O." sets myPlusPass to 0, which later forces the declarer to "-" and the tricks
            ' to 0. Any other value goes through Val, so only its leading number counts.
            If UCase(Trim(mayScore)) = "P.O." Then
                mayScore = "Pass"
                myPlusPass = 0
            Else
                myPlusPass = CShort(Val(Trim(mayScore)))
            End If
            M8ScoreRow &= Trim(mayScore) & " "
            If it > 0 Then s = Mid(s, it + 1)
            it = InStr(s, vbTab)

            ' Cle/Dec
            If it > 0 Then mayScore = Left(s, it - 1)
            If myPlusPass = 0 Then
                M8ScoreRow &= "- "
            Else
                M8ScoreRow &= Trim(mayScore) & " "
            End If
            If it > 0 Then s = Mid(s, it + 1)
            it = InStr(s, vbTab)

            ' row
            If it > 0 Then mayScore = Left(s, it - 1)
            z1 = CShort(Val(Trim(mayScore)))
            ' A positive field is taken as tricks over six, and zero or a negative field as
            ' relative to the level. For example, level 3 with -1 gives 3+6-1=8, and a field of 4
            ' gives 10.
            If myPlusPass = 0 Then
                z2 = 0
            ElseIf z1 > 0 Then
                z2 = 6 + z1
            Else
                z2 = myPlusPass + 6 + z1
            End If
            M8ScoreRow &= z2 & " "
            If it > 0 Then s = Mid(s, it + 1)
            it = InStr(s, vbTab)

            ' Lisi Dec
            If it > 0 Then
                mayScore = Trim(Left(s, it - 1))
                If Len(mayScore) > 0 Then
                    myPar1 = Trim(mayScore)
                Else
                    myPar1 = "-"
                End If
            End If
            If it > 0 Then s = Mid(s, it + 1)
            it = InStr(s, vbTab)

            ' Lisi Cle
            If it > 0 Then
                mayScore = Trim(Left(s, it - 1))
                If Len(mayScore) > 0 Then
                    myPar2 = Trim(mayScore)
                Else
                    myPar2 = "-"
                End If
            End If
            ' Only when both pair fields are empty are they written as 0 0; a single empty field
            ' stays "-".
            If myPar1 = "-" And myPar2 = "-" Then
                myPar1 = "0"
                myPar2 = "0"
            End If
            M8ScoreRow &= myPar1 & " " & myPar2 & " "
            If it > 0 Then s = Mid(s, it + 1)
            it = InStr(s, vbTab)

            ' score
            If it > 0 Then
                mayScore = Left(s, it - 1)
                ' Swapping wroDelim for DecDeLim lets CDbl parse the decimal mark. The score is
                ' doubled and rounded by CShort, so "12.5" becomes 25. If the field is missing,
                ' myScoreSum stays 0.
                myScoreI = InStr(mayScore, wroDelim)
                If myScoreI > 0 Then Mid(mayScore, myScoreI, 1) = DecDeLim
                myScoreSum = CShort(2 * CDbl(mayScore))
            End If
            M8ScoreRow &= myScoreSum & " "
            If it > 0 Then s = Mid(s, it + 1)

            ' Nort-South name
            M8ScoreRow &= Trim(s)
        Else
            ' from scoretype=4

            ' synthetic peyxnidi
            mayScore = Trim(Mid(s, 17, 5))
            If UCase(mayScore) = "P.O." Then
                mayScore = "Pass"
                myPlusPass = 0
            Else
                myPlusPass = CShort(Val(Trim(mayScore)))

            End If
            M8ScoreRow &= Trim(mayScore) & " "

            ' declarer
            mayScore = Trim(Mid(s, 25, 1))
            If myPlusPass = 0 Then
                M8ScoreRow &= "- "
            Else
                M8ScoreRow &= Trim(mayScore) & " "
            End If

            ' tricks
            mayScore = Trim(Mid(s, 33, 3))
            z1 = CShort(Val(mayScore))
            If myPlusPass = 0 Then
                z2 = 0
            ElseIf z1 > 0 Then
                z2 = 6 + z1
            Else
                z2 = myPlusPass + 6 + z1
            End If
            M8ScoreRow &= z2 & " "

            ' player1
            mayScore = Trim(Mid(s, 41, 4))
            If Len(mayScore) > 0 Then
                myPar1 = Trim(mayScore)
            Else
                myPar1 = "-"
            End If

            ' player2
            mayScore = Trim(Mid(s, 49, 4))
            If Len(mayScore) > 0 Then
                myPar2 = Trim(mayScore)
            Else
                myPar2 = "-"
            End If
            If myPar1 = "-" And myPar2 = "-" Then
                myPar1 = "0"
                myPar2 = "0"
            End If
            M8ScoreRow &= myPar1 & " " & myPar2 & " "


            ' score
            mayScore = Trim(Mid(s, 57, 5))
            ' An asterisk in the score is blanked before the decimal swap so that CDbl sees only
            ' the number.
            myScoreI = InStr(mayScore, "*")
            If myScoreI > 0 Then Mid(mayScore, myScoreI, 1) = " "
            myScoreI = InStr(mayScore, wroDelim)
            If myScoreI > 0 Then Mid(mayScore, myScoreI, 1) = DecDeLim
            myScoreSum = CShort(2 * CDbl(mayScore))
            M8ScoreRow &= myScoreSum & " "

            ' participant
            mayScore = Trim(Mid(s, 65, 3))
            myScoreI = InStr(mayScore, "*")
            If myScoreI > 0 Then Mid(mayScore, myScoreI, 1) = " "
            M8ScoreRow &= Trim(mayScore)
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Has no effect apart from returning -1.
    ''' </summary>
    Public Function myShowOptions() As Integer
        Return -1
    End Function
    ''' <summary>
    ''' Maps each rank to its index in "x23456789TJQKA" and bubble-sorts the indices from high to
    ''' low, so every character must appear in that string. For example, "2KT" gives "KT2" when
    ''' myDirection is True and "2TK" when it is False. Strings shorter than 2 are returned trimmed.
    ''' </summary>
    Public Function mySortCard(ByRef aa As String, ByRef myDirection As Boolean) As String
        Dim s As String = Trim(aa)
        Dim t(), j, k, h, v As Integer
        v = Len(s)
        If v < 2 Then Return s

        ReDim t(v)
        For k = 1 To v
            t(k) = InStr("x23456789TJQKA", Mid(s, k, 1))
        Next

        If v = 2 Then
            If t(1) >= t(2) Then
            Else
                j = t(1)
                t(1) = t(2)
                t(2) = j
            End If
        Else

            For k = v - 1 To 1 Step -1
                For h = 1 To k
                    ' Swapping only when the left index is lower moves higher ranks to the front;
                    ' equal ranks are not swapped.
                    If t(h) >= t(h + 1) Then
                    Else
                        j = t(h)
                        t(h) = t(h + 1)
                        t(h + 1) = j
                    End If
                Next
            Next
        End If

        s = ""
        For h = 1 To v
            If myDirection Then
                s &= Mid("x23456789TJQKA", t(h), 1)
            Else
                s &= Mid("x23456789TJQKA", t(v - h + 1), 1)
            End If
        Next

        Return s
    End Function
    ''' <summary>
    ''' Loads the whole file as one string and drops a leading CRLF. The text is stored in
    ''' OKbArr(1), leaving slot 0 unused, and rdOKbridge is called with a count of 1. Its result is
    ''' kept in myOK and returned.
    ''' </summary>
    Public Function rdOKbridgeSingle(ByRef aa As String) As Integer
        Dim myInt, myLen, myHinF As Integer
        rdOKbridgeSingle = -1
        myHinF = FreeFile()
        myLen = CInt(FileLen(myFileIn))
        Dim s As String = Space(myLen)
        FileOpen(myHinF, myFileIn, OpenMode.Binary)
        FileGet(myHinF, s)
        FileClose(myHinF)
        If Left(s, 2) = vbCrLf Then s = Mid(s, 3)
        ReDim OKbArr(0 To 1)
        OKbArr(UBound(OKbArr)) = s
        myInt = 1
        myOK = rdOKbridge(myInt)
        rdOKbridgeSingle = myOK
    End Function
    ''' <summary>
    ''' Splits the file into deals, using each "Dlr:" as the anchor of one deal, and stores them in
    ''' OKbArr(1..n) before calling rdOKbridge(n).
    ''' </summary>
    Public Function rdOKbridgeMulti(ByRef aa As String) As Integer
        Dim myInt, myLen, myHinF, myStart, myEnd, myStart2, j As Integer
        rdOKbridgeMulti = -1
        myHinF = FreeFile()
        myLen = CInt(FileLen(myFileIn))
        Dim s As String = Space(myLen)
        FileOpen(myHinF, myFileIn, OpenMode.Binary)
        FileGet(myHinF, s)
        FileClose(myHinF)
        If Left(s, 2) = vbCrLf Then s = Mid(s, 3)
        Dim arrDealsI(0 To 1) As Integer
        myInt = InStr(1, s, "Dlr:")
        Do While myInt > 0
            ' A deal starts after the first CRLF found from 40 characters before "Dlr:", or at
            ' position 1 when "Dlr:" lies within the first 40 characters. For example, with "Dlr:"
            ' at 100 and a CRLF at 80, the start is 82.
            myStart2 = myInt - 40
            If (myStart2 <= 0) Then
                myStart2 = 1
            Else
                j = myStart2
                myStart2 = InStr(j, s, vbCrLf) + 2
            End If
            'for each found deal get its starting position
            arrDealsI(UBound(arrDealsI)) = myStart2
            j = myInt + 1
            myInt = InStr(j, s, "Dlr:")
            ReDim Preserve arrDealsI(0 To UBound(arrDealsI) + 1)
        Loop
        ' The sentinel after the last start makes Mid take the rest of the text for the final
        ' deal. Slot 0 is never filled.
        arrDealsI(UBound(arrDealsI)) = 9999999

        ' If the file has no "Dlr:", OKbArr is resized to 0..0, the loop does not run, and
        ' rdOKbridge receives 0.
        ReDim OKbArr(0 To UBound(arrDealsI) - 1)
        For j = 1 To UBound(arrDealsI) - 1
            myStart = arrDealsI(j)
            myEnd = myStart
            If (myEnd <= 0) Then myEnd = 1
            myStart2 = arrDealsI(j + 1)
            ' Each deal runs from its own start up to the next deal's start. Trim removes only
            ' spaces, and a CRLF is then added if the chunk does not already end with one.
            OKbArr(j) = Mid$(s, myEnd, myStart2 - myStart)
            If Left(OKbArr(j), 2) = vbCrLf Then OKbArr(j) = Mid(OKbArr(j), 3)
            OKbArr(j) = Trim(OKbArr(j))
            If Right(OKbArr(j), 2) <> vbCrLf Then OKbArr(j) = OKbArr(j) & vbCrLf
        Next j
        myOK = rdOKbridge(UBound(OKbArr))
        rdOKbridgeMulti = myOK
    End Function


End Module
