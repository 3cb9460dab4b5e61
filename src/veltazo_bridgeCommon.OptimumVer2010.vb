' Computes each deal's optimum result and a hand-shortness count. myDpoints reads hand strings
' from mCards and scores the shortness of whichever pair holds or lacks a fit in the given suit.
' fCalcOptimumResultVer2010 walks the deals in the print window and reads trick counts per strain
' and seat from sMakeableData. For each side it finds the best-scoring contract and the contract
' with the most tricks, then prices the other side's best bid over them through CalcScore and
' fOptimumWrapper. It stores a North-South-view result in sOptimumVer2010 and each side's best
' contract score in iAmaxSCns and iAmaxSCew, and any error goes to one handler that reports the
' deal and a branch trace.
Partial Public Module veltazo_bridgeCommon

    ''' <summary>
    ''' Returns 0 for iSuit 4, a positive count when declarer and partner hold a fit in iSuit, the
    ''' negated count for the two opponents when the pair holds six or fewer, and 0 between those
    ''' cases. Each other suit adds 1 for a doubleton, 3 for a singleton and 5 for a void, judged on
    ''' the shorter of the two hands.
    ''' </summary>
    Public Function myDpoints(ByRef iSuit As Integer, _
                           ByRef iDeclarer As Integer, _
                           ByRef iDealDp As Integer) As Integer 'sums "half cards in 3 ss for NS
        'used to detect easy part 2 hands adding more than 5 to 7 carnd trick
        Dim iSkps1, y As Integer
        Dim r As Integer
        Dim iSmall As Integer
        Dim iH1 As Integer
        Dim myLa, myLb As Integer
        If iSuit = 4 Then
            Return 0
        End If
        ' The length of each hand string is taken as the number of cards held in that suit, with
        ' partner at (iDeclarer + 2) Mod 4.
        myLa = Len(mCards(iSuit, iDeclarer, iDealDp))
        myLb = Len(mCards(iSuit, (iDeclarer + 2) Mod 4, iDealDp))
        iSkps1 = myLa + myLb 'number of spades for NS
        ' With six or fewer cards between them the pair is short here, so the count switches to
        ' the seats at offsets 1 and 3 and is returned negated.
        If iSkps1 <= 6 Then
            myLa = Len(mCards(iSuit, (iDeclarer + 1) Mod 4, iDealDp))
            myLb = Len(mCards(iSuit, (iDeclarer + 3) Mod 4, iDealDp))
            iSkps1 = myLa + myLb
            r = 0
            For y = 0 To 3
                If y <> iSuit Then
                    ' iSkps1 is reused as one opponent's length in suit y, so the pair total
                    ' computed above does not survive the loop.
                    iSkps1 = Len(mCards(y, (iDeclarer + 1) Mod 4, iDealDp))
                    iH1 = Len(mCards(y, (iDeclarer + 3) Mod 4, iDealDp))
                    ' Only the shorter holding counts; e.g. lengths 4 and 1 give iSmall 1 and add
                    ' 3.
                    If iSkps1 > iH1 Then iSmall = iH1 Else iSmall = iSkps1
                    If iSmall = 2 Then
                        r += 1
                    ElseIf iSmall = 1 Then
                        r += 3
                    ElseIf iSmall = 0 Then
                        r += 5
                    End If
                Else

                End If
            Next
            Return -r
        ElseIf iSkps1 >= 8 And myLa >= 3 And myLb >= 3 _
            Or iSkps1 >= 9 And myLa >= 2 And myLb >= 2 Then
            r = 0
            For y = 0 To 3
                If y <> iSuit Then
                    iSkps1 = Len(mCards(y, iDeclarer, iDealDp))
                    iH1 = Len(mCards(y, (iDeclarer + 2) Mod 4, iDealDp))
                    ' Example: other suits where the shorter hand holds 2, 1 and 4 cards give 1 +
                    ' 3 + 0 = 4.
                    If iSkps1 > iH1 Then iSmall = iH1 Else iSmall = iSkps1
                    If iSmall = 2 Then
                        r += 1
                    ElseIf iSmall = 1 Then
                        r += 3
                    ElseIf iSmall = 0 Then
                        r += 5
                    End If
                Else

                End If
            Next
            Return r

        Else
            Return 0

        End If

    End Function

    ''' <summary>
    ''' Returns True only when the loop over every deal finishes. Results go into module arrays
    ''' indexed from 0 by deal.
    ''' </summary>
    Public Function fCalcOptimumResultVer2010() _
        As Boolean
        '2010 version implemented by GIB server and GIBgb.exe


        Dim i As Integer
        Dim bAllOK As Boolean
        Dim myResultL As Integer
        Dim myResultH As Integer
        Dim s As String
        ' rs(i) is set when any seat and strain of deal i holds "-" or "?" instead of a trick
        ' count.
        Dim rs(mXDeX - 1) As Boolean
        Dim ii As Integer
        Dim sv As String
        Dim myvns, myvew As Integer
        Dim D0, N0, E, W As Integer
        Dim bNSvul As Boolean
        Dim bEWvul As Boolean
        Dim iStrainRankNS As Integer
        Dim iStrainRankEW As Integer
        Dim iTricksNS(5) As Integer
        Dim myosNS As String
        Dim h0 As Integer
        Dim myosEW As String
        Dim h1 As Integer
        Dim iTricksEW(5) As Integer
        Dim myos000 As String
        Dim myos001 As String
        Dim h2, h3, h4, h5, h6, h7 As Integer
        Dim s3 As String
        Dim sd, se As Integer
        Dim isacrHighNS, isacrOPTNS As Integer
        Dim isacrHIGHew, isacrOptEW As Integer
        Dim etc As Integer
        Dim bNShasBest As Boolean
        Dim s4 As String = ""

        Dim myErrLoc As String = "fCalcOptimumResultVer2010"
        bAllOK = False

        On Error GoTo myErrLbl3

        For ii = 0 To mXDeX - 1
            rs(ii) = False
        Next
        For i = 0 To mXDeX - 1

            myErrLoc = "Calcoptimum result start Deal= " & i

            ' Only indices iDealsToPrintBeg - 1 through iDealsToPrintBeg + iDealsToPrint - 2 are
            ' computed; e.g. a start of 1 and a count of 16 gives indices 0 to 15.
            If i < iDealsToPrintBeg - 1 _
                            Or i > iDealsToPrintBeg + iDealsToPrint - 2 Then
                sOptimumVer2010(i) = sNotCalculated
            Else
                Dim bPassedOut As Boolean = True
                myErrLoc = "Calcoptimum calc NS highest Deal= " & i
                ' dealNo2Vuln takes the one-based deal number. myVUstr(3) makes both sides
                ' vulnerable, myVUstr(1) only NS and myVUstr(2) only EW.
                sv = dealNo2Vuln(i + 1)
                If sv = myVUstr(3) Or sv = myVUstr(1) Then
                    bNSvul = True
                Else
                    bNSvul = False

                End If
                If sv = myVUstr(3) Or sv = myVUstr(2) Then
                    bEWvul = True
                Else
                    bEWvul = False

                End If
                ' -9999 sits below every score, so the first comparison in each max search always
                ' wins.
                myvns = -9999
                myvew = myvns
                myosNS = "?"
                myosEW = "?"
                isacrHighNS = myvns
                isacrHIGHew = myvns
                isacrOPTNS = myvns
                isacrOptEW = myvns

                For ii = 5 To 1 Step -1 'strains reversed: C, D, H, S, then NT

                    ' Columns 1 and 2 of sMakeableData feed iTricksNS and columns 3 and 4 feed
                    ' iTricksEW. An unreadable entry counts as 0 tricks.
                    If sMakeableData(ii, 1, i) <> "-" _
                            And sMakeableData(ii, 1, i) <> "?" Then
                        D0 = CShort(sMakeableData(ii, 1, i))
                    Else
                        D0 = 0
                        rs(i) = True

                    End If
                    If sMakeableData(ii, 2, i) <> "-" _
                            And sMakeableData(ii, 2, i) <> "?" Then
                        E = CShort(sMakeableData(ii, 2, i))
                    Else
                        E = 0
                        rs(i) = True

                    End If
                    ' veltazoSwap is called when E is at least D0, and whatever D0 then holds is
                    ' stored as the side's count for this strain.
                    If E >= D0 Then veltazoSwap(D0, E)
                    iTricksNS(ii) = D0

                    If sMakeableData(ii, 3, i) <> "-" _
                               And sMakeableData(ii, 3, i) <> "?" Then
                        N0 = CShort(sMakeableData(ii, 3, i))
                    Else
                        N0 = 0
                        rs(i) = True

                    End If
                    If sMakeableData(ii, 4, i) <> "-" _
                            And sMakeableData(ii, 4, i) <> "?" Then
                        W = CShort(sMakeableData(ii, 4, i))
                    Else
                        W = 0
                        rs(i) = True

                    End If
                    If W >= N0 Then veltazoSwap(N0, W)
                    iTricksEW(ii) = N0

                Next 'strains in contract loop via ii
                ' If neither side reaches seven tricks in any strain, no contract makes and the
                ' deal is set to 0 at the end.
                For ii = 1 To 5
                    If iTricksNS(ii) >= 7 Then bPassedOut = False
                    If iTricksEW(ii) >= 7 Then bPassedOut = False
                Next
                ' h4 and h5 become each side's best contract score. h2/h6 hold the tricks and
                ' h3/h7 the strain rank (6 - ii, so clubs 1 up to NT 5) of that contract.
                h4 = -9999
                h5 = -9999

                For ii = 5 To 1 Step -1
                    ' myContract holds one strain letter per index, in the same order as ii.
                    s3 = Mid(myContract, ii, 1)
                    D0 = iTricksNS(ii)
                    If D0 >= 7 Then
                        ' The contract is bid at exactly the level made (tricks - 6). Strains that
                        ' do not make get -3800, so they win only when nothing makes.
                        h0 = CalcScore(s3, bNSvul, D0 - 6, D0, False, False)
                    Else
                        h0 = -3800

                    End If
                    ' Using >= with a descending ii sends a tie to the higher-ranked strain; e.g.
                    ' equal scores in spades (ii 2) and NT (ii 1) pick NT with h3 5.
                    If h0 >= h4 Then
                        h4 = h0
                        h2 = iTricksNS(ii)
                        h3 = 6 - ii
                        myos000 = s3
                    End If

                    W = iTricksEW(ii)
                    If W >= 7 Then
                        h1 = CalcScore(s3, bEWvul, W - 6, W, False, False)
                    Else
                        h1 = -3800

                    End If
                    If h1 >= h5 Then
                        h5 = h1
                        h6 = iTricksEW(ii)
                        h7 = 6 - ii
                        myos001 = s3
                    End If

                Next

                myvns = -9999
                myvew = myvns
                ' This second search ranks by trick count rather than score, again breaking ties
                ' toward the higher strain.
                For ii = 5 To 1 Step -1
                    s3 = Mid(myContract, ii, 1)
                    If iTricksNS(ii) >= myvns Then
                        myvns = iTricksNS(ii)
                        myosNS = s3
                        iStrainRankNS = 6 - ii
                    End If
                    If iTricksEW(ii) >= myvew Then
                        myvew = iTricksEW(ii)
                        myosEW = s3
                        iStrainRankEW = 6 - ii
                    End If

                Next
                'For comparison calculate optimum for largest vn1
                If myvns <= 6 Then
                    sd = -3800
                Else
                    sd = CalcScore(myosNS, bNSvul, myvns - 6, myvns, False, False)
                End If
                'For comparison calculate optimum for largest vw1
                If myvew <= 6 Then
                    se = -3800
                Else
                    se = CalcScore(myosEW, bEWvul, myvew - 6, myvew, False, False)
                End If

                bNShasBest = False

                ' The side bidding first is the one with more tricks in its longest strain. Equal
                ' tricks go to the higher strain, and equal strains go to the dealer's side, read
                ' through dealNo2Dealer(i - 1).
                If myvns > myvew Then 'NS have higher card count of NS EW
                    bNShasBest = True
                ElseIf myvns = myvew Then 'High NS holding is bid first
                    If iStrainRankNS > iStrainRankEW Then
                        bNShasBest = True
                    ElseIf iStrainRankNS = iStrainRankEW Then
                        s = UCase(dealNo2Dealer(i - 1))
                        If s = "N" Or s = "S" Then bNShasBest = True
                    End If
                End If

                If bNShasBest Then
                    s4 = "bNShasBest " & bNShasBest
                    ' isacrOPTNS is EW's best score from bidding over NS's best-scoring contract.
                    ' It stays -9999 when no bid is possible, as over 7NT.
                    isacrOPTNS = -9999

                    If h2 = 13 And h3 = 5 Then
                        isacrOPTNS = -9999
                        s4 = "7nt NS opt isacroptNS: " & isacrOPTNS & vbCrLf
                    ElseIf h2 = 13 Then
                        s4 = " seven NS opt" & vbCrLf
                        For ii = 1 To 5 - h3
                            s3 = Mid(myContract, ii, 1)
                            etc = CalcScore(s3, bEWvul, 7, iTricksEW(ii), True, False)
                            s4 = s4 & ii & " " & etc & " " & isacrOPTNS & vbCrLf
                            If etc > isacrOPTNS Then
                                isacrOPTNS = etc
                            End If
                        Next
                    Else
                        ' A higher-ranked EW strain can compete at the same trick count, otherwise
                        ' one trick more. E.g. NS 10 tricks in hearts (rank 3) against EW spades
                        ' (rank 4) passes 10, but against EW diamonds (rank 2) it passes 11.
                        If iStrainRankEW > h3 Then
                            s4 = "greater NS opt" & vbCrLf
                            isacrOPTNS = fOptimumWrapper(myosEW, bEWvul, h2, myvew)
                            s4 = s4 & "isacr: " & isacrOPTNS & vbCrLf
                        Else
                            s4 = "equal NS opt" & vbCrLf
                            isacrOPTNS = fOptimumWrapper(myosEW, bEWvul, 1 + h2, myvew)
                            s4 = s4 & "isacrOPTNS: " & isacrOPTNS & vbCrLf
                        End If
                    End If
                    ' The same pricing is repeated against the NS contract with the most tricks
                    ' (myvns, iStrainRankNS) rather than the best score.
                    isacrHighNS = -9999
                    If myvns = 13 And iStrainRankNS = 5 Then
                        isacrHighNS = -9999
                        s4 = "7nt NS high isacrhighNS: " & isacrHighNS & vbCrLf
                    ElseIf myvns = 13 Then
                        s4 = " seven NS high" & vbCrLf
                        For ii = 1 To 5 - iStrainRankNS
                            s3 = Mid(myContract, ii, 1)
                            etc = CalcScore(s3, bEWvul, 7, iTricksEW(ii), True, False)
                            s4 = s4 & ii & " " & etc & " " & isacrHighNS & vbCrLf
                            If etc > isacrHighNS Then
                                isacrHighNS = etc
                            End If
                        Next
                    Else
                        If iStrainRankEW > iStrainRankNS Then
                            s4 = "greater NS high" & vbCrLf
                            isacrHighNS = fOptimumWrapper(myosEW, bEWvul, myvns, myvew)
                            s4 = s4 & "high ns " & isacrHighNS & vbCrLf
                        Else
                            s4 = "equal NS high" & vbCrLf
                            isacrHighNS = fOptimumWrapper(myosEW, bEWvul, 1 + myvns, myvew)
                            s4 = s4 & "high ns " & isacrHighNS & vbCrLf
                        End If
                    End If
                    ' If bidding on would cost EW more than NS's best score, NS keeps h4;
                    ' otherwise the lower of sd and -isacrHighNS is taken. Example: h4 420 and
                    ' isacrOPTNS -500 give 420. With isacrOPTNS -300, isacrHighNS -300 and sd 420
                    ' the result is 300.
                    If -isacrOPTNS > h4 Then
                        myResultL = h4
                    Else
                        If -isacrHighNS < sd Then
                            myResultL = -isacrHighNS
                        Else
                            myResultL = sd
                        End If
                    End If
                Else 'EW opt leads
                    ' This mirrors the NS branch with the sides swapped. NS's best bid is priced
                    ' against EW's best-scoring contract and against EW's longest one.
                    isacrOptEW = -9999
                    If h6 = 13 And h7 = 5 Then 'if 7nt is best for the side that bids first
                        isacrOptEW = -9999
                    Else
                        If h6 = 13 Then
                            For ii = 1 To 5 - h7
                                s3 = Mid(myContract, ii, 1)
                                etc = CalcScore(s3, bNSvul, 7, iTricksNS(ii), True, False)
                                If etc > isacrOptEW Then
                                    isacrOptEW = etc
                                End If
                            Next
                        Else
                            If iStrainRankNS > h7 Then
                                isacrOptEW = fOptimumWrapper(myosNS, bNSvul, h6, myvns)
                                s4 = s4 & "isacr: " & isacrOptEW & vbCrLf
                            Else
                                s4 = "equal EW opt" & vbCrLf
                                isacrOptEW = fOptimumWrapper(myosNS, bNSvul, 1 + h6, myvns)
                                s4 = s4 & "isacr: " & isacrOptEW & vbCrLf
                            End If
                        End If
                    End If
                    isacrHIGHew = -9999
                    If myvew = 13 And iStrainRankEW = 5 Then
                        isacrHIGHew = -9999
                        s4 = "7nt ew high isacrhighew: " & isacrHIGHew & vbCrLf
                    ElseIf myvew = 13 Then
                        s4 = " seven ew high" & vbCrLf
                        For ii = 1 To 5 - iStrainRankEW
                            s3 = Mid(myContract, ii, 1)
                            etc = CalcScore(s3, bNSvul, 7, iTricksNS(ii), True, False)
                            s4 = s4 & ii & " " & etc & " " & isacrHIGHew & vbCrLf
                            If etc > isacrHIGHew Then
                                isacrHIGHew = etc
                            End If
                        Next
                    Else
                        If iStrainRankNS > iStrainRankEW Then
                            s4 = "greater ew high" & vbCrLf
                            isacrHIGHew = fOptimumWrapper(myosNS, bNSvul, myvew, myvns)
                            s4 = s4 & "high ew " & isacrHIGHew & vbCrLf
                        Else
                            s4 = "equal ew high" & vbCrLf
                            isacrHIGHew = fOptimumWrapper(myosNS, bNSvul, 1 + myvew, myvns)
                            s4 = s4 & "high ew " & isacrHIGHew & vbCrLf
                        End If
                    End If
                    ' Here myResultL is from EW's view: h5, or else the lower of se and
                    ' -isacrHIGHew.
                    If -isacrOptEW > h5 Then
                        myResultL = h5
                    Else
                        If -isacrHIGHew < se Then
                            myResultL = -isacrHIGHew
                        Else
                            myResultL = se
                        End If
                    End If
                    s4 = s4 & "compareok" & vbCrLf
                    s4 = s4 & "still in if"
                End If
                s4 = s4 & "here we are"
                ' Negating the EW-view result keeps sOptimumVer2010 in North-South terms, positive
                ' when NS score.
                If bNShasBest Then
                    myResultH = myResultL
                Else
                    myResultH = -myResultL
                End If
                sOptimumVer2010(i) = CStr(myResultH)
                ' -3800 means no contract for the side reaches seven tricks, and it is stored as
                ' 0.
                If h4 = -3800 Then
                    iAmaxSCns(i) = 0
                Else
                    iAmaxSCns(i) = h4
                End If
                If h5 = -3800 Then
                    iAmaxSCew(i) = 0
                Else
                    iAmaxSCew(i) = h5
                End If
                ' A passed-out deal overrides the value just stored.
                If bPassedOut Then
                    sOptimumVer2010(i) = "0"
                End If
            End If
        Next
        myErrLoc = "fCalcOptimumResultVer2010 run to end"
        bAllOK = True
        Return bAllOK

myErrLbl3:
        ' s4 carries a trace of the last pricing branch taken, so the message shows which path was
        ' running when the error occurred.
        theAns = MsgBox(Err.Description & myErrPr & _
            vbCrLf & "at deal" & i & vbCrLf & "ii:" & ii & myErrLoc & vbCrLf & s4, myBTN, _
            "VELTAZO informs error in: " & myErrLoc)
        ' Abort falls through and returns False; Retry reruns the failing statement and Ignore
        ' carries on after it.
        Select Case theAns

            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

        Return bAllOK

    End Function
End Module
