' Validates the imported deal table, scores contracts, converts deal strings and loads per-deal
' makeable-contract data into shared module arrays. chDEALnumber and chSingleDEAL use a two-phase
' protocol: a call with ctl 0 or below runs the checks over at most the first 120 entries of
' nPBNco and stores result codes in private fields, and later calls with ctl from 1 upward each
' return one stored code without rechecking. mkPBN2CRDn fills MyCrdN with one deal's suit
' holdings, and mySortPlay reads MyCrdN, so MyCrdN has to hold the current deal before the play is
' rearranged. Scoring is self-contained. mkDeepFinesseDLLdealStrings fills sMakeHand, and the
' makeable parser fills sMakeableData, sMakeable and bMakeableDataExists.
Partial Public Module veltazo_bridgeCommon

    ''' <summary>
    ''' Board-number check. A run leaves each code at 0 unless its problem was found: 1 gap, 2
    ''' duplicate, 3 not starting at one, 4 not numeric, 5 not ascending. Calls with ctl 1 to 5
    ''' return the code from the latest run.
    ''' </summary>
    Public Function chDEALnumber(ByRef ctl As Integer) As Integer
        Dim jj, kk, ii, iMaxDeal, iMinDeal As Integer
        Dim iBoardNumbers() As Integer
        Dim iDealCount() As Integer
        Dim sD As String
        Dim sDealNumbers() As String

        On Error GoTo IsErr

        sD = "before ctls "
        If ctl = 1 Then
            chDEALnumber = iBoardRangeGap
        End If
        If ctl = 2 Then
            chDEALnumber = iBoardDuplicate
        End If
        If ctl = 3 Then
            chDEALnumber = iBoardNotFromOne
        End If
        If ctl = 4 Then
            chDEALnumber = iBoardNotNumeric
        End If
        If ctl = 5 Then
            chDEALnumber = iBoardNotSorted
        End If

        ' Every query call stops here; a ctl of 6 or more returns the function's default value of
        ' 0.
        If ctl >= 1 Then Exit Function

        ' The codes are cleared first so that results from an earlier table cannot survive into
        ' this run.
        iBoardRangeGap = 0
        iBoardDuplicate = 0
        iBoardNotFromOne = 0
        iBoardNotNumeric = 0
        iBoardNotSorted = 0

        ' The arrays are used from index 1 to imax, matching the 1-based reads of nPBNco, and
        ' index 0 stays unused.
        Dim imax As Integer = IIf(nPBNco.Count > 120, 120, nPBNco.Count)
        ReDim iBoardNumbers(imax)
        ReDim sDealNumbers(imax)
        'add each dealnumber in dic sort low to high and find duplications
        sD = "after redim to "
        ' Only ASCII digits 48 to 57 pass. The first other character sets code 4 and returns 0 at
        ' once, skipping every later check. An empty board string passes this scan, but CShort
        ' then raises an error that goes to IsErr.
        For jj = 1 To imax
            sDealNumbers(jj) = nPBNco(jj).PBNboard
            Dim i As Integer = Len(sDealNumbers(jj))
            For kk = 1 To i
                ii = Asc(Mid(sDealNumbers(jj), kk, 1))
                If (ii < 48 Or ii > 57) Then 'character not numeric
                    iBoardNotNumeric = 4
                    Return 0
                End If
            Next kk
        Next jj
        sD = "before nczq "
        If iBoardNotNumeric = 0 Then
            iMinDeal = 10000
            iMaxDeal = -10000
            For jj = 1 To imax
                If CShort(nPBNco(jj).PBNboard) > iMaxDeal Then iMaxDeal = CShort(nPBNco(jj).PBNboard)
                If CShort(nPBNco(jj).PBNboard) < iMinDeal Then iMinDeal = CShort(nPBNco(jj).PBNboard)
                iBoardNumbers(jj) = CShort(nPBNco(jj).PBNboard)
            Next jj
            sD = CStr(iMinDeal) & " minmax " & CStr(iMaxDeal)
            ' iDealCount is indexed directly by board number, so it works as a tally. For example,
            ' boards 3, 5, 3 give iDealCount(3) = 2, which sets code 2.
            ReDim iDealCount(iMaxDeal)
            For jj = 1 To imax
                iDealCount(CShort(nPBNco(jj).PBNboard)) = iDealCount(CShort(nPBNco(jj).PBNboard)) + 1
            Next jj
            For jj = iMinDeal To iMaxDeal
                If iDealCount(jj) >= 2 Then 'duplicate deals in table
                    iBoardDuplicate = 2
                End If
            Next jj
            Array.Clear(iDealCount, 0, iDealCount.Length)

            sD = "before dnzq "
            ' The start and range checks are skipped when duplicates exist, because duplicates
            ' would also break the count-versus-range test. Example: boards 1, 2, 4 give 4 - 1 + 1
            ' = 4 against 3 entries, so iBoardRangeGap = 1.
            If iBoardDuplicate = 0 Then
                ' This test is independent of the gap test: boards 2, 3, 4 give code 3 but no gap,
                ' because 4 - 2 + 1 = 3 matches three entries.
                If iMinDeal <> 1 Then
                    iBoardNotFromOne = 3
                End If
                If iMaxDeal - iMinDeal + 1 <> imax Then
                    iBoardRangeGap = 1
                End If
            End If

            ' Each adjacent pair must strictly increase. Boards 1, 3, 2 pass the range test (3 - 1
            ' + 1 = 3) but 2 <= 3 sets code 5. Duplicates skip the range test, so boards 1, 1 also
            ' reach this loop and get code 5 along with code 2.
            If iBoardRangeGap = 0 Then
                For jj = 1 To imax - 1
                    If (iBoardNumbers(jj + 1) <= iBoardNumbers(jj)) Then 'board numbers not ascending
                        iBoardNotSorted = 5
                    End If
                Next jj
            End If
            Array.Clear(iBoardNumbers, 0, iBoardNumbers.Length)
        End If
        ' A completed run returns True, which is -1 as an Integer, while the non-numeric exit
        ' returns 0. The individual results are read through later ctl calls.
        Return True
IsErr:
        ' sD names the last stage reached, so the title shows where the error happened. After the
        ' message the function returns its default value of 0.
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "chkDealNumber " & sD & vbCrLf & CStr(imax)) 'imax added to find out if this is the cause of error
    End Function

    ''' <summary>
    ''' Deal-content check using the same two-phase protocol with six codes: 1 repeated deal, 2
    ''' missing card, 3 doubled card, 4 wrong length, 5 bad character, 6 sorted-suits deal.
    ''' </summary>
    Public Function chSingleDEAL(ByRef ctl As Integer) As Integer ' Same or equivalent deal in DB
        Dim fnr, ihN, iRes As Integer
        Dim ii, jj, iMaxDeal As Integer
        Dim sPBNdeal() As String
        Dim qa() As String

        ' Builds a deal where each hand holds sCardsInOrder in one suit: N spades, E hearts, S
        ' diamonds, W clubs. A table entry equal to it sets iDealSortedSuits to 6.
        sSortedPBN = sCardsInOrder & "... ." & sCardsInOrder & ".. .."
        sSortedPBN = sSortedPBN & sCardsInOrder & ". ..." & sCardsInOrder

        myRoutine = "chsingledeal"

        On Error GoTo IsErr

        If ctl = 1 Then
            chSingleDEAL = iDealRepeated
        End If
        If ctl = 2 Then
            chSingleDEAL = iDealMissingCard
        End If
        If ctl = 3 Then
            chSingleDEAL = iDealDoubleCard
        End If
        If ctl = 4 Then
            chSingleDEAL = iDealWrongLength
        End If
        If ctl = 5 Then
            chSingleDEAL = iDealBadCharacter
        End If
        If ctl = 6 Then
            chSingleDEAL = iDealSortedSuits
        End If

        If ctl >= 1 Then Exit Function


        ' jj serves as a progress marker that the error handler reports. Values up to 8 cover
        ' validation and rotation, and higher values cover the sort and comparisons.
        jj = 1
        iDealRepeated = 0
        iDealMissingCard = 0
        iDealDoubleCard = 0
        iDealWrongLength = 0
        iDealBadCharacter = 0
        iDealSortedSuits = 0
        iMaxDeal = IIf(nPBNco.Count > 120, 120, nPBNco.Count)


        'add each dealnr. in dic sort low to high and find duplications
        jj = 2
        ReDim sPBNdeal(iMaxDeal)
        ' Two spaces are appended here and trimmed off again in the length test. The required 69
        ' characters are a two-character dealer prefix plus four 16-character hands (13 cards and
        ' 3 dots) joined by three spaces: 2 + 64 + 3.
        For ii = 1 To iMaxDeal
            sPBNdeal(ii) = nPBNco(ii).PBNdeal & "  "
        Next ii
        For ii = 1 To iMaxDeal
            ' A single wrong-length deal stops the whole run and returns False, which is 0, before
            ' any rotation or card check.
            If Len(sPBNdeal(ii).Trim) <> 4 * 17 + 1 Then 'deal string not required length
                iDealWrongLength = 4
                sPBNdeal = Nothing
                Return False
            End If
        Next ii

        jj = 3
        For ii = 1 To iMaxDeal
            'make sure all deals are dealer north PBN format
            ihN = ii
            ' If the first letter sits at position p in myHands, output hand k is taken from split
            ' index (k + 5 - p) Mod 4. So p = 1 keeps the order, and p = 2 moves the last listed
            ' hand to the front.
            fnr = 5 - InStr(myHands, Left(sPBNdeal(ii), 1))
            jj = 4
            jj = 5
            sPBNdeal(ii) = Mid(sPBNdeal(ii), 3)
            ' The two trailing spaces make the split produce extra empty pieces after index 3;
            ' only indexes 0 to 3 are reassembled, so they are dropped.
            qa = sPBNdeal(ii).Split(CType(" ", Char()))
            sPBNdeal(ii) = qa((0 + fnr) Mod 4) & " " & qa((1 + fnr) Mod 4) & " " & qa((2 + fnr) Mod 4) & " " & qa((3 + fnr) Mod 4) 'This deal is N first
        Next ii
        jj = 6
        For ii = 1 To iMaxDeal
            ' Codes -4 and -8 let the loop continue so a later deal can set the other flag, while
            ' -1, -16 and -32 end the loop at the first such deal.
            iRes = mkDealToBern(sPBNdeal(ii), True)
            jj = 7
            If iRes = -1 Then 'Completly different deal? 
                iDealBadCharacter = 5 'a character that is no card, dot or space
                Exit For
            End If
            If iRes = -4 Then
                iDealMissingCard = 2 'a card missing
            End If
            If iRes = -8 Then 'a card twice
                iDealDoubleCard = 3
            End If
            If iRes = -16 Or iRes = -32 Then
                iDealMissingCard = 2
                iDealDoubleCard = 3
                Exit For
            End If
        Next ii

        ' Any card-content problem ends the run before the repeat and sorted-suit checks, and the
        ' function returns its default value of 0.
        If iDealBadCharacter <> 0 Or iDealMissingCard <> 0 Or iDealDoubleCard <> 0 Then Exit Function

        jj = 8

        ' All deals now list the same hand first, so the same deal given with different dealers
        ' compares equal. After sorting, one adjacent-pair pass finds repeats.
        BubbleSort(sPBNdeal, Nothing, Nothing, Nothing, Nothing, Nothing)
        jj = 9
        For ii = 1 To iMaxDeal - 1
            If sPBNdeal(ii) = sPBNdeal(ii + 1) Then
                iDealRepeated = 1
                Exit For
            End If
        Next ii
        For ii = 1 To iMaxDeal - 1
            If sPBNdeal(ii) = sSortedPBN Then
                iDealSortedSuits = 6
                Exit For
            End If
        Next ii


        sPBNdeal = Nothing
        ' -99 marks a completed run; the codes themselves are read through later ctl calls.
        Return -99
IsErr:
        ' Up to stage 8 the message shows the deal being rotated (ihN). After that it shows the
        ' first and last entries of the sorted array instead.
        If jj <= 8 Then
            MsgBox(Err.Description &
            vbCrLf & "Error place " & CStr(jj) &
            vbCrLf & "Deal:" & sPBNdeal(ihN), MsgBoxStyle.OkOnly, "chkSingleDeal")
        Else
            MsgBox(Err.Description &
            vbCrLf & "Sorting error place " & CStr(jj) &
            vbCrLf & "firstDeal:" & sPBNdeal(1) &
            vbCrLf & "lastDeal" & vbCrLf & sPBNdeal(UBound(sPBNdeal)), MsgBoxStyle.OkOnly, "chkSingleDeal")
        End If
    End Function ' Same or equivalent deal in DB

    ''' <summary>
    ''' Uses the 4-3-2-1 honour count, ignoring case and any other characters. For example, "akj"
    ''' gives 4 + 3 + 1 = 8, and an empty suit gives 0.
    ''' </summary>
    Public Function mkHonorPoints(ByRef sSuit As String) As Integer
        Dim i, ii, honors As Integer
        Dim sSu, s0 As String
        sSu = UCase(sSuit.Trim)
        i = Len(sSu)
        honors = 0
        For ii = 1 To i
            s0 = Mid(sSu, ii, 1)
            If s0 = "A" Then
                honors = honors + 4
            ElseIf s0 = "K" Then
                honors = honors + 3
            ElseIf s0 = "Q" Then
                honors = honors + 2
            ElseIf s0 = "J" Then
                honors = honors + 1
            End If
        Next ii

        Return honors
    End Function

    ''' <summary>
    ''' Skips the two-character prefix, splits into four hands and each hand into four dot-separated
    ''' suits, and stores them as MyCrdN(player, suit). The first listed hand goes to row iFirst,
    ''' one less than the first letter's position in myHands. With the letter in position 3, hand 0
    ''' goes to row 2 and hand 3 to row (3 + 2) Mod 4 = 1. A hand with fewer than four suit fields
    ''' raises an index error, and this function has no handler, so the error reaches the caller.
    ''' </summary>
    Public Function mkPBN2CRDn(ByRef sPBNdeal As String) As Boolean
        Dim sT As String = Mid(sPBNdeal, 3)
        Dim sHa As String = Left(sPBNdeal, 1)
        Dim iFirst As Integer = -1 + InStr(myHands, sHa)
        Dim sPBNs() As String = sT.Split(CType(" ", Char()))
        For jj As Integer = 0 To 3
            Dim strName() As String = sPBNs(jj).Split(CType(".", Char()))

            For kk As Integer = 0 To 3
                MyCrdN((jj + iFirst) Mod 4, kk) = strName(kk)
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Rewrites nPBNty.PBNplay so that each line's cards sit in columns fixed by who holds them. It
    ''' needs MyCrdN filled for the same deal.
    ''' </summary>
    Private Function mySortPlay() As Boolean

        Dim ii, kk, jj, iSp, iSuitNo, iPos As Integer
        Dim nd, sj As String
        Dim s() As String
        Dim results As String
        Dim s1() As String
        Dim iFirst As Integer = InStr(myHands, nPBNty.PBNdeclarer)
        Dim iStar As Integer = InStr(nPBNty.PBNplay, "*")
        Dim sP As String

        Dim lenT As Integer
        Dim WasCRLF As Boolean
        ' Text from the first "*" onward is cut off here, and " *" is appended again after the
        ' lines are rebuilt.
        If iStar > 0 Then
            'with complete line
            sP = Left(nPBNty.PBNplay, iStar - 1).Trim
            If Right(sP, 2) = vbCrLf Then
                WasCRLF = True
                lenT = Len(sP)
                sP = Left(sP, lenT - 2) 'take away ending crlf
            Else
                WasCRLF = False
            End If
        Else
            sP = nPBNty.PBNplay
        End If

        s = Split(sP, vbCrLf)
        Dim s0 As String

        For jj = 0 To UBound(s)
            s0 = s(jj)
            ' Dashes are joined to the preceding token before splitting, and spaced out again
            ' after the line is rebuilt. sr starts as all "-" so that unfilled columns show a
            ' dash.
            s(jj) = s(jj).Replace(" -", "-")
            s1 = s(jj).Split(CType(" ", Char()))
            Dim sr(3) As String

            For ii = 0 To 3
                sr(ii) = "-"
            Next ii
            Dim sFoundOne As Boolean = False
            iSp = 0
            iSuitNo = -1
            sj = ""

            ' The first token whose first character is a letter in mySuits fixes the suit, and
            ' that token's last character is used as the rank to look up.
            For ii = 0 To UBound(s1)
                nd = UCase(Left(s1(ii), 1))
                sj = UCase(Right(s1(ii), 1))
                If InStr(mySuits, nd) > 0 Then 'sFind found
                    iSp = ii
                    sFoundOne = True
                    iSuitNo = -1 + InStr(mySuits, nd)
                    Exit For
                End If
            Next ii
            If iSuitNo >= 0 Then
                'This line could be member of the next trick
                For kk = 0 To 3
                    iPos = InStr(MyCrdN(kk, iSuitNo), sj)
                    If iPos > 0 Then 'card is in this players hand
                        For ii = 0 To UBound(s1)
                            ' The matched token lands in column (8 - iFirst + kk) Mod 4, and the
                            ' other tokens follow cyclically. The 8 keeps the sum non-negative.
                            ' Example: iFirst 1, holder kk 2, iSp 0 puts token 0 in column 1.
                            sr(((8 + ii - iFirst + kk - iSp) Mod 4)) = s1(ii)
                        Next ii
                        s(jj) = String.Join(" ", sr)
                        s(jj) = s(jj).Replace("-", " -")
                    End If
                Next kk
            Else
                s(jj) = s0 'This line could have two tricks, don't change it
            End If

        Next jj
        results = String.Join(vbCrLf, s)
        If WasCRLF Then results = results & vbCrLf
        If iStar > 0 Then results = results & " *"
        nPBNty.PBNplay = results

        Return True
    End Function
    'calculate tricksscore according to BBO scoring method
    Public Function Scoring(ByRef intBid As Integer, ByRef strSuite As String, ByRef bolVul As Boolean, ByRef intMade As Integer, ByRef strDrd As String) As Integer
        Dim mInt As Integer

        mInt = 0
        ' A bid of zero or less scores 0.
        If intBid <= 0 Then Return 0
        ' Undertrick penalties depend on strDrd, whose exact values are "XX", "X " with a trailing
        ' space, or anything else, which counts as undoubled. Example: undoubled, vulnerable, down
        ' 2 gives -2 * 100 = -200.
        If intMade < intBid + 6 Then 'bid was not made
            Dim iTrick As Integer = intMade - (intBid + 6)
            If strDrd = "XX" Then
                Select Case iTrick
                    Case -1
                        mInt = If(bolVul, -400, -200)
                    Case -2
                        mInt = If(bolVul, -1000, -600)
                    Case -3
                        mInt = If(bolVul, -1600, -1000)
                    Case Is < 3
                        mInt = If(bolVul, -1600, -1000) + (intMade + 3 - (intBid + 6)) * 600
                End Select
            ElseIf strDrd = "X " Then
                Select Case iTrick
                    Case -1
                        mInt = If(bolVul, -200, -100)
                    Case -2
                        mInt = If(bolVul, -500, -300)
                    Case -3
                        mInt = If(bolVul, -800, -500)
                    Case Is < -3
                        ' Each undertrick beyond the third costs 300. Example: 2
                        ' doubled, non-vulnerable, 4 made gives iTrick -4, so -500 + (-1) * 300 =
                        ' -800.
                        mInt = If(bolVul, -800, -500) + (intMade + 3 - (intBid + 6)) * 300
                End Select
            Else
                mInt = If(bolVul, iTrick * 100, iTrick * 50)
            End If
            Return mInt
        End If
        ' Only the exact strings "XX", "X " and "  " give a trick score. Any other strDrd leaves
        ' the trick score at 0 for a made contract, even though undertricks treat it as undoubled.
        If strSuite = "S" Or strSuite = "H" Then
            If strDrd = "XX" Then
                mInt = intBid * 2 * 60
            ElseIf strDrd = "X " Then
                mInt = intBid * 60
            ElseIf strDrd = "  " Then
                mInt = intBid * MajorT
            End If
        ElseIf strSuite = "C" Or strSuite = "D" Then
            If strDrd = "XX" Then
                mInt = intBid * 80
            ElseIf strDrd = "X " Then
                mInt = intBid * 40
            ElseIf strDrd = "  " Then
                mInt = intBid * MinorT
            End If
        ElseIf strSuite = "N" Then
            If strDrd = "XX" Then
                mInt = 160 + (intBid - 1) * 120
            ElseIf strDrd = "X " Then
                mInt = 80 + (intBid - 1) * 60
            ElseIf strDrd = "  " Then
                ' Notrump counts 40 for the first trick and MajorT for each later one. Example:
                ' 3NT undoubled gives 40 + 2 * MajorT.
                mInt = 40 + (intBid - 1) * MajorT
            End If
        End If


        Dim bolGame As Boolean
        ' Game is judged from the bid tricks alone, before overtricks are added, so this test has
        ' to come before the overtrick block.
        If mInt >= GameLimit Then
            bolGame = True
        Else
            bolGame = False
        End If

        If (intMade > intBid + 6) Then 'OverTrick
            If strDrd = "XX" Then
                If bolVul Then
                    mInt = mInt + (intMade - (intBid + 6)) * 400
                Else
                    mInt = mInt + (intMade - (intBid + 6)) * 200
                End If
            ElseIf strDrd = "X " Then
                If bolVul Then
                    mInt = mInt + (intMade - (intBid + 6)) * 200
                Else
                    mInt = mInt + (intMade - (intBid + 6)) * 100
                End If
            Else
                If strSuite = "S" Or strSuite = "H" Then
                    mInt = mInt + (intMade - (intBid + 6)) * MajorT
                ElseIf strSuite = "C" Or strSuite = "D" Then
                    mInt = mInt + (intMade - (intBid + 6)) * MinorT
                Else
                    mInt = mInt + (intMade - (intBid + 6)) * MajorT
                End If
            End If
        End If

        ' A part score adds 50. A game adds the game bonus for its vulnerability, plus the small
        ' slam bonus at level 6 or the grand slam bonus at level 7.
        If Not bolGame Then
            mInt = mInt + 50
        Else
            If intBid = 6 Then
                If bolVul Then
                    mInt = mInt + GameBonusV + MSlamBonusV
                Else
                    mInt = mInt + GameBonusN + MSlamBonusN
                End If
            ElseIf intBid = 7 Then
                If bolVul Then
                    mInt = mInt + GameBonusV + GSlamBonusV
                Else
                    mInt = mInt + GameBonusN + GSlamBonusN
                End If
            Else
                If bolVul Then
                    mInt = mInt + GameBonusV
                Else
                    mInt = mInt + GameBonusN
                End If
            End If
        End If


        ' This bonus (50 doubled, 100 redoubled) is only reached by made contracts, because every
        ' undertrick path has already returned.
        If strDrd = "XX" Then
            mInt = mInt + 100
        ElseIf strDrd = "X " Then
            mInt = mInt + 50
        End If

        Return mInt
    End Function

    ''' <summary>
    ''' For each hand in myHands order and each suit in mySuits order, appends one token per card
    ''' from mCards(suit, hand, iDealNO). With hand letter h, suit letter s and holding "AK", the
    ''' result gains " hsA hsK". sMakeHand(hand, 1..n) receives the same cards as suit plus rank,
    ''' numbered from 1 per hand.
    ''' </summary>
    Public Function mkDeepFinesseDLLdealStrings(ByRef iDealNO As Integer) As String
        Dim ii, jj, kk As Integer
        Dim nD As String
        Dim myHand As String
        Dim mySuit As String
        Dim sP As String = ""

        For ii = 0 To 3
            myHand = Mid(myHands, ii + 1, 1)
            Dim i As Integer = 0
            For jj = 0 To 3
                mySuit = Mid(mySuits, jj + 1, 1)
                nD = mCards(jj, ii, iDealNO)
                kk = jj * 4 + ii
                Dim i0 As Integer = Len(nD)
                For l As Integer = 1 To i0
                    sP = sP & " " & myHand & mySuit & Mid(nD, l, 1)
                    i = i + 1
                    sMakeHand(ii, i) = mySuit & Mid(nD, l, 1)
                Next l
            Next jj
        Next ii


        Return sP
    End Function
    'McParseMakable

    Private iBoardNotNumeric As Integer
    ''' <summary>
    ''' These five fields hold the board-number codes from the latest chDEALnumber run.
    ''' </summary>
    Private iBoardDuplicate As Integer
    Private iBoardRangeGap As Integer
    Private iBoardNotFromOne As Integer
    Private iBoardNotSorted As Integer
    ''' <summary>
    ''' These six fields hold the deal-content codes from the latest chSingleDEAL run.
    ''' </summary>
    Private iDealBadCharacter As Integer
    Private iDealDoubleCard As Integer
    Private iDealRepeated As Integer
    Private iDealMissingCard As Integer
    Private iDealWrongLength As Integer
    Private iDealSortedSuits As Integer
    ''' <summary>
    ''' Reads a tab-separated makeable-contract file. Column 0 is the 1-based deal number, and
    ''' columns 1 to 30 hold six groups of five values each. Results go into the shared arrays
    ''' indexed by deal number minus 1.
    ''' </summary>
    Public Function myParseMakeable_contractsVELTAZO(ByRef fn As String, ByRef bHandprint As Boolean, bdbg As Boolean) As Boolean

        Dim kk, ii, jj, iplace As Integer
        Dim lenF As Long

        Dim s0 As String
        Dim fNum As Integer
        Dim iOff, jA, iB As Integer
        Dim iDealNo As Integer = 0
        Dim b As String
        Dim bFound, bMakeable, bDNZQ As Boolean
        Dim itmpList() As String
        Dim jC As String()
        Dim dbg As Boolean = bdbg


        myParseMakeable_contractsVELTAZO = False

        myRoutine = "myParseMakeableVELTAZO, called from " & myRoutine
        On Error GoTo IsErr
        Debug.WriteLineIf(dbg, fn & " " & Now)
        lenF = FileLen(fn)
        ii = CInt(lenF)
        ' The buffer is sized to the file length so that FileGet in binary mode fills it
        ' completely.
        b = Space(CInt(lenF))


        fNum = FreeFile()
        FileOpen(fNum, fn, OpenMode.Binary, OpenAccess.Default)
        'Get file and put it into b
        FileGet(fNum, b)
        FileClose(fNum)
        Debug.WriteLineIf(dbg, b)
        Debug.WriteLineIf(dbg, "=======================================")

        itmpList = b.Split(CType(vbCr, Char()))
        ' The last two pieces of the CR split are discarded before the rows are processed.
        ReDim Preserve itmpList(UBound(itmpList) - 2)

        bFound = False
        bDNZQ = False
        ReDim sMakeableData(5, 4, mXDeX - 1)

        ' Every slot of the first 160 deals starts as "?" and not available, so deals missing from
        ' the file read as unknown.
        For jA = 0 To 159
            bMakeableDataExists(jA) = False
            For ii = 0 To 4 ' North and South, East and West...passall... bid as a group
                For jj = 0 To 5
                    sMakeableData(jj, ii, jA) = "?"
                Next jj
                For jj = 0 To 3
                    sMakeable(jj, ii, jA) = "?"
                Next jj
            Next ii
        Next jA
        jA = 0
        ii = 0
        jj = 0
        For iplace = LBound(itmpList) To UBound(itmpList)

            If iplace = 2 Then Debug.WriteLineIf(dbg, (iplace).ToString + " " + itmpList(iplace).ToString)
            jC = itmpList(iplace).Split(CType(vbTab, Char()))

            ' An empty first column keeps the previous line's deal number, so such a line writes
            ' into the same deal.
            If jC(0) <> "" Then
                iDealNo = jC(0)
            End If
            If iplace = 2 Then
                For jj = 0 To jC.GetUpperBound(0)
                    Debug.WriteLineIf(dbg, (iplace).ToString + " " + jC(jj).ToString)
                Next
            End If
            Debug.WriteLineIf(dbg, (iplace).ToString + " " + bHandprint.ToString)

            If bHandprint Then
                s0 = "VELTAZO makeable"
                For jj = 0 To 5
                    For kk = 0 To 4
                        ' Group jj and position kk map to column 1 + 5jj + kk. For example, jj 2,
                        ' kk 3 reads column 14.
                        iOff = 1 + jj * 5 + kk
                        sMakeableData(jj, kk, iDealNo - 1) = jC(iOff)
                        If iplace = 2 Then Debug.WriteLineIf(dbg, (iplace).ToString + " mm: " + iOff.ToString + "  " + jC(iOff))
                    Next kk
                Next jj
                s0 = "internal"
                bMakeable = False
                For jj = 1 To 5
                    For kk = 1 To 4
                        If kk = 2 Then
                            iB = 3
                        ElseIf kk = 3 Then
                            iB = 2
                        Else
                            iB = kk
                        End If
                        ' Groups 1 to 5 are copied without each group's first column, and
                        ' positions 2 and 3 trade places. For example, column 8 (jj 1, kk 2) goes
                        ' to sMakeable(2, 0, deal - 1).
                        iOff = 1 + jj * 5 + kk
                        sMakeable(iB - 1, jj - 1, iDealNo - 1) = jC(iOff)
                        If jC(iOff) = "?" Or jC(iOff) <> "0" Then
                        Else
                            bMakeable = True
                        End If
                    Next kk
                Next jj
                s0 = "before bdata"
                myRoutine = "myParseMakeableVELTAZO before setting"
                s0 = "sMakeable(0, 1, jCurrentDealNo - 1)=" & sMakeable(0, 1, iDealNo - 1)
                ' The deal is marked available unless both checked values are numeric zero or
                ' either is "?". A non-numeric value other than "?" still counts as available.
                If IsNumeric(sMakeable(0, 1, iDealNo - 1)) And IsNumeric(sMakeable(1, 1, iDealNo - 1)) Then
                    If CShort(sMakeable(0, 1, iDealNo - 1)) = 0 And CShort(sMakeable(1, 1, iDealNo - 1)) = 0 Then
                        s0 = "both north and east can take zero tricks"
                    Else
                        s0 = "Makeable available for deal"
                        bMakeableDataExists(iDealNo - 1) = True
                    End If
                Else
                    If sMakeable(0, 1, iDealNo - 1) = "?" Or sMakeable(1, 1, iDealNo - 1) = "?" Then
                        s0 = "Makeable NOT available for deal"
                    Else
                        s0 = "Makeable available for deal"
                        bMakeableDataExists(iDealNo - 1) = True
                    End If
                End If

            End If

        Next iplace

        s0 = ""
        ' This debug dump indexes bMakeableDataExists by line position, not by deal number.
        For iplace = LBound(itmpList) To UBound(itmpList)
            s0 = s0 & iplace.ToString + " " + bMakeableDataExists(iplace).ToString + vbCrLf
        Next iplace
        Debug.WriteLineIf(dbg, s0)
        Return True
IsErr:
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf &
                        "at deal: " & CStr(iplace) & vbCrLf &
                        "ii:" & CStr(jA) & vbCrLf &
                        "jCurrentDealNo: " & CStr(iDealNo) & vbCrLf &
                        "kk: " & CStr(jj) & vbCrLf &
                        "mm: " & CStr(iOff) & vbCrLf &
                        vbCrLf &
                        s0, CType(myBTN, MsgBoxStyle), "VELTAZO informs error in: " & myRoutine)

        ' The answer codes are the standard MsgBoxResult values: 3 Abort falls through to return
        ' False, 4 Retry reruns the failing statement, and 5 Ignore continues after it.
        Select Case theAns
            Case 3 'ABORT
            Case 4
                Resume
            Case 5
                Resume Next     ' Resumes at next statement after error

        End Select
        Return False
    End Function
End Module
