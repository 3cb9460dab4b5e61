' For each deal in the print range, reads the makeable-tricks table, finds the highest-scoring and
' the most-tricks contract for NS and for EW, and weighs the leading side's contract against the
' other side outbidding it. The chosen score is stored as text in sOptimumOriginal. The two suit
' loops fill per-deal arrays (iAmax* for the best score, iAbest* for the most tricks), and the
' decision block only reads them afterwards. Suit position k is turned into a letter through the
' module-level myContract string. Every score comes from CalcScore, and fOptimumWrapper maps
' required and makeable trick counts onto its arguments.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Module veltazo_bridgeCommon
    
    ' fGetIndexToiScoreFortricks' error box, shown once, and its result
    Private bIndexErrorShown As Boolean
    Private iScoreTabIndex As Integer

    ''' <summary>
    ''' Returns True only when the deal loop reaches its end; Abort in the handler leaves with the
    ''' default False. veltazo_error.myRoutine is updated before each stage so the error box names
    ''' the stage that failed.
    ''' </summary>
    Public Function fCalcOptimumResult_original() As Boolean

        Dim k As Integer 'layer of calculations

        Dim myLvlL As Integer
        Dim myLvlR As Integer
        Dim myNScanmake As Integer
        Dim myEWcanmake As Integer

        Dim ThedealNo As Integer  'to count dealnumbers

        Dim sSuitx As String

        Dim iTemp As Integer
        Dim iTemp1 As Integer

        Dim imom As Integer
        Dim imaxew As Integer
        ' One flag per deal index, cleared just below. It is set when any of the deal's 20 table
        ' cells (5 suits by 4 columns) holds "-" or "?".
        Dim bMissingTricks(mXDeX - 1) As Boolean
        'temporaries
        Dim iTargetLevel As Integer
        Dim myMiN As Integer
        Const myMnS As Integer = 5

        Dim sTempVul As String
        Dim bIsNSVul As Boolean
        Dim bIsEWVul As Boolean
        Dim sSuitTemp As String
        Dim sSuitNS As String
        Dim sSuitEW As String
        Dim iTempX As Integer
        Dim iOptimum As Integer 'result for the current deal
        Dim iBestContractScore As Integer
        Dim myNSoptimumIndB As Integer
        Dim bIsItNSItem As Boolean
        Dim bDecidedDealResult As Boolean

        veltazo_error.myRoutine = "CalcOptimumResult"
        On Error GoTo ErrorHandler
        For k = 0 To mXDeX - 1
            bMissingTricks(k) = False
        Next k
        ThedealNo = 0

        Do
            veltazo_error.myRoutine = "Calcoptimum result start Deal= " & ThedealNo
            ' Deal indices are zero-based here while the range start is compared one lower. With
            ' iDealsToPrintBeg = 3 and iDealsToPrint = 4, indices 2 to 5 are computed and all
            ' others get sNotCalculated.
            If ThedealNo < iDealsToPrintBeg - 1 Or ThedealNo > iDealsToPrintBeg + iDealsToPrint - 2 Then
                sOptimumOriginal(ThedealNo) = sNotCalculated
                GoTo 1000
            End If

            veltazo_error.myRoutine = "Calcoptimum calc NS highest Deal= " & ThedealNo

            iTemp = -99
            imom = 0
            myMiN = myMnS
            ' dealNo2Vuln takes a one-based deal number, hence the +1. NS is vulnerable on entries
            ' 3 or 1 of myVUstr and EW on entries 3 or 2, so entry 3 makes both sides vulnerable.
            sTempVul = dealNo2Vuln(ThedealNo + 1)
            If sTempVul = myVUstr(3) Or sTempVul = myVUstr(1) Then
                bIsNSVul = True
            Else
                bIsNSVul = False
            End If
            If sTempVul = myVUstr(3) Or sTempVul = myVUstr(2) Then
                bIsEWVul = True
            Else
                bIsEWVul = False
            End If
            ' The -9999 sentinels are below any trick count or score, so the first suit visited (k
            ' = 5) always seeds both the most-tricks and the max-score entries.
            iAmaxSCns_orig(ThedealNo) = -9999
            iAmaxSCnsTricks(ThedealNo) = -9999
            iAmaxSCnsSuit(ThedealNo) = -9999
            iAbestSCns(ThedealNo) = -9999
            iAbestSCnsTricks(ThedealNo) = -9999
            iAbestSCnsSuit(ThedealNo) = -9999
            iAmaxSCew_orig(ThedealNo) = -9999
            iAmaxSCewTricks(ThedealNo) = -9999
            iAmaxSCewSuit(ThedealNo) = -9999
            iAbestSCew(ThedealNo) = -9999
            iAbestSCewTricks(ThedealNo) = -9999
            iAbestSCewSuit(ThedealNo) = -9999

            ' Columns 1 and 2 are the two NS hands, and only the larger count is used. A "-" or
            ' "?" counts as 0 tricks and marks the deal as missing.
            For k = 5 To 1 Step -1

                If sMakeableData(k, 1, ThedealNo) <> "-" And sMakeableData(k, 1, ThedealNo) <> "?" Then
                    myNScanmake = CShort(sMakeableData(k, 1, ThedealNo))
                Else
                    myNScanmake = 0
                    bMissingTricks(ThedealNo) = True
                End If
                If sMakeableData(k, 2, ThedealNo) <> "-" And sMakeableData(k, 2, ThedealNo) <> "?" Then
                    myEWcanmake = CShort(sMakeableData(k, 2, ThedealNo))
                Else
                    myEWcanmake = 0
                    bMissingTricks(ThedealNo) = True
                End If
                ' veltazoSwap is called whenever the first column is not larger, and from here on
                ' only myNScanmake is read.
                If myNScanmake <= myEWcanmake Then
                    Call veltazoSwap(myNScanmake, myEWcanmake)
                End If
                sSuitTemp = Mid(myContract, k, 1)
                veltazo_error.myRoutine = "CalcOptimum result "
                ' Seven or more tricks are scored at level tricks-6, so 10 tricks gives level 4.
                ' One to six tricks are scored as a level-1 contract with that many tricks, and 0
                ' scores 0 without calling CalcScore.
                If myNScanmake >= 7 Then
                    iTempX = CalcScore(sSuitTemp, bIsNSVul, myNScanmake - 6, myNScanmake, veltazo_OSinfo.bIsOSnt4, False)
                Else
                    If myNScanmake = 0 Then
                        iTempX = 0
                    Else
                        iTempX = CalcScore(sSuitTemp, bIsNSVul, 1, myNScanmake, veltazo_OSinfo.bIsOSnt4, False)
                    End If
                End If


                'first switch tricks
                If myNScanmake > iAbestSCnsTricks(ThedealNo) Then
                    iAbestSCnsTricks(ThedealNo) = myNScanmake
                    iAbestSCnsSuit(ThedealNo) = k
                Else
                    If myNScanmake = iAbestSCnsTricks(ThedealNo) Then
                        If k < iAbestSCnsSuit(ThedealNo) Then
                            iAbestSCnsSuit(ThedealNo) = k
                            iAbestSCnsTricks(ThedealNo) = myNScanmake
                        End If
                    End If
                End If


                'then switch score
                If iTempX > iAmaxSCns_orig(ThedealNo) Then
                    iAmaxSCnsTricks(ThedealNo) = myNScanmake
                    iAmaxSCns_orig(ThedealNo) = iTempX
                    iAmaxSCnsSuit(ThedealNo) = k
                Else
                    If iTempX = iAmaxSCns_orig(ThedealNo) Then
                        If iAmaxSCnsSuit(ThedealNo) = 5 And k = 4 Then iAmaxSCnsSuit(ThedealNo) = 4
                        If iAmaxSCnsSuit(ThedealNo) = 3 And k = 2 Then iAmaxSCnsSuit(ThedealNo) = 2
                    End If
                End If
            Next
            'store optimum trick
            sSuitTemp = Mid(myContract, iAbestSCnsSuit(ThedealNo), 1)
            myNScanmake = iAbestSCnsTricks(ThedealNo)
            If myNScanmake >= 7 Then
                iAbestSCns(ThedealNo) = CalcScore(sSuitTemp, bIsNSVul, myNScanmake - 6, myNScanmake, veltazo_OSinfo.bIsOSnt4, False)
            Else
                iAbestSCns(ThedealNo) = CalcScore(sSuitTemp, bIsNSVul, 1, myNScanmake, veltazo_OSinfo.bIsOSnt4, False)
            End If
            ' The EW pass mirrors the NS pass, using columns 3 and 4, bIsEWVul and the ...ew
            ' arrays. myLvlL and myLvlR hold trick counts, and the larger count ends up in myLvlL.
            veltazo_error.myRoutine = "Calcoptimum calc NS highest Deal= " & ThedealNo
            iTemp1 = -99
            imaxew = 0
            iTargetLevel = myMnS
            For k = 5 To 1 Step -1

                If sMakeableData(k, 3, ThedealNo) <> "-" And sMakeableData(k, 3, ThedealNo) <> "?" Then
                    myLvlL = CShort(sMakeableData(k, 3, ThedealNo))
                Else
                    myLvlL = 0
                    bMissingTricks(ThedealNo) = True
                End If
                If sMakeableData(k, 4, ThedealNo) <> "-" And sMakeableData(k, 4, ThedealNo) <> "?" Then
                    myLvlR = CShort(sMakeableData(k, 4, ThedealNo))
                Else
                    myLvlR = 0
                    bMissingTricks(ThedealNo) = True
                End If
                If myLvlL <= myLvlR Then
                    Call veltazoSwap(myLvlL, myLvlR)
                End If
                sSuitTemp = Mid(myContract, k, 1)

                If myLvlL >= 7 Then
                    iTempX = CalcScore(sSuitTemp, bIsEWVul, myLvlL - 6, myLvlL, veltazo_OSinfo.bIsOSnt4, False)
                Else
                    If myLvlL = 0 Then
                        iTempX = 0
                    Else
                        iTempX = CalcScore(sSuitTemp, bIsEWVul, 1, myLvlL, veltazo_OSinfo.bIsOSnt4, False)
                    End If
                End If
                'first switch tricks
                If myLvlL > iAbestSCewTricks(ThedealNo) Then
                    iAbestSCewTricks(ThedealNo) = myLvlL
                    iAbestSCewSuit(ThedealNo) = k
                Else
                    If myLvlL = iAbestSCewTricks(ThedealNo) Then
                        If k < iAbestSCewSuit(ThedealNo) Then
                            iAbestSCewSuit(ThedealNo) = k
                            iAbestSCewTricks(ThedealNo) = myLvlL
                        End If
                    End If
                End If

                'then switch score
                If iTempX > iAmaxSCew_orig(ThedealNo) Then
                    iAmaxSCewTricks(ThedealNo) = myLvlL
                    iAmaxSCew_orig(ThedealNo) = iTempX
                    iAmaxSCewSuit(ThedealNo) = k
                Else
                    If iTempX = iAmaxSCew_orig(ThedealNo) Then
                        If iAmaxSCewSuit(ThedealNo) = 5 And k = 4 Then iAmaxSCewSuit(ThedealNo) = 4
                        If iAmaxSCewSuit(ThedealNo) = 3 And k = 2 Then iAmaxSCewSuit(ThedealNo) = 2
                    End If
                End If
            Next
            sSuitTemp = Mid(myContract, iAbestSCewSuit(ThedealNo), 1)
          
            myLvlL = iAbestSCewTricks(ThedealNo)
            If myLvlL >= 7 Then
                iAbestSCew(ThedealNo) = CalcScore(sSuitTemp, bIsEWVul, myLvlL - 6, myLvlL, veltazo_OSinfo.bIsOSnt4, False)
            Else
                iAbestSCew(ThedealNo) = CalcScore(sSuitTemp, bIsEWVul, 1, myLvlL, veltazo_OSinfo.bIsOSnt4, False)
            End If
            ' At this point imom and imaxew still hold the 0 set at the start of this deal,
            ' because the decision below has not run yet.
            veltazoMain.bOK = write_log(False, sLogFileN_6, "Deal: " & ThedealNo & "   NSmax: " & imom & "  EWmax: " & imaxew)

            ' True when the max-score contract also takes at least as many tricks as the
            ' most-tricks contract. It selects between the simple branches and the branches that
            ' also weigh the most-tricks contract.
            Dim bMaxScoreHasMostTricks As Boolean
            If iAmaxSCns_orig(ThedealNo) >= iAbestSCns(ThedealNo) And iAmaxSCnsTricks(ThedealNo) >= iAbestSCnsTricks(ThedealNo) Then
                bMaxScoreHasMostTricks = True
            Else
                bMaxScoreHasMostTricks = False
            End If
            Dim bMaxScoreHasMostTricksEW As Boolean
            If iAmaxSCew_orig(ThedealNo) >= iAbestSCew(ThedealNo) And iAmaxSCewTricks(ThedealNo) >= iAbestSCewTricks(ThedealNo) Then
                bMaxScoreHasMostTricksEW = True
            Else
                bMaxScoreHasMostTricksEW = False
            End If


            'this is where the decision is made
            bDecidedDealResult = False
            ' X = -X holds only for 0, so an NS max score of zero fixes the optimum at 0 and skips
            ' side selection.
            If iAmaxSCns_orig(ThedealNo) = -iAmaxSCns_orig(ThedealNo) Then
                iOptimum = iAmaxSCns_orig(ThedealNo)

                bDecidedDealResult = True
            Else
                ' NS leads when both max scores are positive and NS has more tricks, or equal
                ' tricks with the lower suit position. NS also leads when NS is positive and EW
                ' negative. EW leads when NS is negative and EW positive.
                If iAmaxSCns_orig(ThedealNo) > 0 And iAmaxSCew_orig(ThedealNo) > 0 Then
                    If iAmaxSCnsTricks(ThedealNo) > iAmaxSCewTricks(ThedealNo) Then
                        bIsItNSItem = True
                    ElseIf iAmaxSCnsTricks(ThedealNo) = iAmaxSCewTricks(ThedealNo) Then
                        'results are the same, then the one with the lowest hierarchy
                        If iAmaxSCnsSuit(ThedealNo) < iAmaxSCewSuit(ThedealNo) Then
                            bIsItNSItem = True
                        Else
                            bIsItNSItem = False
                        End If
                    Else
                        bIsItNSItem = False
                    End If

                ElseIf iAmaxSCns_orig(ThedealNo) > 0 And iAmaxSCew_orig(ThedealNo) < 0 Then
                    bIsItNSItem = True
                Else
                    If iAmaxSCns_orig(ThedealNo) < 0 And iAmaxSCew_orig(ThedealNo) > 0 Then
                        bIsItNSItem = False
                    End If
                End If
            End If


            If bDecidedDealResult = False Then 'so it is not a tie
                veltazo_error.myRoutine = "Calcoptimum calc not tie for deal= " & ThedealNo

                ' EW may outbid the NS contract. If EW's suit position is lower than NS's, EW bids
                ' at the same level, otherwise one level higher. The EW score is negated to stay
                ' on the NS side. Example: NS takes 10 tricks at position 4; EW at position 2 bids
                ' level 4, while EW at position 5 bids level 5. A bid that would need 14 tricks
                ' gives iNotCorrect.
                If bIsItNSItem = True And bMaxScoreHasMostTricks = True Then
                    imom = iAmaxSCns_orig(ThedealNo)
                    sSuitEW = Mid(myContract, iAmaxSCewSuit(ThedealNo), 1)
                    iTemp = iAmaxSCnsTricks(ThedealNo)
                    iTemp1 = iAmaxSCewTricks(ThedealNo)

                    If iAmaxSCewSuit(ThedealNo) < iAmaxSCnsSuit(ThedealNo) Then
                        imaxew = -CalcScore(sSuitEW, bIsEWVul, iTemp - 6, iTemp1, True, False)
                    Else
                        If iTemp + 1 < 14 Then
                            imaxew = -CalcScore(sSuitEW, bIsEWVul, iTemp + 1 - 6, iTemp1, True, False)
                        Else
                            imaxew = iNotCorrect
                        End If
                    End If

                    ' Takes the smaller of the NS contract and the EW outbid, since the EW choice
                    ' lowers the NS result.
                    If imaxew < imom Then
                        iOptimum = imaxew
                    Else
                        iOptimum = imom
                    End If

                ElseIf bIsItNSItem = False And bMaxScoreHasMostTricksEW = True Then
                    'If EW passes, what would happen ?
                    imaxew = -iAmaxSCew_orig(ThedealNo)

                    sSuitNS = Mid(myContract, iAmaxSCnsSuit(ThedealNo), 1)
                    iTemp1 = iAmaxSCewTricks(ThedealNo)
                    iTemp = iAmaxSCnsTricks(ThedealNo)
                    If iAmaxSCnsSuit(ThedealNo) < iAmaxSCewSuit(ThedealNo) Then
                        imom = CalcScore(sSuitNS, bIsNSVul, iTemp1 - 6, iTemp, True, False)
                    ElseIf iTemp1 + 1 < 14 Then
                        imom = CalcScore(sSuitNS, bIsNSVul, iTemp1 + 1 - 6, iTemp, True, False)
                    Else
                        imom = -9999
                    End If

                    If imom > imaxew Then
                        iOptimum = imom
                    Else
                        iOptimum = imaxew
                    End If

                ElseIf bIsItNSItem = True Then
                    imom = iAmaxSCns_orig(ThedealNo)
                    iBestContractScore = iAbestSCns(ThedealNo)

                    sSuitEW = Mid(myContract, iAmaxSCewSuit(ThedealNo), 1)
                    iTemp = iAmaxSCnsTricks(ThedealNo)
                    iTemp1 = iAmaxSCewTricks(ThedealNo)
                    If iAmaxSCewSuit(ThedealNo) < iAmaxSCnsSuit(ThedealNo) Then
                        imaxew = -CalcScore(sSuitEW, bIsEWVul, iTemp - 6, iTemp1, True, False)
                    Else
                        If iTemp + 1 < 14 Then
                            imaxew = -CalcScore(sSuitEW, bIsEWVul, iTemp + 1 - 6, iTemp1, True, False)
                        Else
                            imaxew = iNotCorrect
                        End If
                    End If

                    iTemp = iAbestSCnsTricks(ThedealNo)

                    If iAbestSCewSuit(ThedealNo) < iAbestSCnsSuit(ThedealNo) Then
                        myNSoptimumIndB = -CalcScore(sSuitEW, bIsEWVul, iTemp - 6, iTemp1, True, False)
                    Else
                        If iTemp + 1 < 14 Then
                            myNSoptimumIndB = -CalcScore(sSuitEW, bIsEWVul, iTemp + 1 - 6, iTemp1, True, False)
                        Else
                            myNSoptimumIndB = iNotCorrect
                        End If
                    End If

                    ' Worked case: imom 420, imaxew 300, iBestContractScore 450, myNSoptimumIndB
                    ' 500. Since 300 < 420 and 450 > 300, the larger of 450 and 500 is taken,
                    ' giving 500. If iBestContractScore does not exceed imaxew the result is
                    ' imaxew, and if imaxew is not below imom the result is imom.
                    If imaxew < imom Then
                        If iBestContractScore > imaxew Then
                            'compare current use with best use
                            If myNSoptimumIndB < iBestContractScore Then
                                iOptimum = iBestContractScore
                            Else
                                iOptimum = myNSoptimumIndB
                            End If
                        Else
                            iOptimum = imaxew
                        End If
                    Else
                        iOptimum = imom
                    End If

                ElseIf bIsItNSItem = False Then
                    'if EW passes
                    imaxew = -iAmaxSCew_orig(ThedealNo)
                    myNSoptimumIndB = -iAbestSCew(ThedealNo)

                    sSuitNS = Mid(myContract, iAmaxSCnsSuit(ThedealNo), 1)
                    iTemp1 = iAmaxSCewTricks(ThedealNo)
                    iTemp = iAmaxSCnsTricks(ThedealNo)
                    If iAmaxSCnsSuit(ThedealNo) < iAmaxSCewSuit(ThedealNo) Then
                        imom = CalcScore(sSuitNS, bIsNSVul, iTemp1 - 6, iTemp, True, False)
                    Else
                        If iTemp1 + 1 < 14 Then
                            imom = CalcScore(sSuitNS, bIsNSVul, iTemp1 + 1 - 6, iTemp, True, False)
                        Else
                            imom = -9999
                        End If
                    End If

                    iTemp1 = iAbestSCewTricks(ThedealNo)
                    If iAbestSCnsSuit(ThedealNo) < iAbestSCewSuit(ThedealNo) Then
                        iBestContractScore = CalcScore(sSuitNS, bIsNSVul, iTemp1 - 6, iTemp, True, False)
                    Else
                        If iTemp1 + 1 < 14 Then
                            iBestContractScore = CalcScore(sSuitNS, bIsNSVul, iTemp1 + 1 - 6, iTemp, True, False)
                        Else
                            iBestContractScore = -9999
                        End If
                    End If

                    ' When NS's competition beats the EW contract and the EW most-tricks score is
                    ' below it, the smaller of iBestContractScore and myNSoptimumIndB is taken.
                    ' Otherwise the result is imom, and when NS cannot beat the EW contract it is
                    ' imaxew.
                    If imom > imaxew Then
                        If myNSoptimumIndB < imom Then
                            If iBestContractScore > myNSoptimumIndB Then
                                iOptimum = myNSoptimumIndB
                            Else
                                iOptimum = iBestContractScore
                            End If
                        Else
                            iOptimum = imom
                        End If
                    Else
                        iOptimum = imaxew
                    End If
                End If
            End If

            veltazo_error.myRoutine = "Calcoptimum calc almost ready deal= " & ThedealNo
            ' Any missing cell in the deal reports "?" whatever value was computed.
            If bMissingTricks(ThedealNo) = True Then
                sOptimumOriginal(ThedealNo) = "?"
            Else
                sOptimumOriginal(ThedealNo) = CStr(iOptimum)

            End If
1000:
            ' Skipped deals jump here, so the counter still advances for them.
            ThedealNo = ThedealNo + 1
        Loop Until ThedealNo > mXDeX - 1

        veltazo_error.myRoutine = "fCalcoptimumResult_original run to end"
        fCalcOptimumResult_original = True
        Exit Function

ErrorHandler: 
        ' myBTN decides which buttons appear. Abort returns False, Retry re-runs the failing
        ' statement, and Ignore continues after it. Any other answer falls through to the end of
        ' the function, which also returns False.
        veltazo_error.theAns = MsgBox(Err.Description & veltazo_error.myErrPr & vbCrLf & "at deal" & ThedealNo & vbCrLf & "ii:" & k & vbCrLf & sSuitx, veltazo_error.myBTN, "VELTAZO informs error in: " & veltazo_error.myRoutine)
        Select Case veltazo_error.theAns
            Case vbAbort
                Exit Function
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
    End Function

    ''' <summary>
    ''' The ByRef arguments are copied into locals, so CalcScore only ever receives the locals and
    ''' the caller's variables are not changed through these calls. The local myContract hides the
    ''' module-level string of the same name here.
    ''' </summary>
    Public Function fOptimumWrapper(ByRef sSU As String, ByRef bVU As Boolean, ByRef icontR As Integer, ByRef iCanMake As Integer) As Integer

        Dim myContract As String 'suit
        Dim bVul As Boolean
        Dim iContractRequired As Integer
        Dim iCanMakeL As Integer
        Dim imySubs As Integer
        Dim iRot As Integer
        Dim bHasScored As Boolean
        Dim bHasScored1 As Boolean
        Dim iScore As Integer
        myContract = sSU
        bVul = bVU
        iContractRequired = icontR
        iCanMakeL = iCanMake


        veltazo_error.myRoutine = "fOptimumWrapper"
        'the number calculated here is used for computations and not for output

        On Error GoTo ErrorHandler
        ' The -3800 survives only if the CalcScore call fails and Ignore is chosen, because Resume
        ' Next then skips the assignment.
        iScore = -3800

        ' The fifth CalcScore argument is True when fewer tricks are made than required. For
        ' example, requiring 10 and making 8 passes level 4, 8 tricks and True.
        If iContractRequired > iCanMakeL And iContractRequired >= 7 Then
            iRot = iContractRequired - 6
            bHasScored1 = True
            bHasScored = False
            iScore = CalcScore(myContract, bVul, iRot, iCanMakeL, bHasScored1, bHasScored)
        ElseIf iContractRequired <= iCanMakeL And iContractRequired >= 7 Then
            iRot = iContractRequired - 6
            bHasScored = False
            bHasScored1 = False
            iScore = CalcScore(myContract, bVul, iRot, iCanMakeL, bHasScored, bHasScored1)
        ElseIf iContractRequired = 6 Then
            If iContractRequired > iCanMakeL Then
                iRot = 7
                imySubs = 13 + iCanMakeL - iContractRequired
                bHasScored1 = True
                bHasScored = False
                iScore = CalcScore(myContract, bVul, iRot, imySubs, bHasScored1, bHasScored)
            Else
                imySubs = iContractRequired - 5
                iRot = 1 + iCanMakeL
                bHasScored = False
                bHasScored1 = False
                iScore = CalcScore(myContract, bVul, imySubs, iRot, bHasScored, bHasScored1)
            End If

        Else
            ' A requirement below 6 gives a level of zero or less (5 gives -1), passed with True.
            iRot = iContractRequired - 6
            bHasScored1 = True
            bHasScored = False
            iScore = CalcScore(myContract, bVul, iRot, iCanMakeL, bHasScored1, bHasScored)
        End If

        ' A zero score opens a diagnostic box showing the inputs, but the zero is still returned.
        If iScore = 0 Then
            MsgBox(myContract & " " & bVul & "  " & iContractRequired & " " & iCanMakeL, MsgBoxStyle.OkOnly, "Wrapper error")
        End If
        fOptimumWrapper = iScore
        veltazo_error.myRoutine = "successfully out of foptimumwrapper"
        Exit Function

ErrorHandler: 
        ' Abort returns the Integer default 0, because the result has not been assigned when the
        ' error is raised.
        veltazo_error.theAns = MsgBox(Err.Description & veltazo_error.myErrPr & vbCrLf, veltazo_error.myBTN, "VELTAZO informs error in: " & veltazo_error.myRoutine)
        Select Case veltazo_error.theAns
            Case vbAbort
                Exit Function
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Maps a level from 1 to 7 and a suit letter to one of 35 indices, five per level with "N" at
    ''' offset 4 and "C" at offset 0. For example, level 3 "S" gives 5*2+3 = 13, and level 7 "N"
    ''' gives 34. The value is also kept in iScoreTabIndex.
    ''' </summary>
    Private Function fGetIndexToiScoreFortricks(ByRef iLevel As Integer, ByRef sSuitx As String) As Integer

        Dim i As Integer

        'first convert level to index
        'exit now if not reaching here
        On Error GoTo ErrorHandler
        ' Levels outside 1 to 7 return -1 without updating iScoreTabIndex.
        If iLevel <= 0 Or iLevel >= 8 Then
            fGetIndexToiScoreFortricks = -1
            Exit Function
        End If


        'then cross it with the suit
        Select Case sSuitx
            Case "N"
                iScoreTabIndex = 5 * (iLevel - 1) + 4
            Case "S"
                iScoreTabIndex = 5 * (iLevel - 1) + 3
            Case "H"
                iScoreTabIndex = 5 * (iLevel - 1) + 2
            Case "D"
                iScoreTabIndex = 5 * (iLevel - 1) + 1
            Case "C"
                iScoreTabIndex = 5 * (iLevel - 1) + 0
            ' Any other text, including lowercase letters, gives -1, because the Select Case
            ' compares the whole string.
            Case Else
                iScoreTabIndex = -1
        End Select

        fGetIndexToiScoreFortricks = iScoreTabIndex
        Exit Function
ErrorHandler:
        ' bIndexErrorShown is set only below and never cleared here, so after the first error later
        ' ones return without a message.
        If bIndexErrorShown = True Then
            Exit Function
        End If
        MsgBox("error in " & vbCrLf & "fGetIndexToiScoreFortricks" & "iLevel " & iLevel & " " & sSuitx & vbCrLf & Len(sSuitx), MsgBoxStyle.OkOnly, "veltazo info")
        bIndexErrorShown = True
    End Function

    ''' <summary>
    ''' iIndex is an Object, so \ and Mod are resolved at run time under Option Strict Off. Index 13
    ''' gives iLevelO 2 and iSub 5-3 = 2. Offset 4 maps to position 1 of myContract and offset 0 to
    ''' position 5, the reverse of fGetIndexToiScoreFortricks' offsets. The result is CShort of the
    ''' digits joined with that character, and a message box opens on every call.
    ''' </summary>
    Private Function fGetContractFromIndex(ByRef iIndex As Object) As Integer


        Dim iLevelO As Integer
        Dim iSub As Integer

        iLevelO = iIndex \ 5
        iSub = 5 - iIndex Mod 5
        fGetContractFromIndex = CShort(CStr(iLevelO) & Mid(myContract, iSub, 1))
        MsgBox("fGetContractFromIndex", MsgBoxStyle.OkOnly, "veltazo info")
    End Function

    ''' <summary>
    ''' Every branch assigns iCMK, so the result equals iCMK for any suit. The thresholds 12, 11,
    ''' 10, 9 and 7 only decide which branch is taken.
    ''' </summary>
    Private Function fCanBid(ByRef sSuity As String, ByRef iCMK As Integer) As Integer
        'returns the contract that can be bid for that hand
        If iCMK >= 12 Then
            fCanBid = iCMK
        Else
            If iCMK = 11 And (sSuity = "C" Or sSuity = "D") Then
                fCanBid = iCMK
            Else
                If iCMK >= 10 And (sSuity = "H" Or sSuity = "S") Then
                    fCanBid = iCMK
                ElseIf iCMK >= 9 And sSuity = "N" Then
                    fCanBid = iCMK
                ElseIf iCMK >= 7 Then
                    fCanBid = iCMK
                Else
                    fCanBid = iCMK
                End If
            End If
        End If
    End Function
End Module
