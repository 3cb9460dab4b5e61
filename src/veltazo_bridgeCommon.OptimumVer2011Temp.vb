' Computes an optimum score for each deal in the print range and stores it as text in
' sOptimumVer2011Temp, with the sign taken from North-South's side. For each such deal, the best
' trick counts per strain for each side come from sMakeableData. CalcScore turns those counts into
' two tables that hold a score for every level and strain. The code scans these tables for each
' side's highest score, its highest makeable score and the cheapest sacrifices placed above them.
' The dealer and the comparison of the two best scores decide which side's sequence is used to
' settle the result. Deals outside the range get sNotCalculated, and failStep/failtest record
' progress for the error message.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Module veltazo_bridgeCommon

    ''' <summary>
    ''' Returns True once every deal has been handled. The False set at the start is what remains if
    ''' the error handler ends with Abort, or with any answer other than Retry or Ignore.
    ''' </summary>
    Public Function fCalcOptimumResultVer2011temp() As Boolean

        Dim bIsVulNS, bIsVulEW As Boolean
        Dim iOptimumScore As Integer

        Dim ii, iTricksA, iTricksB As Integer
        ' Set per deal whenever any seat has a numeric trick entry, but nothing below reads it.
        Dim undertricks(mXDeX - 1) As Boolean
        Dim iForIndex, i, iii As Integer
        Dim teststr, sReturnResult, sOptimumTemp, optVuln As String
        ' The tables have 35 slots each, one per pair of level 1..7 and strain 1..5, placed by
        ' fGetIndexToiScoreFortricks. They are filled again for every deal in range, before the
        ' scans read them.
        Dim iScoreNSTemp(34) As Integer
        Dim iScoreEWTemp(34) As Integer
        Dim iSideTricks, iIndexToMakeable, iSlamLevel As Integer
        Dim iTricksNS(5) As Integer
        Dim iTricksEW(5) As Integer
        Dim sStrain As String
        Dim iScore As Integer

        Dim myHand As String = ""
        Dim failStep, failtest As String

        ' True when neither side can take 7 or more tricks in any strain, which forces the stored
        ' result to 0.
        Dim bDealPassedOut(mXDeX - 1) As Boolean

        Dim iHighestScoreNS, iHighestScoreEW, iHighestMakeableNS, iHighestMakeableEW As Integer
        Dim iIndexToHighestScoreNS, iIndexToHighestScoreEW, iIndexToHighestMakeableNS, iIndexToHighestMakeableEW As Integer
        Dim iFirstSacrificeByNS, iSecondSacrificeByNS, iIndexToFirstSacrificeByNS, iIndexToSecondSacrificeByNS As Integer
        Dim iFirstSacrificeByEW, iSecondSacrificeByEW, iIndexToFirstSacrificeByEW, iIndexToSecondSacrificeByEW As Integer
        Dim bMakeableFound, bSacrificeCalc, bMakeCalc, bEqualScores, sacrificeFound As Boolean

        failtest = "fCalcOptimumResultVer2011temp"
        fCalcOptimumResultVer2011temp = False
        ' Any runtime error, such as CShort on a trick entry that is neither numeric nor "-" or
        ' "?", jumps to fail with ii and failStep available for the message.
        On Error GoTo fail

        sReturnResult = ""
        teststr = ""
        failStep = "start"
        failStep = "before for " & iDealsToPrintBeg - 1 & "   " & iDealsToPrintBeg + iDealsToPrint - 2
        For ii = 0 To mXDeX - 1
            failtest = "CalcoptimumNewIdeatemp for"

            undertricks(ii) = False
            sOptimumVer2011Temp(ii) = sNotCalculated
            ' The range is zero-based: with iDealsToPrintBeg = 3 and iDealsToPrint = 4, deals ii =
            ' 2..5 are processed. Continue For also skips all of the analysis after End If, so
            ' deals outside the range keep sNotCalculated.
            If ii < iDealsToPrintBeg - 1 Or ii > iDealsToPrintBeg + iDealsToPrint - 2 Then
                sOptimumVer2011Temp(ii) = sNotCalculated
                failStep = "första if " & iDealsToPrintBeg - 1 & "   " & iDealsToPrintBeg + iDealsToPrint - 2
                Continue For
            Else
                failStep = "rätt if"
                failtest = "CalcoptimumNewidea just begin"
                ' dealNo2Vuln and dealNo2Dealer are one-based, hence ii + 1. myVUstr(3) makes both
                ' sides vulnerable, myVUstr(1) only NS and myVUstr(2) only EW.
                optVuln = dealNo2Vuln(ii + 1)
                If optVuln = myVUstr(3) Or optVuln = myVUstr(1) Then
                    bIsVulNS = True
                Else
                    bIsVulNS = False
                End If
                If optVuln = myVUstr(3) Or optVuln = myVUstr(2) Then
                    bIsVulEW = True
                Else
                    bIsVulEW = False
                End If
                myHand = dealNo2Dealer(1 + ii)

                ' Seats 1 and 2 of sMakeableData form NS and seats 3 and 4 form EW. "-" and "?"
                ' count as 0 tricks, so a strain with no data cannot reach 7 tricks.
                For i = 5 To 1 Step -1
                    If sMakeableData(i, 1, ii) <> "-" And sMakeableData(i, 1, ii) <> "?" Then
                        iTricksA = CShort(sMakeableData(i, 1, ii))
                        undertricks(ii) = True
                    Else
                        iTricksA = 0
                    End If
                    If sMakeableData(i, 2, ii) <> "-" And sMakeableData(i, 2, ii) <> "?" Then
                        iTricksB = CShort(sMakeableData(i, 2, ii))
                        undertricks(ii) = True
                    Else
                        iTricksB = 0
                    End If
                    ' Only iTricksA is stored, so the side's count for this strain relies on
                    ' veltazoSwap leaving the larger of the two seats there when the second is
                    ' not below the first.
                    If iTricksB < iTricksA Then
                        'a<b
                    Else
                        ' For example, with 9 tricks for seat 1 and 10 for seat 2, iTricksB is not
                        ' below iTricksA, so the swap leaves 10 in iTricksA.
                        veltazoSwap(iTricksA, iTricksB)
                    End If
                    iTricksNS(i) = iTricksA
                    If sMakeableData(i, 3, ii) <> "-" And sMakeableData(i, 3, ii) <> "?" Then
                        iTricksA = CShort(sMakeableData(i, 3, ii))
                        undertricks(ii) = True
                    Else
                        iTricksA = 0
                    End If
                    If sMakeableData(i, 4, ii) <> "-" And sMakeableData(i, 4, ii) <> "?" Then
                        iTricksB = CShort(sMakeableData(i, 4, ii))
                        undertricks(ii) = True
                    Else
                        iTricksB = 0
                    End If
                    If iTricksB < iTricksA Then
                        'a<b
                    Else
                        veltazoSwap(iTricksA, iTricksB)
                    End If
                    iTricksEW(i) = iTricksA
                Next i

                ' For example, if the best count in every strain is 6 for NS and 5 for EW, the
                ' deal stays passed out.
                bDealPassedOut(ii) = True
                For i = 1 To 5
                    If iTricksNS(i) >= 7 Then
                        bDealPassedOut(ii) = False
                    End If
                    If iTricksEW(i) >= 7 Then
                        bDealPassedOut(ii) = False
                    End If
                Next i

                failStep = "before fill table with scores"
                sOptimumTemp = "deal " & VB.Right(" " & 1 + ii, 2) & " " & myHand & "   ID  ---NS-" & VB.Right("-" & CStr(bIsVulNS), 5) & "--  |  ---EW-" & VB.Right("-" & CStr(bIsVulEW), 5) & "--" & vbCrLf

                ' Each pass writes one NS and one EW score into the same slot iii, so both tables
                ' line up index by index for the comparisons below.
                For iForIndex = 1 To 7
                    For i = 5 To 1 Step -1
                        ' The strain letter is taken by position from myContract, so strain i here
                        ' matches index i of iTricksNS and iTricksEW.
                        sStrain = Mid(myContract, i, 1)
                        failStep = "selected suit " & sStrain
                        iii = fGetIndexToiScoreFortricks(iForIndex, sStrain)

                        sOptimumTemp = sOptimumTemp & "            " & VB.Right("00" & iii, 2) & "  "
                        failStep = "index= " & iii

                        iSideTricks = iTricksNS(i)
                        ' fCanBid returns a trick total, and iSlamLevel - 6 is the matching level.
                        ' Every level up to that one gets the score of that contract made with
                        ' those tricks. For example, a result of 10 gives levels 1 to 4 the score
                        ' of a 4-level contract with 10 tricks.
                        iSlamLevel = fCanBid(sStrain, iSideTricks)
                        If iForIndex <= (iSlamLevel - 6) Then
                            iScore = CalcScore(sStrain, bIsVulNS, iSlamLevel - 6, iSlamLevel, False, False)
                        Else
                            ' Levels above the biddable one are scored at the level actually
                            ' named, with the side's real trick count and the fifth argument set
                            ' to True.
                            iScore = CalcScore(sStrain, bIsVulNS, iForIndex, iSideTricks, True, False)
                        End If
                        iScoreNSTemp(iii) = iScore
                        sOptimumTemp = sOptimumTemp & iForIndex & sStrain & " " & VB.Right("  " & iSideTricks, 3) & VB.Right("       " & iScore, 7) & "  |  "
                        iSideTricks = iTricksEW(i)
                        iSlamLevel = fCanBid(sStrain, iSideTricks)
                        If iForIndex <= (iSlamLevel - 6) Then
                            iScore = CalcScore(sStrain, bIsVulEW, iSlamLevel - 6, iSlamLevel, False, False)
                        Else
                            iScore = CalcScore(sStrain, bIsVulEW, iForIndex, iSideTricks, True, False)
                        End If

                        iScoreEWTemp(iii) = iScore
                        sOptimumTemp = sOptimumTemp & iForIndex & sStrain & " " & VB.Right("  " & iSideTricks, 3) & VB.Right("       " & iScore, 7) & vbCrLf
                    Next i
                Next iForIndex
                sOptimumTemp = sOptimumTemp & "***********************************************" & vbCrLf
                sReturnResult = sReturnResult & sOptimumTemp
            End If

            ' The sentinels -9999 and index -1 remain when a scan finds nothing. An index of -1
            ' then makes the sacrifice scans below start at slot 0.
            iHighestScoreNS = -9999
            iHighestScoreEW = -9999
            iHighestMakeableNS = -9999
            iHighestMakeableEW = -9999

            iIndexToHighestScoreNS = -1
            iIndexToHighestScoreEW = -1
            iIndexToHighestMakeableNS = -1
            iIndexToHighestMakeableEW = -1

            ' The sacrifice values start at iNotCorrect, so only scores whose absolute value is
            ' below iNotCorrect replace it. An index of -1 marks that no sacrifice was found.
            iFirstSacrificeByNS = iNotCorrect
            iSecondSacrificeByNS = iNotCorrect
            iIndexToFirstSacrificeByNS = -1
            iIndexToSecondSacrificeByNS = -1

            iFirstSacrificeByEW = iNotCorrect
            iSecondSacrificeByEW = iNotCorrect
            iIndexToFirstSacrificeByEW = -1
            iIndexToSecondSacrificeByEW = -1

            bMakeableFound = False
            ' The scan runs downward and stops at the first positive score, so it keeps the
            ' highest index that NS can make. If all scores are 0 or negative, the sentinels
            ' remain.
            For i = UBound(iScoreNSTemp) To LBound(iScoreNSTemp) Step -1
                If iScoreNSTemp(i) > 0 Then
                    iHighestMakeableNS = iScoreNSTemp(i)
                    iIndexToHighestMakeableNS = i
                    bMakeableFound = True
                End If
                If bMakeableFound Then
                    Exit For
                End If
            Next i

            bMakeableFound = False
            For i = UBound(iScoreEWTemp) To LBound(iScoreEWTemp) Step -1
                If iScoreEWTemp(i) > 0 Then
                    iHighestMakeableEW = iScoreEWTemp(i)
                    iIndexToHighestMakeableEW = i
                    bMakeableFound = True
                End If
                If bMakeableFound Then
                    Exit For
                End If
            Next i

            ' With >=, ties go to the later index. For example, scores of 620 at slots 18 and 23
            ' give index 23.
            For i = LBound(iScoreNSTemp) To UBound(iScoreNSTemp)
                If iScoreNSTemp(i) >= iHighestScoreNS Then
                    iHighestScoreNS = iScoreNSTemp(i)
                    iIndexToHighestScoreNS = i
                End If
            Next i

            For i = LBound(iScoreEWTemp) To UBound(iScoreEWTemp)
                If iScoreEWTemp(i) >= iHighestScoreEW Then
                    iHighestScoreEW = iScoreEWTemp(i)
                    iIndexToHighestScoreEW = i
                End If
            Next i

            ' Among the slots above NS's best score, the smallest absolute EW score is taken as
            ' the cheapest EW sacrifice. When the best is at the last slot (34), the loop does not
            ' run and the value stays iNotCorrect.
            For i = 1 + iIndexToHighestScoreNS To UBound(iScoreNSTemp)
                failStep = "sacrifices if possible EW first"
                If Math.Abs(iScoreEWTemp(i)) < iFirstSacrificeByEW Then
                    iFirstSacrificeByEW = Math.Abs(iScoreEWTemp(i))
                End If
            Next i
            sacrificeFound = False
            ' The downward scan finds the highest slot holding that absolute value. For example,
            ' EW scores of -500, -300 and -800 above slot 20 select the -300 slot.
            For i = UBound(iScoreNSTemp) To 1 + iIndexToHighestScoreNS Step -1
                If Math.Abs(iScoreEWTemp(i)) = iFirstSacrificeByEW Then
                    iIndexToFirstSacrificeByEW = i
                    sacrificeFound = True
                End If
                If sacrificeFound Then
                    ' The negation records the sacrifice from NS's side. With the example above,
                    ' -300 becomes 300.
                    iFirstSacrificeByEW = -iScoreEWTemp(iIndexToFirstSacrificeByEW)
                End If
                If sacrificeFound Then
                    Exit For
                End If
            Next i

            failStep = "sacrifices if possible ns first"
            ' This mirrors the EW search: the cheapest NS sacrifice is taken above EW's
            ' best-scoring slot and stored negated.
            For i = 1 + iIndexToHighestScoreEW To UBound(iScoreEWTemp)
                failStep = "sacrifices if possible ns first " & i
                If Math.Abs(iScoreNSTemp(i)) < iFirstSacrificeByNS Then
                    iFirstSacrificeByNS = Math.Abs(iScoreNSTemp(i))
                End If
            Next i
            failStep = "sacrifices if possible ns first  AAA"
            sacrificeFound = False
            For i = UBound(iScoreEWTemp) To 1 + iIndexToHighestScoreEW Step -1
                failStep = "sacrifices if possible ns first  AAA " & i
                If Math.Abs(iScoreNSTemp(i)) = iFirstSacrificeByNS Then
                    iIndexToFirstSacrificeByNS = i
                    sacrificeFound = True
                End If
                failStep = "sacrifices if possible ns first  AAA index " & iIndexToFirstSacrificeByNS
                If sacrificeFound Then
                    iFirstSacrificeByNS = -iScoreNSTemp(iIndexToFirstSacrificeByNS)
                End If
                If sacrificeFound Then
                    Exit For
                End If
            Next i

            failStep = "sacrifices if possible ew second"
            ' The second sacrifices use the same search, but start above each side's highest
            ' makeable slot instead of its highest scoring slot.
            For i = 1 + iIndexToHighestMakeableNS To UBound(iScoreNSTemp)
                If Math.Abs(iScoreEWTemp(i)) < iSecondSacrificeByEW Then
                    iSecondSacrificeByEW = Math.Abs(iScoreEWTemp(i))
                End If
            Next i
            sacrificeFound = False
            For i = UBound(iScoreNSTemp) To 1 + iIndexToHighestMakeableNS Step -1
                If Math.Abs(iScoreEWTemp(i)) = iSecondSacrificeByEW Then
                    iIndexToSecondSacrificeByEW = i
                    sacrificeFound = True
                End If
                If sacrificeFound Then
                    iSecondSacrificeByEW = -iScoreEWTemp(iIndexToSecondSacrificeByEW)
                End If
                If sacrificeFound Then
                    Exit For
                End If
            Next i

            failStep = "sacrifices if possible ns second"
            For i = 1 + iIndexToHighestMakeableEW To UBound(iScoreEWTemp)
                If Math.Abs(iScoreNSTemp(i)) < iSecondSacrificeByNS Then
                    iSecondSacrificeByNS = Math.Abs(iScoreNSTemp(i))
                End If
            Next i
            sacrificeFound = False
            For i = UBound(iScoreEWTemp) To 1 + iIndexToHighestMakeableEW Step -1
                If Math.Abs(iScoreNSTemp(i)) = iSecondSacrificeByNS Then
                    iIndexToSecondSacrificeByNS = i
                    sacrificeFound = True
                End If
                If sacrificeFound Then
                    iSecondSacrificeByNS = -iScoreNSTemp(iIndexToSecondSacrificeByNS)
                End If
                If sacrificeFound Then
                    Exit For
                End If
            Next i
            bSacrificeCalc = False

            bMakeCalc = False
            ' When both best scores sit in the same slot, the dealer decides. N or S takes the
            ' making side's path and E or W the sacrificing path. Any other dealer value sets
            ' neither flag.
            If iIndexToHighestScoreNS = iIndexToHighestScoreEW Then
                bEqualScores = True

                If myHand = "N" Or myHand = "S" Then
                    bMakeCalc = True
                ElseIf myHand = "E" Or myHand = "W" Then
                    bSacrificeCalc = True
                End If
            Else
                ' Otherwise the larger best score wins. For example, NS 620 at slot 23 against EW
                ' 420 at slot 21 selects the making path.
                If iHighestScoreNS > iHighestScoreEW Then 'SAME SCORE NEVER SACRIFICES
                    bMakeCalc = True
                Else
                    If iHighestScoreEW > iHighestScoreNS Then
                        bSacrificeCalc = True
                    Else
                        ' With equal scores in different slots, the higher slot wins, matching the
                        ' >= tie rule used in the scans.
                        If iHighestScoreNS = iHighestScoreEW Then
                            If iIndexToHighestScoreNS > iIndexToHighestScoreEW Then
                                bMakeCalc = True
                            Else
                                If iIndexToHighestScoreEW > iIndexToHighestScoreNS Then
                                    bSacrificeCalc = True
                                End If
                            End If
                        Else
                            MsgBox("logical error in optimize" & vbCrLf & "for " & 1 + ii, MsgBoxStyle.OkOnly, "info optimize 2011temperror")
                        End If
                    End If
                End If
            End If
            ' teststr collects one block per deal with each side's candidate slots and scores. It
            ' also notes when both flags or neither flag is set.
            teststr = teststr & "deal " & VB.Right(" " & 1 + ii, 2) _
                & " " & myHand & " NS:" & VB.Left(CStr(bIsVulNS) & " ", 5) & " EW:" & VB.Left(CStr(bIsVulEW) & " ", 5) & "  ID  SCORE" & vbCrLf
            teststr = teststr & "iIndexToHighestScoreNS       " & VB.Right("00" & iIndexToHighestScoreNS, 2) & "  " & VB.Right("      " & iHighestScoreNS, 5) & vbCrLf
            teststr = teststr & "iIndexToFirstSacrificeByEW   " & VB.Right("00" & iIndexToFirstSacrificeByEW, 2) & "  " & VB.Right("      " & iFirstSacrificeByEW, 5) & vbCrLf
            teststr = teststr & "iIndexToHighestMakeableNS    " & VB.Right("00" & iIndexToHighestMakeableNS, 2) & "  " & VB.Right("      " & iHighestMakeableNS, 5) & vbCrLf
            teststr = teststr & "iIndexToSecondSacrificeByEW  " & VB.Right("00" & iIndexToSecondSacrificeByEW, 2) & "  " & VB.Right("      " & iSecondSacrificeByEW, 5) & vbCrLf
            If bSacrificeCalc Then
                teststr = teststr & "-------NS must sacrifice--------------" & vbCrLf
            Else
                teststr = teststr & "-------EW must sacrifice--------------" & vbCrLf
            End If
            teststr = teststr & "iIndexToHighestScoreEW       " & VB.Right("00" & iIndexToHighestScoreEW, 2) & "  " & VB.Right("      " & iHighestScoreEW, 5) & vbCrLf
            teststr = teststr & "iIndexToFirstSacrificeByNS   " & VB.Right("00" & iIndexToFirstSacrificeByNS, 2) & "  " & VB.Right("      " & iFirstSacrificeByNS, 5) & vbCrLf
            teststr = teststr & "iIndexToHighestMakeableEW    " & VB.Right("00" & iIndexToHighestMakeableEW, 2) & "  " & VB.Right("      " & iHighestMakeableEW, 5) & vbCrLf
            teststr = teststr & "iIndexToSecondSacrificeByNS  " & VB.Right("00" & iIndexToSecondSacrificeByNS, 2) & "  " & VB.Right("      " & iSecondSacrificeByNS, 5) & vbCrLf
            If Not (bSacrificeCalc Or bMakeCalc) Or (bSacrificeCalc And bMakeCalc) Then
                teststr = teststr & "*****error in sacrificecalculation****"
            Else
                teststr = teststr & "**************************************" & vbCrLf
            End If

            ' A passed-out deal scores 0 whatever the flags say.
            If bDealPassedOut(ii) Then
                iOptimumScore = 0
                iIndexToMakeable = iNotCorrect
            Else
                If bMakeCalc Then
                    iOptimumScore = iHighestScoreNS
                    iIndexToMakeable = iIndexToHighestScoreNS

                    ' The steps alternate between sacrifice and make. For example, with NS best
                    ' 620, EW sacrifice 500, NS makeable 620 and second sacrifice 500, the result
                    ' goes 620, 500, 620, 500. Each later step is tried only if the one before it
                    ' changed the result.
                    If iFirstSacrificeByEW < iOptimumScore Then
                        iOptimumScore = iFirstSacrificeByEW
                        iIndexToMakeable = iIndexToFirstSacrificeByEW
                        If iHighestMakeableNS > iOptimumScore Then
                            iOptimumScore = iHighestMakeableNS
                            iIndexToMakeable = iIndexToHighestMakeableNS
                            If iSecondSacrificeByEW < iOptimumScore Then
                                iOptimumScore = iSecondSacrificeByEW
                                iIndexToMakeable = iIndexToSecondSacrificeByEW
                            End If
                        End If
                    End If

                    ' Any positive EW score at or above the chosen slot that is smaller than the
                    ' result lowers it. This loop starts at iIndexToMakeable, so that index must
                    ' not be -1 here.
                    For i = iIndexToMakeable To UBound(iScoreEWTemp)
                        If iScoreEWTemp(i) > 0 And iScoreEWTemp(i) < iOptimumScore Then
                            iOptimumScore = iScoreEWTemp(i)
                        End If
                    Next i
                Else
                    If bSacrificeCalc Then
                        iOptimumScore = iHighestScoreEW
                        iIndexToMakeable = iIndexToHighestScoreEW

                        If iFirstSacrificeByNS < iOptimumScore Then
                            iOptimumScore = iFirstSacrificeByNS
                            iIndexToMakeable = iIndexToFirstSacrificeByNS
                            If iHighestMakeableEW > iOptimumScore Then
                                iOptimumScore = iHighestMakeableEW
                                iIndexToMakeable = iIndexToHighestMakeableEW
                                If iSecondSacrificeByNS < iOptimumScore Then
                                    iOptimumScore = iSecondSacrificeByNS
                                    iIndexToMakeable = iIndexToSecondSacrificeByNS
                                End If
                            End If
                        End If

                        ' This is the mirror for the sacrificing path. NS's positive scores above
                        ' the chosen slot can lower EW's result before the sign is flipped.
                        For i = iIndexToMakeable To UBound(iScoreNSTemp)
                            If iScoreNSTemp(i) > 0 And iScoreNSTemp(i) < iOptimumScore Then
                                iOptimumScore = iScoreNSTemp(i)
                            End If
                        Next i
                        ' The negation keeps the stored value on NS's side, so an EW gain of 500
                        ' is stored as -500.
                        iOptimumScore = -iOptimumScore
                    End If
                End If
            End If
            ' If the deal is in range but neither flag was set and the deal is not passed out,
            ' iOptimumScore still holds the value from the previous deal.
            sOptimumVer2011Temp(ii) = CStr(iOptimumScore)

        Next ii
        failtest = "fCalcOptimumResultVer2011temp run to end"
        fCalcOptimumResultVer2011temp = True
        Exit Function
' The message shows the deal index ii, the inner loop index i, and the last failtest/failStep
' markers. myBTN sets which buttons are offered.
fail:
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf _
            & "at deal" & ii & vbCrLf & "ii:" & i _
            & vbCrLf & failtest & vbCrLf & vbCrLf & failStep, myBTN, "VELTAZO informs error")
        ' Retry runs the failing statement again, and Ignore continues after it. Abort and any
        ' other answer fall through and leave the function returning False.
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
    End Function

End Module
