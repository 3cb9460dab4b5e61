' Formats per-seat hand statistics (average high-card points, voids, singletons, hands with a suit
' of seven or more, balanced hands) into fixed-width text rows, both for a range of deals and as
' totals set against expected counts. It also derives per-deal starting-score corrections when
' deals carry different numbers of results, and it finds the most common per-deal score sum to
' build TopScore labels. Every routine reads and writes module-level arrays and strings rather
' than parameters, so the source arrays must be filled before each call. makeInfoStringsSUM
' divides by totDeals, and fCalcMinscore expects iCountOfResults and iStartingScore to share
' bounds, one entry per deal.
Partial Public Module veltazo_bridgeCommon
#If 1 Then
    Public Function makeInfoStrings(ByRef iFirst As Integer, ByRef iLast As Integer, ByVal bdbg As Boolean) As Boolean
        Dim i As Integer, j As Integer
        Dim temp As String
        makeInfoStrings = False
        ' Any runtime error jumps to L0 and returns False. A deal count of 10000 or more makes the
        ' start column 5-j equal 0, and the Mid statement rejects that.
        On Error GoTo L0
        ' Both rows start as blanks, so each Mid assignment overwrites fixed columns. Text that
        ' does not fill its field leaves spaces on the left.
        sInfoRowLandscape_1 = Space(106)
        sInfoRowLandscape_2 = Space(106)
        sInfoRowPortrait_1 = ""
        sInfoRowPortrait_2 = ""
        If bLong Then
            Mid(sInfoRowLandscape_2, 4, 7) = "N/E/S/W"
        End If

        temp = CStr(1 + iLast - iFirst)
        j = Len(temp)
        ' The count is right-aligned to end at column 4. For iFirst=1 and iLast=16, "16" goes into
        ' columns 3–4.
        Mid(sInfoRowLandscape_1, 5 - j, j) = temp
        Mid(sInfoRowLandscape_1, 6, 5) = "deals"

        Mid(sInfoRowLandscape_1, 16, 5) = "N HPC"
        Mid(sInfoRowLandscape_1, 22, 5) = "E HPC"
        Mid(sInfoRowLandscape_1, 28, 5) = "S HPC"
        Mid(sInfoRowLandscape_1, 34, 5) = "W HPC"
        Mid(sInfoRowLandscape_1, 41, 13) = "|---Voids---|"
        Mid(sInfoRowLandscape_1, 56, 17) = "|--Singletons---|"
        Mid(sInfoRowLandscape_1, 75, 13) = "|- >=7suit -|"
        Mid(sInfoRowLandscape_1, 90, 17) = "|---Balanced----|"

        ' Keeps columns 16–106, so both versions of row 1 begin at the "N HPC" heading.
        sInfoRowPortrait_1 = Mid(sInfoRowLandscape_1, 16, 91)
        sInfoRowLandscape_1 = sInfoRowPortrait_1

        For i = 0 To 3
            temp = Format(tHpointD(i), "#0.00")
            j = Len(temp)
            ' Each value is right-aligned to end on its seat's column. For i=0, "10.25" ends at
            ' column 20, under "N HPC" in columns 16–20. Void counts for i=0 to 3 end at columns
            ' 43, 46, 49 and 52.
            Mid(sInfoRowLandscape_2, 15 + 6 * (i + 1) - j, j) = temp
            temp = CStr(tHvoid(i))
            j = Len(temp)
            Mid(sInfoRowLandscape_2, 41 + 3 * (i + 1) - j, j) = temp
            temp = CStr(tHsingleton(i))
            j = Len(temp)
            Mid(sInfoRowLandscape_2, 56 + 4 * (i + 1) - j, j) = temp
            temp = CStr(tH7orMore(i))
            j = Len(temp)
            Mid(sInfoRowLandscape_2, 75 + 3 * (i + 1) - j, j) = temp
            temp = CStr(tHevenDist(i))
            j = Len(temp)
            Mid(sInfoRowLandscape_2, 90 + 4 * (i + 1) - j, j) = temp
        Next

        ' Row 2 is trimmed the same way as row 1, so values stay under their headings.
        sInfoRowPortrait_2 = Mid(sInfoRowLandscape_2, 16, 91)
        sInfoRowLandscape_2 = sInfoRowPortrait_2
        Return True
' Reached only through On Error, since the success path has already returned True.
L0:
        Return False
    End Function
#End If
#If 1 Then
    Public Function makeInfoStringsSUM() As Boolean
        Dim i As Integer, j As Integer
        Dim temp As String
        makeInfoStringsSUM = False
        ' The rows are 110 wide so the "Balanced" heading at columns 92–110 fits exactly.
        sInfoRowStatistics_3 = Space(110)
        sInfoRowStatistics_4 = Space(110)
        sInfoRowStatistics_5 = Space(110)
        Mid(sInfoRowStatistics_3, 1, 14) = "Average/Totals"
        Mid(sInfoRowStatistics_4, 1, 13) = "Expected     "
        ' These are per-hand probabilities. Multiplied by totDeals, they give the expected number
        ' of hands of that shape for each seat.
        Const dHvoid As Double = 0.05106552
        Const dHsingleton As Double = 0.3079141
        Const dHevenDist As Double = 0.6382631
        Const dH7ormore As Double = 0.04032129

        temp = CStr(totDeals)
        j = Len(temp)
        Mid(sInfoRowStatistics_5, 5 - j, j) = temp
        Mid(sInfoRowStatistics_5, 6, 5) = "deals"

        For i = 0 To 3
            ' The average is the seat's total HCP divided by the deal count, written to totHpointD
            ' for use outside this routine too.
            totHpointD(i) = totHpoint(i) / totDeals
            temp = Format(totHpointD(i), "#0.00")
            j = Len(temp)
            Mid(sInfoRowStatistics_3, 16 + 6 * (i) + 5 - j, j) = temp
            temp = CStr(totHvoid(i))
            j = Len(temp)
            Mid(sInfoRowStatistics_3, 41 + 4 * (i) + 3 - j, j) = temp
            temp = CStr(totHsingleton(i))
            j = Len(temp)
            Mid(sInfoRowStatistics_3, 58 + 4 * (i) + 3 - j, j) = temp
            temp = CStr(totH7orMore(i))
            j = Len(temp)
            Mid(sInfoRowStatistics_3, 75 + 4 * (i) + 3 - j, j) = temp
            temp = CStr(totHevenDist(i))
            j = Len(temp)
            Mid(sInfoRowStatistics_3, 92 + 5 * (i) + 4 - j, j) = temp
            ' A full deck holds 40 HCP, so the expected average per seat is 10.
            temp = "10.00"
            j = Len(temp)
            Mid(sInfoRowStatistics_4, 16 + 6 * (i) + 5 - j, j) = temp
            ' Adding 0.499999 before CShort rounds the count up whenever its fraction exceeds
            ' about 0.000001. With 100 deals, 5.11 voids becomes 6, 30.79 singletons becomes 31
            ' and 4.03 seven-card suits becomes 5.
            temp = CStr(CShort(0.499999 + totDeals * dHvoid))
            j = Len(temp)
            Mid(sInfoRowStatistics_4, 41 + 4 * (i) + 3 - j, j) = temp
            temp = CStr(CShort(0.499999 + totDeals * dHsingleton))
            j = Len(temp)
            Mid(sInfoRowStatistics_4, 58 + 4 * (i) + 3 - j, j) = temp
            temp = CStr(CShort(0.499999 + totDeals * dH7ormore))
            j = Len(temp)
            Mid(sInfoRowStatistics_4, 75 + 4 * (i) + 3 - j, j) = temp
            temp = CStr(CShort(0.499999 + totDeals * dHevenDist))
            j = Len(temp)
            Mid(sInfoRowStatistics_4, 92 + 5 * (i) + 4 - j, j) = temp
        Next

        Mid(sInfoRowStatistics_5, 16, 5) = "N HPC"
        Mid(sInfoRowStatistics_5, 22, 5) = "E HPC"
        Mid(sInfoRowStatistics_5, 28, 5) = "S HPC"
        Mid(sInfoRowStatistics_5, 34, 5) = "W HPC"
        Mid(sInfoRowStatistics_5, 41, 15) = "|----Voids----|"
        Mid(sInfoRowStatistics_5, 58, 15) = "|--Singletons-|"
        Mid(sInfoRowStatistics_5, 75, 15) = "|-- >=7suit --|"
        Mid(sInfoRowStatistics_5, 92, 19) = "|----Balanced-----|"
        makeInfoStringsSUM = True
        Return makeInfoStringsSUM
    End Function
#End If
#If 1 Then
    Public Function fCalcMinscore(ByRef iSwitch As Integer) As Boolean
        Dim iResultCountI As Integer, iResultAmountI As Integer, iCorrection As Integer
        Dim i As Integer, j As Integer
        Dim bFound As Boolean
        Dim iDefaultScore As Integer
        Dim sRoutineInfo As String
        ' myRoutine names this routine in the error message at L0. myRoutinePrev, set on success,
        ' names the last routine that finished.
        myRoutine = "fCalcMinscore "
        On Error GoTo L0
        ' iswitch 1 means gets full scores 0
        ' iswitch 2 means only choose  -1
        If iSwitch = 1 Then
            ' An iSwitch other than 1 or 2 leaves the default at 0.
            iDefaultScore = 0
        ElseIf iSwitch = 2 Then
            iDefaultScore = -1
        End If
        fCalcMinscore = False
        ' iResultAmount collects the distinct results-per-deal counts starting at index 1. Index 0
        ' stays 0 and is never used as an amount, so UBound equals the number of distinct amounts.
        ReDim iResultAmount(1)
        iResultAmount(UBound(iResultAmount)) = iCountOfResults(LBound(iCountOfResults))
        For j = 1 + LBound(iCountOfResults) To UBound(iCountOfResults)
            bFound = False
            For i = LBound(iResultAmount) To UBound(iResultAmount)
                If iResultAmount(i) = iCountOfResults(j) Then bFound = True
            Next i
            If Not bFound Then
                ReDim Preserve iResultAmount(1 + UBound(iResultAmount))
                iResultAmount(UBound(iResultAmount)) = iCountOfResults(j)
            End If
        Next j
        ' iResultCount(k) becomes the number of deals whose result count equals iResultAmount(k).
        ReDim iResultCount(UBound(iResultAmount))
        For iResultCountI = 0 To UBound(iResultAmount)
            iResultCount(iResultCountI) = 0
        Next iResultCountI

        For j = LBound(iCountOfResults) To UBound(iCountOfResults)
            For i = LBound(iResultAmount) To UBound(iResultAmount)
                If iResultAmount(i) = iCountOfResults(j) Then iResultCount(i) = 1 + iResultCount(i)
            Next i
        Next j
        For i = LBound(iStartingScore) To UBound(iStartingScore)
            iStartingScore(i) = iDefaultScore
        Next i
        ' With one amount, every deal keeps the default starting score.
        If UBound(iResultAmount) = 1 Then
            sRoutineInfo = "Only one amount of results"
        ElseIf UBound(iResultAmount) = 2 Then
            sRoutineInfo = "Two different amount of results"
            ' The most frequent amount is the reference, and a tie in frequency picks the second
            ' amount. Deals with the other amount get the gap, positive when they have fewer
            ' results. With 12 deals of 13 results and 3 of 12, those 3 deals start at +1.
            iCorrection = Math.Abs(iResultAmount(1) - iResultAmount(2))
            If iResultCount(1) > iResultCount(2) Then
                iResultAmountI = iResultAmount(1)
                If iResultAmount(1) > iResultAmount(2) Then
                    iCorrection = iCorrection
                Else
                    iCorrection = 0 - iCorrection
                End If
            Else
                iResultAmountI = iResultAmount(2)
                If iResultAmount(1) > iResultAmount(2) Then
                    iCorrection = 0 - iCorrection
                Else
                    iCorrection = iCorrection
                End If
            End If
            For i = LBound(iStartingScore) To UBound(iStartingScore)
                ' iStartingScore's bounds are used to index iCountOfResults, so both arrays must
                ' cover the same deals.
                If iCountOfResults(i) <> iResultAmountI Then
                    iStartingScore(i) = iCorrection
                End If
            Next i
        ElseIf UBound(iResultAmount) = 3 Then
            sRoutineInfo = "Three different amount of results"
            MsgBox("This assumes that the most frequent scoreamount" & vbCrLf &
                   "has one bigger and one smaller scoreamount" & vbCrLf &
                   "e.g 9 deals with 12 scores, 2 deals with 13" & vbCrLf &
                   "scores and 4 deals with 11 scores" & vbCrLf &
                   vbCrLf &
                   "respective corrections are 0, -1 and +1", MsgBoxStyle.Exclamation, "check this")
            ' These three compare-and-swap steps sort the pairs by frequency in descending order.
            ' Index 1 then holds the most frequent amount.
            If iResultCount(2) < iResultCount(3) Then
                Call veltazoSwap(iResultAmount(2), iResultAmount(3))
                Call veltazoSwap(iResultCount(2), iResultCount(3))
            End If
            If iResultCount(1) < iResultCount(2) Then
                Call veltazoSwap(iResultAmount(1), iResultAmount(2))
                Call veltazoSwap(iResultCount(1), iResultCount(2))
            End If
            If iResultCount(2) < iResultCount(3) Then
                Call veltazoSwap(iResultAmount(2), iResultAmount(3))
                Call veltazoSwap(iResultCount(2), iResultCount(3))
            End If
            iResultAmountI = iResultAmount(1)
            Dim iResultAmountI3 As Integer
            If iResultAmount(2) > iResultAmount(3) Then
                iResultAmountI3 = iResultAmount(3)
            Else
                iResultAmountI3 = iResultAmount(2)
            End If
            ' The correction is always 1 whatever the real gap. The smaller of the two minority
            ' amounts gets +1 and the larger gets -1.
            iCorrection = 1

            For i = LBound(iStartingScore) To UBound(iStartingScore)
                If iCountOfResults(i) <> iResultAmountI Then
                    If iCountOfResults(i) = iResultAmountI3 Then
                        iStartingScore(i) = iCorrection
                    Else
                        iStartingScore(i) = 0 - iCorrection
                    End If
                End If
            Next i
        Else
            sRoutineInfo = "More than three different amount of results" & vbCrLf &
                        "Cannot calculatea"
            theAns = MsgBox("Cannot calculate this!" & vbCrLf &
                            "Too many different score amounts" & vbCrLf &
                            "for the deals (" & UBound(iResultAmount) & ")" & vbCrLf &
                            "Going to use Scorebridge as such if you click 'YES'" & vbCrLf &
                            "Is this way correct??", MsgBoxStyle.Question +
                                        MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Error")
            ' Answering No flags the error and returns False. Yes falls through and returns True
            ' with the default scores unchanged.
            If theAns = MsgBoxResult.No Then
                bHasError = True
                Return fCalcMinscore
            End If
        End If
        fCalcMinscore = True
        bHasError = False
        myRoutinePrev = myRoutine
        Return fCalcMinscore
L0:
        ' Abort sets bHasError and exits, returning False. Retry re-runs the failing statement,
        ' and Ignore continues with the next one.
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & "from: " & myRoutinePrev, myBTN, "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case MsgBoxResult.Abort : bHasError = True
                Exit Function
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
    End Function
#End If
#If 1 Then
    Public Function fForTopscore(ByVal bALL As Boolean, ByVal bdbg As Boolean) As Boolean
        Dim i As Integer, j As Integer, k As Integer
        Dim ar() As Integer, arc() As Integer
        Dim iMax As Integer
        Dim bNew As Boolean
        Dim temp As String
        ' do not use data that has problems!!!!!
        On Error GoTo 0
        ' Error trapping is off here, so any runtime error reaches the caller.
        fForTopscore = False
        If bdbg Then Debug.Print("iCdealmax   :" & iResults.GetUpperBound(1).ToString)
        If bdbg Then Debug.Print("iCresultMax :" & iResults.GetUpperBound(0).ToString)
        ' The first dimension of iResults indexes results and the second indexes deals. A result
        ' is added only when it is below iNotCorrect, so invalid entries do not count toward the
        ' sum.
        For i = 0 To iResults.GetUpperBound(1)
            iSumSC(i) = 0
            For j = 0 To iResults.GetUpperBound(0)
                If iResults(j, i) < iNotCorrect Then
                    iSumSC(i) = iSumSC(i) + iResults(j, i)
                End If
            Next
        Next i
        ' ar holds the distinct deal sums from index 1, and arc holds how many deals have each
        ' sum. Index 0 of both stays 0.
        ReDim ar(1) : ReDim arc(1)
        ar(1) = iSumSC(0)
        arc(1) = 1
        For i = 1 To iResults.GetUpperBound(1)
            bNew = True
            For j = LBound(ar) To UBound(ar)
                If iSumSC(i) = ar(j) Then
                    bNew = False
                    arc(j) = arc(j) + 1
                End If
            Next j
            If bNew Then
                ReDim Preserve ar(1 + UBound(ar)) : ReDim Preserve arc(1 + UBound(arc))
                ar(UBound(ar)) = iSumSC(i)
                arc(UBound(arc)) = 1
            End If
        Next i
        iMax = 0
        For j = LBound(arc) To UBound(arc)
            If iMax < arc(j) Then iMax = arc(j)
        Next j
        For j = LBound(ar) To UBound(ar)
            ' When several sums share the top frequency, the last one found wins. Index 0 can
            ' never match, because iMax is at least 1.
            If iMax = arc(j) Then iMaxScoreAmount = ar(j)
        Next j
        For i = 0 To iResults.GetUpperBound(1)
            ' Every deal's sum is replaced by that most common sum, so all deals get the same
            ' TopScore.
            iSumSC(i) = iMaxScoreAmount
            ' The top is 2*(sum-1), right-aligned in three characters and cut to its last three if
            ' longer. For a sum of 13, temp is " TopScore 24". ArRe gets its first five characters
            ' and ArSc its last seven.
            temp = " TopScore" & Right("   " & CStr(2 * (iSumSC(i) - 1)), 3)
            ArRe(i, 1) = Left(temp, 5)
            ArSc(i, 1) = Right(temp, 7)
        Next i
        If bdbg Then Debug.Print("fortopscore succesfully to end")
        fForTopscore = True
        Exit Function
    End Function
#End If
End Module
