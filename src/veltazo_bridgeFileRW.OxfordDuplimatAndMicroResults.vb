Option Strict Off
Option Explicit On

Partial Public Module veltazo_bridgeFileRW

    ''' <summary>
    ''' Writes every deal of nPBNco to myFileOut in the layout rdOxf_bridge reads, one line per
    ''' number: the 52 cards, thirteen per hand in the order South, West, North, East, each as
    ''' 1 (club 2) to 52 (spade ace); the dealer and vulnerability codes; then 0 calls, 0 played
    ''' cards with the line read after that count, and 0 and 0 tricks, which rdOxf_bridge reads
    ''' as no auction, no play and result "?". Returns the number of deals written.
    ''' </summary>
    Public Function svOxf_bridge() As Integer
        Dim myFF, iHand, iSuit, iCard, k As Integer

        svOxf_bridge = -1
        On Error GoTo 0
        myFF = FreeFile()
        FileOpen(myFF, myFileOut, OpenMode.Output)
        OXFboNuW = 0
        For Each nPBNcls In nPBNco
            myOK = myZeroPBNty()
            myOK = myGetData()
            ' mkDealToBern fills MyCrdN; a "?" or faulty deal is not written.
            If mkDealToBern(CStr(Mid(nPBNty.PBNdeal, 3)), True) = 1 Then
                OXFboNuW = OXFboNuW + 1
                ' Hands 2, 3, 0, 1 are the reader's blocks of 13; suit column 0 (spades) is 40-52.
                For iHand = 2 To 5
                    For iSuit = 0 To 3
                        For iCard = 1 To Len(MyCrdN(iHand Mod 4, iSuit))
                            PrintLine(myFF, CStr(13 * (3 - iSuit) + InStr("x23456789TJQKA", Mid(MyCrdN(iHand Mod 4, iSuit), iCard, 1)) - 1))
                        Next
                    Next
                Next
                ' The reader's seat offset 2: S gives 0, W 1, N 2 and E 3.
                PrintLine(myFF, CStr((InStr("NESW", nPBNty.PBNdealer) + 1) Mod 4))
                For k = 0 To 3
                    If myVUstr(k) = nPBNty.PBNvulnerable Then Exit For
                Next k
                ' The reader swaps codes 1 and 2 before it indexes myVUstr.
                If k = 1 Or k = 2 Then k = 3 - k
                PrintLine(myFF, CStr(k))
                For k = 1 To 5
                    PrintLine(myFF, "0")
                Next
            End If
        Next
        FileClose(myFF)
        Return OXFboNuW
    End Function

    ''' <summary>
    ''' Writes each new deal of nPBNco to myFileOut as binary records; a deal equal to the one
    ''' before it is written once, as in svWinDuplimat. The 78-character card record is DosDup
    ''' from mkDealToBern: each card of the first three hands (North, East, South) as its number
    ''' 01 to 52 (spades first, ranks by BerIndex or, with bDosDupDirectOut False, BerIndexRev),
    ''' West holding the rest. The 78-character text record is DuplDGE, the deal's four hands
    ''' (67 characters and a space), and DuplEnd: board in three columns, dealer, vulnerability.
    ''' iDupType 1 (old Duplimat, .bri) writes card records, 0 (Dealer, .dge) text records, and
    ''' -1 (Duplimat for DOS, .dup) both as one 156-character record followed by CrLf.
    ''' Returns the number of deals written.
    ''' </summary>
    Public Function svNewDuplimat(ByRef iDupType As Integer) As Integer
        Dim myFileNum As Integer
        Dim myRec78 As Length78FixedString
        Dim myRec156 As Length156FixedString

        svNewDuplimat = -1
        On Error GoTo 0
        ' Binary mode does not shorten an existing file.
        If System.IO.File.Exists(myFileOut) Then
            Kill(myFileOut)
        End If
        myFileNum = FreeFile()
        FileOpen(myFileNum, myFileOut, OpenMode.Binary)
        DosDuNuW = 0
        Bernasconi = New String("1"c, 52)
        oldBernasconi = New String("1"c, 52)
        For Each nPBNcls In nPBNco
            myOK = myZeroPBNty()
            myOK = myGetData()
            myOK = mkDealToBern(CStr(Mid(nPBNty.PBNdeal, 3)), bDosDupDirectOut)
            If Bernasconi <> oldBernasconi Then
                oldBernasconi = Bernasconi
                DosDuNuW = DosDuNuW + 1
                DuplDGE = LSet(Mid(nPBNty.PBNdeal, 3), 68)
                DuplEnd = LSet(Right("   " & nPBNty.PBNboard, 3) & " " & nPBNty.PBNdealer & " " & nPBNty.PBNvulnerable, 10)
                If iDupType = 1 Then
                    myRec78.myFixed78String = Left(DosDup, 78)
                    FilePut(myFileNum, myRec78)
                ElseIf iDupType = 0 Then
                    myRec78.myFixed78String = DuplDGE & DuplEnd
                    FilePut(myFileNum, myRec78)
                Else
                    myRec156.myFixed156String = Left(DosDup, 78) & DuplDGE & DuplEnd
                    FilePut(myFileNum, myRec156)
                    FilePut(myFileNum, vbCrLf)
                End If
            End If
        Next
        FileClose(myFileNum)
        Return DosDuNuW
    End Function

    ''' <summary>
    ''' Reads the results file beside a MicroBridge deal file. A line whose first field (up to
    ''' the first tab, or columns 1 to 8) is a board number is a score row in mySplitScores'
    ''' layout; its M8ScoreRow goes as one more line into ScoreAr(board). InSco gets the ranking:
    ''' per participant (the row's last item) the sum of its doubled MP, one line
    ''' "participant rank total" per participant, best first. Returns the number of score rows,
    ''' or -1 when there is none.
    ''' </summary>
    Public Function rdMicroHand(ByRef myPRSfile As String) As Integer
        Dim myFF, iBoard, iRows, it As Integer
        Dim myLine As String
        Dim myItem() As String
        Dim myTotal As New Dictionary(Of String, Integer)

        rdMicroHand = -1
        On Error GoTo 0
        ' svPBN looks up ScoreAr for every board read, also boards without results.
        For Each nPBNcls In nPBNco
            If Val(nPBNcls.PBNboard) > UBound(ScoreAr) Then ReDim Preserve ScoreAr(CInt(Val(nPBNcls.PBNboard)))
        Next
        myFF = FreeFile()
        FileOpen(myFF, myPRSfile, OpenMode.Input)
        Do While Not EOF(myFF)
            myLine = LineInput(myFF)
            it = InStr(myLine, vbTab)
            iBoard = CInt(Val(If(it > 0, Left(myLine, it - 1), Left(myLine, 8))))
            If iBoard > 0 Then
                myOK = mySplitScores(myLine)
                If iBoard > UBound(ScoreAr) Then ReDim Preserve ScoreAr(iBoard)
                ScoreAr(iBoard) = IIf(ScoreAr(iBoard) = "", "", ScoreAr(iBoard) & vbCrLf) & M8ScoreRow
                iRows = iRows + 1
                ' Items: contract, declarer, tricks, two fields, doubled MP, participant.
                myItem = Split(M8ScoreRow, " ", 7)
                myTotal(myItem(6)) = If(myTotal.ContainsKey(myItem(6)), myTotal(myItem(6)), 0) + CInt(myItem(5))
            End If
        Loop
        FileClose(myFF)
        For Each kv As KeyValuePair(Of String, Integer) In myTotal.OrderByDescending(Function(p) p.Value)
            ' Equal totals share a rank.
            InSco = IIf(InSco = "", "", InSco & vbCrLf) & kv.Key & " " & (1 + myTotal.Values.Where(Function(v) v > kv.Value).Count()) & " " & kv.Value
        Next
        If iRows > 0 Then rdMicroHand = iRows
    End Function

End Module
