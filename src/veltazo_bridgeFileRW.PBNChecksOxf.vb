' Checks and converts bridge deal data in PBN form. myCheckPBNboardNumbers tests the board numbers
' in PBNdealNumbers for gaps, repeats and order, and warns the user with a message box.
' myCheckPBNdeal walks every deal in nPBNco, rebuilds its hands into MyCrdN through mkDealToBern,
' and logs wrong card counts and missing or repeated cards to a file named after myFileFPin.
' rdOxf_bridge reads the numeric Oxf layout from myFileIn one deal at a time and fills nPBNty with
' the deal, dealer, vulnerability, auction, contract, declarer, play and result. Each deal is
' stored through mySetPBNclsData, and nPBNty is cleared before the next one. myWinner_old picks
' the winner of one trick from four card strings.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Module veltazo_bridgeFileRW

    ''' <summary>
    ''' Returns True when the board numbers are usable: every entry is present, no number between
    ''' the lowest and highest is missing, and, when each appears once, they rise by one from entry
    ''' 1.
    ''' </summary>
    Public Function myCheckPBNboardNumbers() As Boolean
        'Check deal's board numbers in ASC mode
        Dim myOK As Boolean
        Dim iCheck As Integer
        Dim boardNumberMax, boardNumbermin As Integer
        ' These start values lie outside the normal range, so the first entry read replaces both
        ' the minimum and the maximum.
        boardNumbermin = 10000
        boardNumberMax = -50
        myOK = True

        ' When myBDidentification begins with this marker, the rest of the check is skipped and
        ' True is returned.
        If InStr(myBDidentification, "zcxmywqq") = 1 Then
            'Standard numbering is used.
            Return myOK
        End If
        ' This loop also looks at index 0. Any -1 entry makes the result False.
        For iCheck = PBNdealNumbers.GetLowerBound(0) To PBNdealNumbers.GetUpperBound(0)
            If PBNdealNumbers(iCheck) = -1 Then
                myOK = False
            End If
        Next
        If myOK = False Then
            ' Exit Function returns the function's default value, False, and shows no message.
            Exit Function
        End If

        Dim myWrite2user As Boolean
        ' Messages are shown only for output types 0 and 1. For other types the result is the
        ' same, but nothing is shown.
        myWrite2user = (myFileTypeOut = 0 Or myFileTypeOut = 1)

        ' rdPBN fills PBNdealNumbers from index 1; index 0 stays empty.
        Dim dealAmount As Integer
        ' The entries start at index 1, so the upper bound equals the number of deals.
        dealAmount = PBNdealNumbers.GetUpperBound(0)
        For iCheck = 1 To PBNdealNumbers.GetUpperBound(0)
            If PBNdealNumbers(iCheck) > boardNumberMax Then boardNumberMax = PBNdealNumbers(iCheck)
            If PBNdealNumbers(iCheck) < boardNumbermin Then boardNumbermin = PBNdealNumbers(iCheck)
        Next
        ' A span larger than the count means some number in the range has no deal. For example, 1,
        ' 2, 4 gives a span of 4 for 3 deals.
        If 1 + boardNumberMax - boardNumbermin > dealAmount Then
            If myWrite2user Then MsgBox("There will be problems with dlm and dup" & vbNewLine _
                  & "because all board numbers do not have a" & vbNewLine _
                  & "deal. (Missing board number)" & vbNewLine _
                  & "DNmax: " & boardNumberMax.ToString & vbNewLine _
                  & "DNmin: " & boardNumbermin.ToString & vbNewLine _
                  & "dealNumbers: " & dealAmount.ToString & vbNewLine, MsgBoxStyle.Critical, "Problem with PBN")
            myOK = False
        Else
            ' iArr counts how many deals carry each board number, indexed by the number itself, so
            ' it is sized to the maximum.
            Dim iArr(boardNumberMax) As Integer
            For iCheck = 1 To PBNdealNumbers.GetUpperBound(0)
                iArr(PBNdealNumbers(iCheck)) = 1 + iArr(PBNdealNumbers(iCheck))

            Next
            ' Any zero count between the minimum and the maximum fails the check. For example, 1,
            ' 1, 3 has a span of 3 for 3 deals, but iArr(2) is 0.
            For iCheck = boardNumbermin To UBound(iArr)
                If iArr(iCheck) = 0 Then
                    myOK = False
                End If

            Next
            ' A span smaller than the count with no zero counts keeps myOK True. For example, 1,
            ' 2, 2 passes, and the order check below is skipped for it.
            If myWrite2user And Not (myOK) Then
                MsgBox("There will be problems with dlm and dup." & vbNewLine _
                       & "Some deals are shown several times but" & vbNewLine _
                       & "some board numbers are not existing." & vbNewLine _
                       & "DNmax: " & boardNumberMax.ToString & vbNewLine _
                       & "DNmin: " & boardNumbermin.ToString & vbNewLine _
                       & "dealNumbers: " & dealAmount.ToString & vbNewLine, MsgBoxStyle.Critical, "Problem with PBN")
            Else
                'How much does board numbers differ from consecutively, ascending order
                Dim myErrorA = False
                ' The order check runs only when the span equals the count, which here means each
                ' number occurs exactly once.
                If 1 + boardNumberMax - boardNumbermin = dealAmount And myOK Then
                    'Check consecutively, ascending order
                    For iCheck = 1 To PBNdealNumbers.GetUpperBound(0)
                        ' Entry iCheck must hold boardNumbermin + iCheck - 1. With minimum 5,
                        ' entry 2 must be 6.
                        If PBNdealNumbers(iCheck) - boardNumbermin <> iCheck - 1 Then
                            myErrorA = True
                            Debug.WriteLine("deal in  PBN:" & iCheck.ToString & " deal numbers in PBN:" & PBNdealNumbers(iCheck).ToString _
                                            & " dealamount:" & dealAmount.ToString & " First:" & boardNumbermin.ToString _
                                            & " Last:" & boardNumberMax.ToString & " Error code A:" & myErrorA.ToString)
                        End If
                    Next
                    If myErrorA Then
                        If myWrite2user Then MsgBox("There will be problems with dlm and dup" & vbNewLine _
                                                    & "because all board numbers are not in con-" & vbNewLine _
                                                  & "secutive ascending order." & vbNewLine,
                                                  MsgBoxStyle.Critical, "Problem with PBN")
                        myOK = False
                    End If
                End If
            End If
        End If
        Return myOK
    End Function

    ''' <summary>
    ''' Returns 0 when every deal is correct and -1 when any deal has an error. The start value 10
    ''' is always replaced after the file is closed.
    ''' </summary>
    Public Function myCheckPBNdeal() As Integer


        Dim CardDealt(52), CardSeveralTimes(52) As Boolean
        Dim ccount, nCards, D1, D2, D3, D4, D5 As Integer
        Dim error1, error2 As Boolean
        Dim myError As Boolean
        myError = False
        error2 = False
        myCheckPBNdeal = 10
        ccount = 0
        Dim fileNameA As String
        fileNameA = myFileFPin & ".log" 'Make a complete file name
        ' The old log is deleted so that the file holds only this run's errors.
        If File.Exists(fileNameA) Then Kill(fileNameA)
        Dim FF As Integer
        FF = FreeFile()
        FileOpen(FF, fileNameA, OpenMode.Output)

        For Each nPBNcls In nPBNco
            error2 = False

            ' DoEvents lets the window keep responding while a long collection is checked.
            System.Windows.Forms.Application.DoEvents()
            ccount += 1
            D1 = myZeroPBNty()

            D1 = myGetData()
            ' Mid drops the first two characters of the PBN deal string, the first-seat letter and
            ' its colon. The checks below then read MyCrdN by hand 0 to 3 (NESW) and suit 0 to 3
            ' (SHDC).
            veltazo_realCommon.myOK = mkDealToBern(Mid(nPBNty.PBNdeal, 3), True)

            ' Index 0 of both arrays is never used. Cards are numbered 1 to 52 as 13 times the
            ' suit plus the rank position.
            For D1 = 1 To 52
                CardDealt(D1) = 0 : CardSeveralTimes(D1) = 0
            Next D1

            'Check all 4 hands in one deal
            For D1 = 0 To 3
                nCards = 0
                For D2 = 0 To 3
                    D3 = Len(MyCrdN(D1, D2))
                    nCards = nCards + D3
                Next D2
                ' error2 ensures the "Error for deal" heading is written only once per deal,
                ' however many errors follow.
                If nCards <> 13 Then
                    If error2 = False Then PrintLine(FF, "Error for deal " & nPBNty.PBNboard)
                    PrintLine(FF, "Error for hand " & Mid("NESW", D1 + 1, 1) & "  " & nCards & " cards")
                    error2 = True
                    Beep()
                End If
            Next D1
            'Check all 4 suits in one deal
            For D2 = 0 To 3
                nCards = 0
                For D1 = 0 To 3
                    D3 = Len(MyCrdN(D1, D2))
                    nCards = nCards + D3
                    For D5 = 1 To D3
                        If D3 > 0 Then
                            ' D4 is the rank position, from A as 1 to 2 as 13. An x (14) or an
                            ' unknown character (0) counts toward the 13 cards but marks no card.
                            ' For example, the heart king goes to 13*1+2 = 15.
                            D4 = InStr("AKQJT98765432x", Mid(MyCrdN(D1, D2), D5, 1))
                            If D4 <> 0 And D4 <> 14 Then
                                error1 = CardDealt(13 * D2 + D4)
                                CardDealt(13 * D2 + D4) = True
                                If error1 Then CardSeveralTimes(13 * D2 + D4) = True
                            End If
                        End If
                    Next D5
                Next D1
                If nCards <> 13 Then
                    If error2 = False Then PrintLine(FF, "Error for deal " & nPBNty.PBNboard)
                    PrintLine(FF, "Error for suit " & Mid("SHDC", D2 + 1, 1) & "  " & nCards & " cards")
                    error2 = True
                    Beep()
                End If
            Next D2
            ' This turns a card number back into suit and rank. For example, 15 gives D2 = 1 (H)
            ' and D4 = 2 (K).
            For D1 = 1 To 52
                D2 = (D1 - 1) \ 13
                D4 = D1 - D2 * 13
                If CardDealt(D1) <> True Then
                    If error2 = False Then PrintLine(FF, "Error for deal " & nPBNty.PBNboard)
                    PrintLine(FF, "Error for suit " & Mid("SHDC", D2 + 1, 1) & ", Missing card " & Mid("AKQJT98765432x", D4, 1))
                    error2 = True
                    Beep()
                End If
                If CardSeveralTimes(D1) = True Then
                    If error2 = False Then PrintLine(FF, "Error for deal " & nPBNty.PBNboard)
                    PrintLine(FF, "Error for suit " & Mid("SHDC", D2 + 1, 1) & ", Several times " & Mid("AKQJT98765432x", D4, 1))
                    error2 = True
                    Beep()
                End If
            Next D1
            ' A blank line separates the deals that have errors. myError makes the final result
            ' -1.
            If error2 Then
                PrintLine(FF, " ")
                myError = True
                Beep()
            End If
        Next nPBNcls
        FileClose(FF)
        If myError = True Then
            myCheckPBNdeal = -1
        Else
            myCheckPBNdeal = 0
        End If
    End Function


    ''' <summary>
    ''' Returns the position, 1 to 4, of the card that wins the trick. pPsuitI's first character is
    ''' the trump, and N means no trump. Returns 0 when no card is strictly highest.
    ''' </summary>
    Public Function myWinner_old(ByRef pPsuitI As String, ByRef iCard() As String) As Integer
        Dim s(4) As String
        Dim c(4) As Char
        Dim r(4) As Integer
        Dim myTrump As String, myRank As String
        myTrump = " "
        myRank = " "
        myTrump = (Left(pPsuitI, 1))
        For i = 1 To 4
            s(i) = iCard(i)
            If Len(iCard(i)) > 1 Then
                c(i) = Left(iCard(i), 1)
                myRank = Mid(iCard(i), 2, 1)
                ' A 2 has rank 2, an A has 14, and an x has 1. A card string of fewer than two
                ' characters gets suit Z and rank 0, so it never wins.
                r(i) = InStr("x23456789TJQKA", myRank)
            Else
                c(i) = "Z"
                r(i) = 0
            End If
        Next
        ' When the leader did not play trump but another player did, only the trumps keep their
        ' rank. For example, with H as trump, SA S2 H3 SK gives ranks 0,0,3,0, and the result is
        ' 3.
        If (myTrump <> "N") And (c(1) <> myTrump) And (c(2) = myTrump Or c(3) = myTrump Or c(4) = myTrump) Then
            r(1) = 0
            If c(2) <> myTrump Then r(2) = 0
            If c(3) <> myTrump Then r(3) = 0
            If c(4) <> myTrump Then r(4) = 0
        Else
            If c(2) <> c(1) Then r(2) = 0
            If c(3) <> c(1) Then r(3) = 0
            If c(4) <> c(1) Then r(4) = 0
        End If

        myWinner_old = 0
        ' Each test needs a strictly greater rank, so a tie for highest, such as all zeros, leaves
        ' the result 0.
        If r(1) > r(2) And r(1) > r(3) And r(1) > r(4) Then
            myWinner_old = 1
        ElseIf r(2) > r(1) And r(2) > r(3) And r(2) > r(4) Then
            myWinner_old = 2
        ElseIf r(3) > r(1) And r(3) > r(2) And r(3) > r(4) Then
            myWinner_old = 3
        ElseIf r(4) > r(1) And r(4) > r(2) And r(4) > r(3) Then
            myWinner_old = 4
        End If

    End Function
    ''' <summary>
    ''' Translates the Oxf file myFileIn (the layout svOxf_bridge writes) to bridge deals
    ''' </summary>
    Public Function rdOxf_bridge() As Integer

        Dim i As Integer
        Dim iPBNdeal(52) As Integer
        Dim myDlr As Integer
        Dim myCallCount As Integer
        Dim myVul As Integer
        Dim myAc1 As Integer
        Dim myAc As Integer()
        Dim myCn As Integer()
        Dim myCr(4) As String
        Dim myTrick(4) As String
        Dim mySuit() As String = {"C", "D", "H", "S", "NT"}
        Static mybStrAc(37) As String
        Dim myContract As String = ""
        Dim myDouble As String
        Dim myBid As String = " "
        ' The result stays -1 unless the whole file is read, and then it becomes 1.
        rdOxf_bridge = -1
        Dim myFF As Integer
        Dim myLine As String = ""
        Dim myDclr As Boolean
        Dim iFirst, iBid As Integer
        ' Each call code c maps to mybStrAc(2 + c): -2 is XX, -1 is X, 0 is a pass, and 1 to 35
        ' are the bids.
        mybStrAc(0) = "XX"
        mybStrAc(1) = "X"
        mybStrAc(2) = "Pass Pass Pass"
        mybStrAc(2) = "AP"
        ' For example, i = 1 gives "1C", i = 5 gives "1NT", i = 6 gives "2C" and i = 35 gives
        ' "7NT".
        For i = 1 To 35
            mybStrAc(2 + i) = 1 + (i - 1) \ 5 & mySuit((i - 1) Mod 5)
        Next
        myDclr = False
        myFF = FreeFile()
        FileOpen(myFF, myFileIn, OpenMode.Input)
        Dim MyBDplr As Integer

        ' Each deal record holds 52 card lines, then dealer, vulnerability and call count, then
        ' the calls, then the played-card count, one unused line, the played cards, and finally
        ' the EW and NS trick counts.
        While Not EOF(myFF)
            For i = 1 To 52
                ' At end of file the line is not read, so CShort parses the previous line again.
                If Not EOF(myFF) Then myLine = LineInput(myFF)
                iPBNdeal(i) = CShort(myLine)
            Next i
            If Not EOF(myFF) Then myLine = LineInput(myFF)
            myDlr = CShort(myLine)
            If Not EOF(myFF) Then myLine = LineInput(myFF)
            myVul = CShort(myLine)
            If Not EOF(myFF) Then myLine = LineInput(myFF)
            myCallCount = CShort(myLine)

            ' A call count of 0 means no auction. A count of -1 means four summary values follow:
            ' the contract bid, its double, a value not used here, and the declarer seat.
            If myCallCount = 0 Then
                nPBNty.PBNdeclarer = "?"
            ElseIf myCallCount = -1 Then
                ReDim myCn(4)
                For i = 1 To 4
                    myCn(i) = 0
                    If Not EOF(myFF) Then myLine = LineInput(myFF)
                    myCn(i) = CShort(myLine)
                Next
            Else
                ReDim myCn(myCallCount)
                For i = 0 To myCn.GetUpperBound(0)
                    myCn(i) = 0
                Next
                For i = 1 To myCallCount
                    myCn(i) = 0
                    If Not EOF(myFF) Then myLine = LineInput(myFF)
                    myCn(i) = CShort(myLine)
                Next
            End If

            If Not EOF(myFF) Then myLine = LineInput(myFF)
            myAc1 = CShort(myLine)
            ' This line comes right after the played-card count and is replaced before use.
            If Not EOF(myFF) Then myLine = LineInput(myFF)

            If myAc1 = 0 Then

            Else
                ' The array is rounded up to whole tricks and padded with -1. For example, 6 cards
                ' gives indexes up to 8, and entries 7 and 8 stay -1.
                ReDim myAc((1 + myAc1 \ 4) * 4)
                For i = 0 To myAc.GetUpperBound(0)
                    myAc(i) = -1
                Next
                For i = 1 To myAc1
                    myAc(i) = -1
                    If Not EOF(myFF) Then myLine = LineInput(myFF)
                    myAc(i) = CShort(myLine)

                Next

            End If

            If Not EOF(myFF) Then myLine = LineInput(myFF)
            Dim ewRes As Integer = CShort(myLine)
            If Not EOF(myFF) Then myLine = LineInput(myFF)
            Dim nsRes As Integer = CShort(myLine)
            veltazoMain.bOK = myZeroCRDn()

            For i = 1 To 52
                Dim sN As Integer
                ' Card numbers 1 to 13 go to MyCrdN suit index 3 and 40 to 52 to suit index 0.
                ' Within each block, rank runs from 2 up to A. For example, 52 is the spade ace.
                sN = 3 - (iPBNdeal(i) - 1) \ 13
                Dim rN As Integer
                rN = 2 + (iPBNdeal(i) - 1) Mod 13
                Dim dlr1 As Integer
                dlr1 = (2 + ((i - 1) \ 13)) Mod 4
                MyCrdN(dlr1, sN) = MyCrdN(dlr1, sN) & Mid("x23456789TJQKA", rN, 1)
            Next i
            nPBNty.PBNdeal = myCRDn2PBN()
            ' File seat 0 is South, so 0 maps to S, 1 to W, 2 to N and 3 to E.
            nPBNty.PBNdealer = Mid("NESW", 1 + (myDlr + 2) Mod 4, 1)
            ' Vulnerability codes 1 and 2 are swapped before they index myVUstr.
            If myVul = 1 Then
                i = 2
            ElseIf myVul = 2 Then
                i = 1
            Else
                i = myVul
            End If
            nPBNty.PBNvulnerable = myVUstr(i)

            If myCallCount = 0 Then
                nPBNty.PBNdeclarer = "?"
            ElseIf myCallCount = -1 Then
                mybStrAc(2) = "AP"
                ' The contract is the bid's text with the double's text appended when one is
                ' given. For example, codes 18 and -1 give "4HX".
                nPBNty.PBNcontract = mybStrAc(2 + myCn(1))
                If myCn(2) <> 0 Then
                    nPBNty.PBNcontract = nPBNty.PBNcontract & mybStrAc(2 + myCn(2))
                End If
                nPBNty.PBNdeclarer = Mid("NESW", 1 + (myCn(4) + 2) Mod 4, 1)
            ElseIf myCallCount <> 0 Then
                ' "Pass" is used while the auction text is written, and "AP" in the compact form
                ' above.
                mybStrAc(2) = "Pass"
                nPBNty.PBNauction = ""
                For i = 1 To myCallCount
                    ' A line break follows every fourth call except the last, so the auction is
                    ' written four calls per line.
                    If i Mod 4 = 0 And i <> myCallCount Then
                        nPBNty.PBNauction = nPBNty.PBNauction & Trim(Left(mybStrAc(2 + myCn(i)), 4)) & vbNewLine
                    Else
                        nPBNty.PBNauction = nPBNty.PBNauction & Trim(Left(mybStrAc(2 + myCn(i)), 4)) & " "
                    End If
                Next
                ' The fourth call from the end is taken as the last bid, since the auction ends in
                ' three passes. myCallCount must be at least 3 or the index is negative.
                myLine = Trim(Left(mybStrAc(2 + myCn(myCallCount - 3)), 4))
                ' This branch handles an undoubled contract. myLine becomes its denomination, for
                ' example "4H" gives "H".
                If InStr(myLine, "X") = 0 Then
                    nPBNty.PBNcontract = myLine
                    myLine = Mid(myLine, 2)
                    ' iBid steps through every second call of the side that made the last bid,
                    ' from its first call, until one names the same denomination as the
                    ' contract, and that call's seat becomes declarer.
                    iFirst = 1 + myCallCount Mod 2
                    For iBid = iFirst To myCallCount Step 2
                        i = InStr(mybStrAc(2 + myCn(iBid)), myLine)
                        If i > 0 Then
                            Exit For
                        End If
                    Next
                    iFirst = 1 + (myDlr + 2) Mod 4
                    ' iFirst is the dealer's position in NESW. For example, with dealer S (3),
                    ' iBid 1 gives S and iBid 2 gives W, following the calls round the table.
                    nPBNty.PBNdeclarer = Mid("NESW", 1 + (iFirst + iBid + 2) Mod 4, 1)
                Else
                    myDouble = myLine
                    myDclr = False
                    ' This walks back past doubles and passes to the last real bid. On leaving the
                    ' loop, i holds that bid's index.
                    For i = myCallCount - 4 To 1 Step -1
                        myContract = Trim(Left(mybStrAc(2 + myCn(i)), 4))
                        If InStr(myContract, "X") > 0 Then
                        ElseIf InStr(myContract, "P") > 0 Then
                        Else
                            myDclr = True
                        End If
                        If myDclr Then
                            Exit For
                        End If
                    Next

                    ' The contract is the bid followed by the double, for example "3NT" and "X"
                    ' give "3NTX".
                    nPBNty.PBNcontract = myContract & myDouble
                    myLine = Mid(myContract, 2)
                    ' iFirst takes the parity of the bid's index, so the search only visits the
                    ' calls of that bid's side.
                    iFirst = 1 + (i + 1) Mod 2
                    For iBid = iFirst To myCallCount Step 2
                        i = InStr(mybStrAc(2 + myCn(iBid)), myLine)
                        If i > 0 Then
                            Exit For
                        End If
                    Next
                    iFirst = 1 + (myDlr + 2) Mod 4
                    nPBNty.PBNdeclarer = Mid("NESW", 1 + (iFirst + iBid + 2) Mod 4, 1)
                End If

            End If

            MyBDplr = 0
            ' The second character is the denomination letter for the trick winner, for example
            ' "4HX" gives H and "3NT" gives N.
            myBid = Mid(nPBNty.PBNcontract, 2, 1)

            If myAc1 < 4 Then
                If myAc1 < 1 Then
                Else
                    'For last cards that will fill one or several tricks
                    myLine = ""
                    For i = 1 To myAc1
                        ' myDlr is reused here as a rank index. The dealer has already been used
                        ' above.
                        myDlr = 2 + (myAc(i) - 1) Mod 13
                        ' mySuit runs C, D, H, S for card blocks 0 to 3. For example, 52 gives
                        ' "SA".
                        myCr(i) = mySuit((myAc(i) - 1) \ 13) & Mid("x23456789TJQKA", myDlr, 1)
                        myLine = myLine & myCr(i) & " "
                    Next

                    nPBNty.PBNplay = myLine & "*"

                End If
            Else
                nPBNty.PBNplay = ""
                For i = 0 To (myAc1 - 1) \ 4
                    'Fill a trick; an incomplete last one shows its unplayed cards (-1) as "-"
                    For j = 1 To 4
                        myDlr = 2 + (myAc(4 * i + j) - 1) Mod 13
                        myCr(j) = If(myAc(4 * i + j) = -1, "-", mySuit((myAc(4 * i + j) - 1) \ 13) & Mid("x23456789TJQKA", myDlr, 1))
                        ' The card played j-th goes to slot MyBDplr + j, wrapping round 4, so
                        ' every line keeps the same seat order whoever leads.
                        myTrick(1 + (MyBDplr + j + 3) Mod 4) = myCr(j)
                    Next j
                    myDlr = myWinner(myBid, myCr)

                    myLine = myTrick(1)
                    For j = 2 To 4
                        myLine = myLine & " " & myTrick(j)
                        If j = 4 Then
                            If Not (i = (myAc1 - 1) \ 4) Then myLine = myLine & vbNewLine
                        End If

                    Next


                    ' myWinner's value is taken as the 1 to 4 play position and becomes the next
                    ' leader's slot offset. For example, MyBDplr 0 with result 3 gives 2.
                    MyBDplr = (myDlr + MyBDplr + 3) Mod 4

                    nPBNty.PBNplay = nPBNty.PBNplay & myLine
                Next

                ' An unfinished play gets "*" after it, on a new line after a full trick or after
                ' a space otherwise.
                If Not (myAc1 = 52) Then
                    If myAc1 Mod 4 = 0 Then
                        nPBNty.PBNplay = nPBNty.PBNplay & vbNewLine & "*"
                    Else
                        nPBNty.PBNplay = nPBNty.PBNplay & " " & "*"
                    End If
                End If
            End If

            ' The declarer side's tricks are used only when the two counts add up to 13. Otherwise
            ' the result is "?".
            If (nsRes + ewRes) = 13 Then
                If nPBNty.PBNdeclarer = "N" Or nPBNty.PBNdeclarer = "S" Then
                    nPBNty.PBNresult = nsRes
                Else
                    nPBNty.PBNresult = ewRes
                End If

            Else
                nPBNty.PBNresult = "?"
            End If
            'Add nPBNty to nPBNco
            veltazoMain.bOK = mySetPBNclsData(0)

            ' nPBNty and both arrays are cleared so no values carry over into the next record.
            veltazo_realCommon.myOK = myZeroPBNty()
            ReDim myCn(0)
            ReDim myAc(0)
        End While
        FileClose(myFF)
        rdOxf_bridge = 1
    End Function

End Module
