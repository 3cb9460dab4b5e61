' Computes an optimum score for each deal in the print range from per-hand makeable-trick data,
' and gathers per-hand shape counts over a range of deals. fCalcOptimumResultVer2011 reads
' sMakeableData, fills a 4-hand by 35-slot score table through CalcScore, and picks a starting
' bidder clockwise from the dealer. It then walks nine further turns in which each side may outbid
' or sacrifice, and writes the signed result to sOptimum; it can also dump its working tables to
' two text files. CountDealInfo derives suit lengths and shape flags from mCards for each hand and
' deal, then sums them per hand into the tH totals. Under DEBUG both functions send errors to a
' message box that can retry, skip or abort.
Imports System.IO


Partial Public Module veltazo_bridgeCommon

#Region " data "
    Private iNoSvPBNBoxes As Integer ' -1 (True) stops svPBN's debug boxes
    ' flags of fParsePBN: each kind of its debug boxes shows only while its flag is False, its error box only once
    Private bNoScoreTableBoxes, bNoTotalScoreBoxes, bNoOptimumBoxes, bParseErrorShown As Boolean

#End Region

#Region "calc optimum ver2011"


    ''' <summary>
    ''' Returns True only after every deal is handled and any dumps are written. It starts as False,
    ''' so leaving through the DEBUG error box returns False. Deals outside the print range keep
    ''' sOptimum = sNotCalculated.
    ''' </summary>
    Function fCalcOptimumResultVer2011() As Boolean
        ' idea
        ' calc hand score for all cards
        ' calc contracts for trick score
        ' get highest trickscore as makeable
        ' find highest score (negative if positive scores)
        ' last try not complete

        'declaration
        Dim sOptimumCheck As String
        Dim myCalcOptimum As String
        Dim ii As Integer, jj As Integer, i5 As Integer, kk As Integer
        Dim iTricksN As Integer, iTricksS As Integer, iTricksE As Integer, iTricksW As Integer
        Dim iSideToHand As Integer
        Dim bAllArePassed(mXDeX - 1) As Boolean
        Dim tLow As Integer, tHigh As Integer
        Dim s As String, tabScore As String
        Dim iScore As Integer
        ' The second dimension has 7 levels × 5 strains = 35 slots. fGetIndexToiScoreFortricks
        ' places each level and strain in one slot, and the bidding walk below treats a higher
        ' slot as a higher bid.
        Dim aScoreTab(3, 7 * 5 - 1) As Integer
        ' Rows are hands 0..3 and columns 1..5 are strains; column 0 is never written.
        Dim aTrickTab(3, 5) As Integer
        Dim mySuit As String
        Dim iTricks As Integer
        Dim iHandTricks As Integer
        Dim iDealer As Integer
        Dim myVuln As String, myDealer As String
        Dim bDealPassedOut(mXDeX - 1) As Boolean
        Dim myHighestScore(3) As Integer
        Dim myHighestMakeable(3) As Integer
        Dim iIndexToHighestScore(3) As Integer
        Dim iIndexToHighestMakeable(3) As Integer
        Dim bHighestMakeable(3) As Boolean
        Dim bcontinue(3) As Boolean
        Dim bHandVul(3) As Boolean
        Dim iHighestPresentBid As Integer
        Dim iPresentScoreLevelBidder As Integer, iPresentMakeableLevelBidder As Integer
        Dim iHighestPresentMakeableLevel As Integer
        Dim iHighestMakeableLevelBidder As Integer
        Dim iHand As Integer, iOtherSide As Integer
        Dim fnrew As String
        Dim fftex As Integer
        Dim myfunc As String
        myfunc = "fCalcOptimumResultVer2011"
        fCalcOptimumResultVer2011 = False
#If DEBUG Then
        ' Only DEBUG builds install the handler; in other builds a run-time error leaves this
        ' function and reaches the caller.
        On Error GoTo Pro_Error
#End If
        myCalcOptimum = ""
        sOptimumCheck = ""
        s = "start"
        ' s and myfunc only record progress for the error message box.
        s = "before for " & iDealsToPrintBeg - 1 & "   " & iDealsToPrintBeg + iDealsToPrint - 2

        For ii = 0 To mXDeX - 1
            myfunc = "CalcoptimumNewIdea2011 IN for loop"
            bAllArePassed(ii) = False
            sOptimum(ii) = sNotCalculated
            ' The print range is 1-based. With iDealsToPrintBeg = 3 and iDealsToPrint = 4, only
            ' indexes 2..5 (deals 3..6) are computed.
            If ii < iDealsToPrintBeg - 1 Or ii > iDealsToPrintBeg + iDealsToPrint - 2 Then
                sOptimum(ii) = sNotCalculated
                s = "första if " & iDealsToPrintBeg - 1 & "   " & iDealsToPrintBeg + iDealsToPrint - 2
            Else
                s = "rätt if"
                myfunc = "Calcoptimum2011 just begin"
                ' myVUstr(1) makes rows 0 and 2 vulnerable, myVUstr(2) makes rows 1 and 3
                ' vulnerable, and myVUstr(3) makes all four vulnerable; any other value leaves all
                ' four non-vulnerable.
                myVuln = dealNo2Vuln(ii + 1)
                If myVuln = myVUstr(3) Or myVuln = myVUstr(1) Then
                    bHandVul(0) = True
                    bHandVul(2) = True
                Else
                    bHandVul(0) = False
                    bHandVul(2) = False
                End If
                If myVuln = myVUstr(3) Or myVuln = myVUstr(2) Then
                    bHandVul(1) = True
                    bHandVul(3) = True
                Else
                    bHandVul(1) = False
                    bHandVul(3) = False
                End If
                myDealer = dealNo2Dealer(ii + 1)
                ' The bidding order takes the dealer from the deal index, not from myDealer, which
                ' is only printed: index 0 gives hand 0 and index 5 gives hand 1.
                iDealer = ii Mod 4
                i5 = 5
                Do While i5 >= 1
                    ' A "-" or "?" entry counts as zero tricks. Any other text must convert
                    ' through CShort, or the error handler runs.
                    If sMakeableData(i5, 1, ii) <> "-" And sMakeableData(i5, 1, ii) <> "?" Then
                        iTricksN = CShort(sMakeableData(i5, 1, ii))
                        bAllArePassed(ii) = True
                    Else
                        iTricksN = 0
                    End If
                    If sMakeableData(i5, 2, ii) <> "-" And sMakeableData(i5, 2, ii) <> "?" Then
                        iTricksS = CShort(sMakeableData(i5, 2, ii))
                        bAllArePassed(ii) = True
                    Else
                        iTricksS = 0
                    End If
                    If sMakeableData(i5, 3, ii) <> "-" And sMakeableData(i5, 3, ii) <> "?" Then
                        iTricksE = CShort(sMakeableData(i5, 3, ii))
                        bAllArePassed(ii) = True
                    Else
                        iTricksE = 0
                    End If
                    If sMakeableData(i5, 4, ii) <> "-" And sMakeableData(i5, 4, ii) <> "?" Then
                        iTricksW = CShort(sMakeableData(i5, 4, ii))
                        bAllArePassed(ii) = True
                    Else
                        iTricksW = 0
                    End If
                    myfunc = "setting data "
                    aTrickTab(0, i5) = iTricksN
                    ' sMakeableData columns 2 and 3 go to rows 2 and 1. The rows then follow the
                    ' N, E, S, W order used by bHandVul and the dump header.
                    aTrickTab(1, i5) = iTricksE
                    aTrickTab(2, i5) = iTricksS
                    aTrickTab(3, i5) = iTricksW
                    i5 = i5 - 1
                Loop
                bDealPassedOut(ii) = True
                myfunc = "checking data "
                For i5 = 1 To 5
                    ' bDealPassedOut stays True only if no hand takes seven or more tricks in any
                    ' of the five strains.
                    If aTrickTab(0, i5) >= 7 Then bDealPassedOut(ii) = False
                    If aTrickTab(1, i5) >= 7 Then bDealPassedOut(ii) = False
                    If aTrickTab(2, i5) >= 7 Then bDealPassedOut(ii) = False
                    If aTrickTab(3, i5) >= 7 Then bDealPassedOut(ii) = False
                Next
                s = "before fill tables with scores"
                ' The dump header shows deal number, dealer and each hand's vulnerability flag,
                ' padded to fixed widths so the columns line up.
                tabScore = "deal " _
                & Right(" " & CStr(ii + 1), 2) & " " _
                & myDealer _
                & "   ID  ---N--" & Right("-" & CStr(bHandVul(0)), 5) & "--  |" _
                & "  ---E--" & Right("-" & CStr(bHandVul(1)), 5) & "--  |" _
                & "  ---S--" & Right("-" & CStr(bHandVul(2)), 5) & "--  |" _
                & "  ---W--" & Right("-" & CStr(bHandVul(3)), 5) & "--  |" & vbCrLf
                ' Labels the five trick columns of each hand in strain index order 1..5.
                tabScore = tabScore & "NT S H D C     "
                For i5 = 0 To 3
                    For kk = 1 To 5
                        tabScore = tabScore & Right(" " & CStr(aTrickTab(i5, kk)), 2) & " "
                    Next kk
                    tabScore = tabScore & " | "
                Next i5
                tabScore = tabScore & vbCrLf
                Dim iIndexToScore As Integer ' index to score tab
                kk = 1
                ' Fills every level 1..7 for every strain, from strain 5 down to 1, and writes one
                ' dump row per level and strain.
                Do While kk <= 7
                    i5 = 5
                    Do While i5 >= 1
                        mySuit = Mid(myContract, i5, 1)
                        s = "selected suit " & mySuit
                        ' next row
                        iIndexToScore = fGetIndexToiScoreFortricks(kk, mySuit)
                        tabScore = tabScore & "            " _
                            & Right("00" & CStr(iIndexToScore), 2) & "  "

                        s = "index= " & iIndexToScore
                        ' next column
                        For jj = 0 To 3
                            iHandTricks = aTrickTab(jj, i5)
                            ' fCanBid turns the hand's raw trick count for this strain into the
                            ' trick count used for bidding; 6 or less means no level is makeable.
                            iTricks = fCanBid(mySuit, iHandTricks)
                            myfunc = "calc scores "
                            ' If fCanBid gives 10, levels 1..4 all store the score of the level-4
                            ' contract taking 10 tricks. Levels 5..7 are scored at their own level
                            ' with iHandTricks and the fifth argument True. With 6 or fewer, kk <=
                            ' 0 never holds, so every level takes the second branch.
                            If kk <= iTricks - 6 Then '6 if no tricks to bid
                                iScore = CalcScore(mySuit, bHandVul(jj), iTricks - 6, iTricks, False, False)
                            Else
                                iScore = CalcScore(mySuit, bHandVul(jj), kk, iHandTricks, True, False)
                            End If
                            myfunc = "before scorer for tricks "
                            aScoreTab(jj, iIndexToScore) = iScore
                            tabScore = _
                            tabScore _
                            & CStr(kk) & mySuit & " " _
                            & Right("  " & CStr(iHandTricks), 3) _
                            & Right("       " & CStr(iScore), 7) _
                            & "  |  "
                            myfunc = "before scorer for tricks "
                        Next jj
                        tabScore = tabScore & vbCrLf
                        i5 = i5 - 1
                    Loop
                    kk = kk + 1
                Loop

                myCalcOptimum = myCalcOptimum & tabScore

                ' -9999 and index -1 remain only for a hand with no positive score in any slot.
                myHighestScore(0) = -9999
                myHighestScore(1) = -9999
                myHighestScore(2) = -9999
                myHighestScore(3) = -9999
                myHighestMakeable(0) = -9999
                myHighestMakeable(1) = -9999
                myHighestMakeable(2) = -9999
                myHighestMakeable(3) = -9999
                iIndexToHighestScore(0) = -1
                iIndexToHighestScore(1) = -1
                iIndexToHighestScore(2) = -1
                iIndexToHighestScore(3) = -1
                iIndexToHighestMakeable(0) = -1
                iIndexToHighestMakeable(1) = -1
                iIndexToHighestMakeable(2) = -1
                iIndexToHighestMakeable(3) = -1

                'lOOP 1 find highest score and makeable

                myfunc = "before highest makeable "
                tabScore = ""
                jj = 0
                Do While jj <= 3
                    bcontinue(jj) = True
                    bHighestMakeable(jj) = False
                    ' Scans down from the top slot and stops at the first positive score, so this
                    ' finds the highest slot the hand can score plus at.
                    For i5 = UBound(aScoreTab, 2) To LBound(aScoreTab, 2) Step -1
                        If aScoreTab(jj, i5) > 0 Then
                            myHighestMakeable(jj) = aScoreTab(jj, i5)
                            iIndexToHighestMakeable(jj) = i5
                            bHighestMakeable(jj) = True
                        End If
                        If bHighestMakeable(jj) Then Exit For
                    Next
                    jj = jj + 1
                Loop
                myfunc = "before highest score "
                For jj = 0 To 3
                    For i5 = LBound(aScoreTab, 2) To UBound(aScoreTab, 2)
                        ' Scans upward with >=, so among equal best scores the highest slot wins.
                        If aScoreTab(jj, i5) >= myHighestScore(jj) And aScoreTab(jj, i5) > 0 Then
                            myHighestScore(jj) = aScoreTab(jj, i5)
                            iIndexToHighestScore(jj) = i5
                        End If
                    Next i5
                Next jj
                'next: 4 row, one for bidder

                tabScore = ""

                ' Dump rows are printed in hand order 0, 2, 1, 3 so partners sit together.
                For i5 = 0 To 3
                    jj = i5
                    If i5 = 1 Then jj = 2
                    If i5 = 2 Then jj = 1
                    tabScore = _
                    tabScore _
                    & "     " _
                    & CStr(jj) & "      " _
                    & Right("  " & CStr(iIndexToHighestMakeable(jj)), 2) _
                    & " ScoreForHighestMakeable    " _
                    & Right("    " & CStr(myHighestMakeable(jj)), 5) _
                    & "  |" _
                    & "  " _
                    & Right("  " & CStr(iIndexToHighestScore(jj)), 2) _
                    & "   HighestPositiveScore " _
                    & Right("    " & CStr(myHighestScore(jj)), 5) _
                    & "  |" & vbCrLf

                Next i5

                myfunc = "after highest score "

                'find highest makeable
                For i5 = iDealer To iDealer + 4
                    iHand = i5 Mod 4
                    bHighestMakeable(iHand) = False
                    If myHighestScore(iHand) > 0 Then
                        iSideToHand = iHand
                        iHighestPresentMakeableLevel = iIndexToHighestScore(iHand)
                        iHighestPresentBid = myHighestScore(iHand)
                        bHighestMakeable(iHand) = True
                    End If
                    If bHighestMakeable(iHand) Then Exit For
                Next

                tabScore = _
                        tabScore _
                        & CStr(iHand) & "     iStartBidder: " _
                        & Right("  " & CStr(iSideToHand), 1) _
                        & "      iPresentBidLevel: " _
                        & Right("  " & CStr(iHighestPresentMakeableLevel), 2) _
                        & "                iPresentScore: " _
                        & Right("     " & CStr(iHighestPresentBid), 5) _
                        & "  |" & vbCrLf
                tabScore = tabScore _
                    & "-------------------------------------------------------------------------------------|" & vbCrLf


                myCalcOptimum = myCalcOptimum & tabScore
                myfunc = "long check "
                ' bcontinue is False for the side holding the present bid and True for the side
                ' that may still act.
                bcontinue(iSideToHand Mod 4) = False
                bcontinue((2 + iSideToHand) Mod 4) = False
                bcontinue((1 + iSideToHand) Mod 4) = True
                bcontinue((3 + iSideToHand) Mod 4) = True
                iHighestMakeableLevelBidder = iSideToHand
                ' Nine turns starting with the hand after the opener, so every hand acts at least
                ' twice.
                For i5 = 1 + iSideToHand To 9 + iSideToHand
                    iHand = i5 Mod 4


                    ' iOtherSide is iHand's partner, not an opponent.
                    iOtherSide = (2 + i5) Mod 4
                    ' if present score same or higher for a hand
                    ' && higher level and same score for other hand
                    ' --> then if lower score take it
                    If (myHighestScore(iHand) >= iHighestPresentBid And iIndexToHighestScore(iHand) > iHighestPresentMakeableLevel) _
                    Or (myHighestScore(iOtherSide) >= iHighestPresentBid And iIndexToHighestScore(iOtherSide) > iHighestPresentMakeableLevel) Then   ' checking for higher score
                        ' The side takes over only when iHand's own best score is at least its
                        ' partner's. iHand's values are used even if only the partner met the
                        ' test; otherwise nothing changes.
                        Select Case myHighestScore(iHand)
                            Case Is >= myHighestScore(iOtherSide)
                                iHighestPresentBid = myHighestScore(iHand)
                                iHighestPresentMakeableLevel = iIndexToHighestScore(iHand)
                                bcontinue(i5 Mod 4) = False
                                bcontinue((2 + i5) Mod 4) = False
                                bcontinue((1 + i5) Mod 4) = True
                                bcontinue((3 + i5) Mod 4) = True
                                iHighestMakeableLevelBidder = iHand
                        End Select
                    ElseIf (myHighestMakeable(iHand) >= iHighestPresentBid And iIndexToHighestMakeable(iHand) > iHighestPresentMakeableLevel) _
                        Or (myHighestMakeable(iOtherSide) >= iHighestPresentBid And iIndexToHighestMakeable(iOtherSide) > iHighestPresentMakeableLevel) Then
                        ' Same rule as above, using the highest makeable slot instead of the
                        ' highest scoring slot.
                        Select Case myHighestMakeable(iHand)
                            Case Is >= myHighestMakeable(iOtherSide)
                                iHighestPresentBid = myHighestMakeable(iHand)
                                iHighestPresentMakeableLevel = iIndexToHighestMakeable(iHand)
                                bcontinue(i5 Mod 4) = False
                                bcontinue((2 + i5) Mod 4) = False
                                bcontinue((1 + i5) Mod 4) = True
                                bcontinue((3 + i5) Mod 4) = True
                                iHighestMakeableLevelBidder = iHand
                        End Select
                    Else
                        ' Sacrifice search for a hand whose side may still act. It takes the first
                        ' slot above the present level where this hand scores at least as well as
                        ' its partner and minus its score is below the present bid. Example:
                        ' present bid 420 and a slot where the hand scores -300 gives 300 < 420,
                        ' so the present bid becomes 300 at that slot. bcontinue is left unchanged
                        ' here.
                        If bcontinue(iHand) Then
                            iPresentMakeableLevelBidder = iHand
                            iPresentScoreLevelBidder = (2 + iHand) Mod 4
                            bHighestMakeable(iHand) = False
                            For kk = 1 + iHighestPresentMakeableLevel To UBound(aScoreTab, 2)
                                tLow = 0 - aScoreTab(iPresentMakeableLevelBidder, kk)
                                tHigh = 0 - aScoreTab(iPresentScoreLevelBidder, kk)
                                ' tLow <= tHigh means this hand's score at kk is at least its
                                ' partner's.
                                If tLow <= tHigh Then
                                    If 0 - aScoreTab(iHand, kk) < iHighestPresentBid Then
                                        iHighestPresentBid = 0 - aScoreTab(iHand, kk)
                                        iHighestPresentMakeableLevel = kk
                                        iHighestMakeableLevelBidder = iHand
                                        bHighestMakeable(iHand) = True
                                    End If
                                End If
                                If bHighestMakeable(iHand) Then Exit For
                            Next kk
                        End If
                    End If
                    tabScore = _
                        iHand _
                        & " " _
                        & Right("   " & CStr(i5), 3) _
                        & " iStartBidder: " _
                        & Right("  " & CStr(iSideToHand), 1) _
                        & "      iPresentBidLevel: " _
                        & Right("  " & CStr(iHighestPresentMakeableLevel), 2) _
                        & "                iPresentScore: " _
                        & Right("     " & CStr(iHighestPresentBid), 5) _
                        & "  |" & vbCrLf

                    tabScore = tabScore _
                    & "-------------------------------------------------------------------------------------|" & vbCrLf
                    myCalcOptimum = myCalcOptimum & tabScore
                Next
                tabScore = tabScore & "iHighestBidder: " & iHighestMakeableLevelBidder & vbCrLf
                tabScore = tabScore _
                        & "*************************************************************************************|" & vbCrLf
                myCalcOptimum = myCalcOptimum & tabScore
                ' Unlike tabScore, sOptimumCheck is never reset, so it collects a summary block
                ' for every computed deal.
                sOptimumCheck = _
                sOptimumCheck _
                    & "deal " & Right(" " & CStr(ii + 1), 2) & " " & myDealer _
                    & "  NS:" & Left(CStr(bHandVul(0)) & " ", 5) _
                    & " EW:" & Left(CStr(bHandVul(1)) & " ", 5) _
                    & "  ID  SCORE" & vbCrLf
                sOptimumCheck = sOptimumCheck _
                & "iIndexToHighestScore(N)       " _
                & Right("00" & CStr(iIndexToHighestScore(0)), 2) _
                & "  " & Right("      " & CStr(myHighestScore(0)), 5) & vbCrLf
                sOptimumCheck = sOptimumCheck _
                & "iIndexToHighestScore(S)       " _
                & Right("00" & CStr(iIndexToHighestScore(2)), 2) _
                & "  " & Right("      " & CStr(myHighestScore(2)), 5) & vbCrLf
                sOptimumCheck = sOptimumCheck _
                & "iIndexToHighestMakeable(N)    " _
                & Right("00" & CStr(iIndexToHighestMakeable(0)), 2) _
                & "  " & Right("      " & CStr(myHighestMakeable(0)), 5) & vbCrLf
                sOptimumCheck = sOptimumCheck _
                & "iIndexToHighestMakeable(S)    " _
                & Right("00" & CStr(iIndexToHighestMakeable(2)), 2) _
                & "  " & Right("      " & CStr(myHighestMakeable(2)), 5) & vbCrLf
                sOptimumCheck = sOptimumCheck _
                    & "---------------------------------------" & vbCrLf
                sOptimumCheck = sOptimumCheck _
                & "iIndexToHighestScore(E)       " _
                & Right("00" & CStr(iIndexToHighestScore(1)), 2) _
                & "  " & Right("      " & CStr(myHighestScore(1)), 5) & vbCrLf
                sOptimumCheck = sOptimumCheck _
                & "iIndexToHighestScore(W)       " _
                & Right("00" & CStr(iIndexToHighestScore(3)), 2) _
                & "  " & Right("      " & CStr(myHighestScore(3)), 5) & vbCrLf
                sOptimumCheck = sOptimumCheck _
                & "iIndexToHighestMakeable(E)    " _
                & Right("00" & CStr(iIndexToHighestMakeable(1)), 2) _
                & "  " & Right("      " & CStr(myHighestMakeable(1)), 5) & vbCrLf
                sOptimumCheck = sOptimumCheck _
                & "iIndexToHighestMakeable(W)    " _
                & Right("00" & CStr(iIndexToHighestMakeable(3)), 2) _
                & "  " & Right("      " & CStr(myHighestMakeable(3)), 5) & vbCrLf

                ' The result is signed for hands 0 and 2. If N/S hold a positive bid of 420,
                ' bcontinue(0) and bcontinue(2) are False, giving "420". If E/W hold it, the
                ' result is "-420". If N/S made the last sacrifice at 300, their side still has
                ' bcontinue True, giving "-300". If E/W made it, the result is "300".
                If bDealPassedOut(ii) Then
                    sOptimum(ii) = "0"
                ElseIf iHighestMakeableLevelBidder Mod 2 = 0 And (bcontinue(0) Or bcontinue(2)) Then ' north south
                    sOptimum(ii) = CStr(-iHighestPresentBid)
                ElseIf iHighestMakeableLevelBidder Mod 2 = 0 And Not (bcontinue(0) Or bcontinue(2)) Then ' east west
                    sOptimum(ii) = CStr(iHighestPresentBid)
                ElseIf iHighestMakeableLevelBidder Mod 2 = 1 And (bcontinue(1) Or bcontinue(3)) Then ' east west
                    sOptimum(ii) = CStr(iHighestPresentBid)
                ElseIf iHighestMakeableLevelBidder Mod 2 = 1 And Not (bcontinue(1) Or bcontinue(3)) Then ' nord south
                    sOptimum(ii) = CStr(-iHighestPresentBid)
                Else
                    sOptimum(ii) = "err"
                End If
                sOptimumCheck = sOptimumCheck _
                    & "iHighestBidder: " & iHighestMakeableLevelBidder & vbCrLf
                sOptimumCheck = sOptimumCheck _
                    & "***************************************" & vbCrLf

            End If
        Next ii

        ' Dumps every deal's score tables and bidding walk, built up in myCalcOptimum.
        If bSaveOptimumList Then
            Dim tex As String
            fnrew = sFileEventDumpPath & "\OptimumListVer2011.txt"
            tex = myDelDouble(fnrew)
            fftex = FreeFile()
            ' The old file is deleted first, then reopened for output, so each run replaces the
            ' dump instead of appending to it.
            If File.Exists(tex) Then Kill(tex)
            FileOpen(fftex, tex, OpenMode.Output)
            PrintLine(fftex, myCalcOptimum)
            FileClose(fftex)
        End If

        ' Dumps the compact per-deal summary of best slots, scores and final bidder.
        If bSaveOptimumCheck Then
            Dim tex As String
            fnrew = sFileEventDumpPath & "\OptimumCheckVer2011.txt"
            tex = myDelDouble(fnrew)
            fftex = FreeFile()
            If File.Exists(tex) Then Kill(tex)
            FileOpen(fftex, tex, OpenMode.Output)
            PrintLine(fftex, sOptimumCheck)
            FileClose(fftex)

        End If

        myfunc = "fCalcOptimumResultVer2011 run to end"
        fCalcOptimumResultVer2011 = True ' no error return value
        Exit Function

Pro_Error:
        ' Shows the deal index, the loop value i5 and the last breadcrumbs. Abort or any other
        ' answer returns False.
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & "at deal" & ii & vbCrLf & "ii:" & i5 & vbCrLf & myfunc & vbCrLf & vbCrLf & s,
                        myBTN, "VELTAZO informs error")
        Select Case theAns
            Case vbAbort
                Exit Function
            Case vbRetry
                ' Retry runs the failing statement again, and Ignore continues after it; either
                ' can raise the same error again.
                Resume
            Case vbIgnore
                Resume Next
            Case Else
                Exit Function
        End Select
        Exit Function
    End Function


#End Region

#Region "CountDealInfo"


    ''' <summary>
    ''' iFirst and iLast are 1-based deal numbers, inclusive. Returns True when all counts and
    ''' totals are filled; the DEBUG error box can make it return False.
    ''' </summary>
    Function CountDealInfo(ByRef iFirst As Integer, ByRef iLast As Integer, bdbg As Boolean) As Boolean
        Dim i1 As Integer, i2 As Integer, i3 As Integer
        Dim a(3) As Integer
        ' The six total arrays are reallocated to four entries each, one per hand, on every call.
        ReDim tHpointD(3), tHpoint(3), tHsingleton(3), tHvoid(3), tHevenDist(3), tH7orMore(3)
        CountDealInfo = False
        Dim s As String, ss As String
#If DEBUG Then
        On Error GoTo Pro_Error
#End If

        myRoutine = "CountDealInfo"
        myRoutine = "CountDealInfo first last: " & iFirst.ToString & " " & iLast.ToString
        Debug.WriteLineIf(bdbg, myRoutine)
        ' Converts the 1-based range to 0-based indexes: iFirst = 1 and iLast = 16 cover indexes
        ' 0..15.
        For i2 = iFirst - 1 To iLast - 1
            For i1 = 0 To 3
                For i3 = 0 To 3
                    ' Each card is one character of mCards, so the string length is the suit
                    ' length.
                    mSuitLen(i3, i1, i2) = Len(mCards(i3, i1, i2))
                    a(i3) = mSuitLen(i3, i1, i2)
                Next
                ss = "loop start " & i2 & "  " & i1 & "  " & i3
                ' The checks below read index 0 as the shortest suit and 3 as the longest.
                BubbleSort(a, Nothing, Nothing, Nothing, Nothing, Nothing)
                s = ""
                ss = "loop after sort " & i2 & "  " & i1 & "  " & i3
                For i3 = 0 To 3
                    mSuitLenSorted(i3, i1, i2) = a(i3)
                Next
                ' Sorted 2,2,4,5 (a 5-4-2-2 hand) passes the first test and 2,2,3,6 passes the
                ' second. Sorted 1,3,3,6 fails both, since the shortest suit is below 2.
                If (mSuitLenSorted(0, i1, i2) >= 2 And mSuitLenSorted(1, i1, i2) >= 2 And mSuitLenSorted(2, i1, i2) >= 3 And mSuitLenSorted(3, i1, i2) <= 5) _
                    Or (mSuitLenSorted(0, i1, i2) = 2 And mSuitLenSorted(1, i1, i2) = 2 And mSuitLenSorted(2, i1, i2) = 3 And mSuitLenSorted(3, i1, i2) = 6) _
                    Then
                    mHevenDist(i1, i2) = 1
                Else
                    mHevenDist(i1, i2) = 0
                End If
                ss = "loop after if  " & i2 & "  " & i1 & "  " & i3
                ' The counters are reset for each hand and deal before counting voids, singletons
                ' and suits of seven or more cards.
                mHvoid(i1, i2) = 0
                mHsingleton(i1, i2) = 0
                mH7orMore(i1, i2) = 0
                For i3 = 0 To 3
                    If mSuitLenSorted(i3, i1, i2) = 0 Then
                        mHvoid(i1, i2) = mHvoid(i1, i2) + 1
                    End If
                    If mSuitLenSorted(i3, i1, i2) = 1 Then
                        mHsingleton(i1, i2) = mHsingleton(i1, i2) + 1
                    End If
                    If mSuitLenSorted(i3, i1, i2) >= 7 Then
                        mH7orMore(i1, i2) = mH7orMore(i1, i2) + 1
                    End If
                Next
                ss = "after kk loop  " & i2 & "  " & i1 & "  " & i3
            Next
            ss = "after jj loop  " & i2 & "  " & i1 & "  " & i3
        Next
        ' The per-hand totals cover only the given range. mHpoint is read as already filled, since
        ' this function does not set it.
        For i1 = 0 To 3
            tHpoint(i1) = 0
            tHvoid(i1) = 0
            tHsingleton(i1) = 0
            tH7orMore(i1) = 0
            tHevenDist(i1) = 0
            For i2 = iFirst - 1 To iLast - 1
                ss = "in last  " & i2 & "  " & i1
                tHpoint(i1) = tHpoint(i1) + mHpoint(i1, i2)
                tHvoid(i1) = tHvoid(i1) + mHvoid(i1, i2)
                tHsingleton(i1) = tHsingleton(i1) + mHsingleton(i1, i2)
                tH7orMore(i1) = tH7orMore(i1) + mH7orMore(i1, i2)
                tHevenDist(i1) = tHevenDist(i1) + mHevenDist(i1, i2)
            Next
            ss = "after last  " & i2 & "  " & i1
            ' With iLast = iFirst - 1 the loops run no times and tDeals is 0, so the average below
            ' divides by zero.
            tDeals = 1 + iLast - iFirst
            ' Average points per deal: 160 total points over 16 deals gives 10.
            tHpointD(i1) = tHpoint(i1) / tDeals
        Next
        myRoutine = "CountDealInfo run to end"
        Debug.WriteLineIf(bdbg, myRoutine)
        CountDealInfo = True
        Exit Function
Pro_Error:
        ' ss holds the loop indexes last reached and myRoutine the routine name, both shown to the
        ' user. Retry, Ignore and Abort behave as in the function above.
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & ss, myBTN,
                        "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case vbAbort
                Exit Function
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
            Case Else
                Exit Function
        End Select
    End Function


#End Region
End Module
