' Writes a run of deals to a text file in a fixed-column report layout, one block per deal. Each
' block holds header lines, a four-hand card diagram, the cleaned auction and, when play is
' present, a trick-by-trick table. svQ_bridge walks the collection nPBNco and calls myZeroPBNty
' and myGetData before it reads the shared record nPBNty for each entry. The hands come from
' MyCrdN, and the output path, format code and MyStarted flag come from module-level state.
' Annotations are blanked in place with Mid statements, so string lengths stay fixed and later
' InStr searches still line up.
Imports System.IO

Partial Public Module veltazo_bridgeFileRW

    ''' <summary>
    ''' Returns the number of collection entries visited, counting skipped repeats. It returns 0 if
    ''' MyStarted is false when an entry starts; the file is then closed with the blocks already
    ''' written.
    ''' </summary>
    Public Function svQ_bridge() As Integer
        Dim myPrOut As Integer            ' output file number

        Dim myS1, myDl, myPrevDeal, myVuln As String
        ' Only slots 1 to 4 are used, holding one trick's cards in playing order starting from
        ' that trick's leader.
        Dim myTrickCards(4) As String
        ' Filled from index 1 with one entry per trick; slot 0 stays unused.
        Dim myTrickLines() As Object

        Dim myDelim As String = " "

        ' new stuff begin

        Dim myAT, myAW, myAX, myAY, myAZ, myTrump As String
        ' Holds the bidding column header first, then is reused for each trick's leader letter.
        Dim myBT As String = " "
        ' myAuction and myPlay carry the last real auction and play forward, so an entry giving
        ' "?" reuses them; before any real value they are empty strings.
        Dim myAuction As String = ""
        Dim myPlay As String = ""
        Dim i, j, k, ia, ib, ic, id, myTricks As Integer

        ' new stuff end

        Dim serr As Boolean = False
        myPrevDeal = "wrewrr"

        ' FreeFile supplies an unused file number, and that number must be passed to every later
        ' PrintLine and FileClose.
        myPrOut = FreeFile()
        FileOpen(myPrOut, myFileOut, OpenMode.Output)
        ' Only format codes 6 and 7 get a DOCTYPE line; any other code starts straight with the
        ' description line.
        If myFileTypeOut = 6 Then
            PrintLine(myPrOut, "DOCTYPE: BDE 4.4")

        End If
        If myFileTypeOut = 7 Then
            PrintLine(myPrOut, "DOCTYPE: BDE 5.1")

        End If

        PrintLine(myPrOut, ".description.eng = ""Conversion by BatchConverter""")
        i = 0

        For Each nPBNcls In nPBNco
            If Not MyStarted Then
                FileClose(myPrOut)
                svQ_bridge = 0
                Exit Function
            End If

            ' Lets queued UI messages run between deals, so the run stops at the next entry if
            ' MyStarted is cleared.
            Application.DoEvents()
            i = i + 1
            myOK = myZeroPBNty()
            myOK = myGetData()
            If Trim(nPBNty.PBNauction) <> "?" Then
                myAuction = nPBNty.PBNauction
            Else
                nPBNty.PBNauction = myAuction
            End If

            If Trim(nPBNty.PBNplay) <> "?" Then
                myPlay = nPBNty.PBNplay
            Else
                nPBNty.PBNplay = myPlay
            End If

            ' A deal equal to the previous one, or given as "?", is skipped. The start value of
            ' myPrevDeal makes sure the first real deal differs from it.
            If myPrevDeal <> nPBNty.PBNdeal And "?" <> Trim(nPBNty.PBNdeal) Then
                myPrevDeal = nPBNty.PBNdeal
                myAW = mkDealToBern(Mid(nPBNty.PBNdeal, 3), True)

                PrintLine(myPrOut, "")


                ' Only "All", "EW" and "NS" are mapped; any other value, including an empty one,
                ' prints "---".
                If nPBNty.PBNvulnerable = "All" Then
                    myVuln = "All"

                Else
                    If nPBNty.PBNvulnerable = "EW" Then
                        myVuln = "E/W"

                    Else
                        If nPBNty.PBNvulnerable = "NS" Then
                            myVuln = "N/S"
                        Else
                            myVuln = "---"
                        End If
                    End If

                End If
                ' The header lists the seats clockwise starting with the dealer. Any dealer value
                ' other than E, N or W is treated as South.
                If nPBNty.PBNdealer = "E" Then
                    myBT = "E    S    W    N"
                    myDl = "East"
                Else

                    If nPBNty.PBNdealer = "N" Then
                        myBT = "N    E    S    W"
                        myDl = "North"
                    Else
                        If nPBNty.PBNdealer = "W" Then
                            myBT = "W    N    E    S"
                            myDl = "West"
                        Else
                            myBT = "S    W    N    E"
                            myDl = "South"
                        End If
                    End If

                End If

                ' Left(label & 13 spaces, 13) pads every label to 13 columns, so "Game" becomes
                ' "Game" plus 9 spaces before ":   ".
                myS1 = Left("Game" & New String(" "c, 13), 13) & ":   Example-" & nPBNty.PBNboard
                PrintLine(myPrOut, myS1)

                myS1 = Left("Dealer" & New String(" "c, 13), 13) & ":   " & myDl
                PrintLine(myPrOut, myS1)

                myS1 = Left("Vuln" & New String(" "c, 13), 13) & ":   " & myVuln
                PrintLine(myPrOut, myS1)

                ' The first suit of hand 0 shares the "Cards" label line, indented 18 spaces past
                ' the colon. Each card is followed by a space, so "AKQ" prints as "A K Q ", and a
                ' void prints "-".
                myS1 = Left("Cards" & New String(" "c, 13), 13) & ":" & New String(" "c, 18)
                myAT = MyCrdN(0, 0)
                myAT = Trim(myAT)
                myAW = ""

                For ia = 1 To Len(myAT)
                    myAW = myAW & Mid(myAT, ia, 1) & " "
                Next

                If Len(myAT) = 0 Then
                    myAW = "-"

                End If

                PrintLine(myPrOut, myS1 & myAW)


                ' line two is all 18 spaces

                myS1 = New String(" "c, 13) & ":" & New String(" "c, 18)
                ' The remaining three suits of hand 0 go on unlabelled lines with the same indent,
                ' placing hand 0 at the top of the diagram.
                For ib = 1 To 3
                    myAT = MyCrdN(0, ib)
                    myAT = Trim(myAT)
                    myAW = ""

                    For ia = 1 To Len(myAT)
                        myAW = myAW & Mid(myAT, ia, 1) & " "
                    Next

                    If Len(myAT) = 0 Then
                        myAW = "-"

                    End If

                    PrintLine(myPrOut, myS1 & myAW)

                Next

                ' Hands 3 and 1 share four lines, one per suit. Hand 3's suit is padded to 30
                ' columns so hand 1 lines up in a right-hand column.
                myS1 = New String(" "c, 13) & ":" & New String(" "c, 3)

                For ib = 0 To 3

                    myAT = MyCrdN(3, ib)
                    myAT = Trim(myAT)
                    myAW = ""

                    For ia = 1 To Len(myAT)
                        myAW = myAW & Mid(myAT, ia, 1) & " "
                    Next

                    If Len(myAT) = 0 Then
                        myAW = "-"

                    End If
                    myAW = Left(myAW & New String(" "c, 30), 30)

                    myAX = MyCrdN(1, ib)
                    myAX = Trim(myAX)
                    myAY = ""

                    For ia = 1 To Len(myAX)
                        myAY = myAY & Mid(myAX, ia, 1) & " "
                    Next

                    If Len(myAX) = 0 Then
                        myAY = "-"

                    End If


                    PrintLine(myPrOut, myS1 & myAW & myAY)

                Next

                myS1 = New String(" "c, 13) & ":" & New String(" "c, 18)

                ' Hand 2 fills the bottom of the diagram at the same 18-space indent as hand 0.
                For ib = 0 To 3
                    myAT = MyCrdN(2, ib)
                    myAT = Trim(myAT)
                    myAW = ""

                    For ia = 1 To Len(myAT)
                        myAW = myAW & Mid(myAT, ia, 1) & " "
                    Next

                    If Len(myAT) = 0 Then
                        myAW = "-"

                    End If

                    PrintLine(myPrOut, myS1 & myAW)

                Next

                PrintLine(myPrOut, " ")

                '                                   ' N    E    S    W
                myS1 = Left("Bids" & New String(" "c, 13), 13) & ":   " & myBT
                PrintLine(myPrOut, myS1)


                myS1 = New String(" "c, 13) & ":  " & New String("-"c, 18)

                PrintLine(myPrOut, myS1)
                ' "!" and "?" marks are overwritten with spaces rather than removed, which keeps
                ' the auction's length unchanged.
                myAZ = "!"

                ' new stuff begin

                id = InStr(nPBNty.PBNauction, myAZ)

                While id > 0
                    Mid(nPBNty.PBNauction, id, 1) = " "
                    id = InStr(nPBNty.PBNauction, myAZ)
                End While

                myAZ = "?"

                id = InStr(nPBNty.PBNauction, myAZ)

                While id > 0
                    Mid(nPBNty.PBNauction, id, 1) = " "
                    id = InStr(nPBNty.PBNauction, myAZ)
                End While

                ' Each "$" annotation is blanked up to the nearer of the next space or CR. If
                ' neither follows, only the "$" itself is blanked. Example: in "1S $1 Pass", "$"
                ' is at 4 and the space at 6, so ic=6 and the two characters "$1" become spaces.
                myAZ = "$"
                id = InStr(nPBNty.PBNauction, myAZ)

                While id > 0
                    ia = InStr(id, nPBNty.PBNauction, " ")
                    ib = InStr(id, nPBNty.PBNauction, vbCr)

                    If ia <> 0 And ib <> 0 And ia > ib Then
                        ic = ib

                    Else
                        If ia <> 0 And ib <> 0 And ia < ib Then
                            ic = ia
                        Else
                            If ia <> 0 And ib = 0 Then
                                ic = ia
                            Else
                                If ia = 0 And ib <> 0 Then
                                    ic = ib

                                Else
                                    ic = id + 1
                                End If
                            End If

                        End If

                    End If

                    Mid(nPBNty.PBNauction, id, ic - id) = New String(" "c, ic - id)
                    id = InStr(nPBNty.PBNauction, myAZ)

                End While
                myAZ = "="

                id = InStr(nPBNty.PBNauction, myAZ)

                ' The text from one "=" to the next, both included, is blanked; a last "=" without
                ' a partner is blanked alone.
                While id > 0
                    ia = InStr(id + 1, nPBNty.PBNauction, myAZ)
                    If ia = 0 Then ia = id
                    Mid(nPBNty.PBNauction, id, 1 + ia - id) = New String(" "c, 1 + ia - id)

                    id = InStr(nPBNty.PBNauction, myAZ)

                End While
                ' A "[Note" line is blanked through its CRLF, both CR and LF included. A note with
                ' no CRLF after it cuts the auction off at the note.
                myAZ = "[Note"
                id = InStr(nPBNty.PBNauction, myAZ)

                While id > 0
                    ia = InStr(id + 1, nPBNty.PBNauction, vbCrLf)

                    If ia > 0 Then
                        Mid(nPBNty.PBNauction, id, 2 + ia - id) = New String(" "c, 2 + ia - id)

                    Else
                        nPBNty.PBNauction = Left(nPBNty.PBNauction, id - 1)

                    End If
                    id = InStr(nPBNty.PBNauction, myAZ)

                End While

                ' Any leftover closing pair of quote and bracket is blanked.
                myAZ = """]"

                id = InStr(nPBNty.PBNauction, myAZ)

                While id > 0
                    Mid(nPBNty.PBNauction, id, 2) = "  "
                    id = InStr(nPBNty.PBNauction, myAZ)

                End While

                myAZ = ":"

                id = InStr(nPBNty.PBNauction, myAZ)

                While id > 0
                    Mid(nPBNty.PBNauction, id, 1) = " "
                    id = InStr(nPBNty.PBNauction, myAZ)

                End While

                ' Every "Pass" becomes "-", so "1H Pass 2H" prints as "1H - 2H".
                myS1 = nPBNty.PBNauction
                ib = InStr(myS1, "Pass")

                While ib > 0

                    If ib > 1 Then
                        myS1 = Left(myS1, ib - 1) & "-" & Mid(myS1, ib + 4)

                    Else
                        myS1 = "-" & Mid(myS1, ib + 4)
                    End If

                    ib = InStr(myS1, "Pass")
                End While
                myS1 = New String(" "c, 13) & ":  " & myS1

                ' The same 16-character prefix, 13 spaces plus ":  ", is inserted after each CRLF.
                ' The next search starts at ib+16, which is inside the new prefix, so the CRLF
                ' just handled is not found again.
                j = 1
                ib = InStr(j, myS1, vbCrLf)

                While ib > 0
                    myS1 = Left(myS1, ib + 1) & New String(" "c, 13) & ":  " & Mid(myS1, ib + 2)
                    j = ib + 16
                    ib = InStr(j, myS1, vbCrLf)

                End While

                ' The search for "*" starts at the last line only. From the "*" onward, the text
                ' is replaced by " - - -".
                ib = InStr(j, myS1, "*")

                If ib > 0 Then
                    myS1 = Left(myS1, ib - 1) & " - - -"

                End If
                ' The whole auction block is lowercased, including the prefix and the bids.
                PrintLine(myPrOut, LCase(myS1))
                myS1 = New String(" "c, 13) & ":  " & New String("="c, 18)
                PrintLine(myPrOut, myS1)

                PrintLine(myPrOut, "")
                ' The trick table is written only when play text is present and is not "?".
                If nPBNty.PBNplay <> "" And nPBNty.PBNplay <> "?" Then
                    myDelim = vbCrLf
                    ib = 1
                    k = 0
                    myTricks = 0
                    serr = False
                    ReDim myTrickLines(0)
                    myAT = nPBNty.PBNplay
                    ib = 1
                    j = InStr(ib, myAT, myDelim)

                    ' Play text with no CRLF is treated as a single trick, and myTricks=1 keeps
                    ' the tail step below from adding it twice.
                    If j = 0 Then
                        ReDim Preserve myTrickLines(1)
                        myTrickLines(1) = Trim(myAT)
                        k = 1
                        myTricks = 1

                    Else
                        While j > 0

                            k = k + 1
                            ReDim Preserve myTrickLines(k)
                            myTrickLines(k) = Trim(Mid(myAT, ib, j - ib)) & " "
                            ib = j + 2

                            ' A line containing "[" is dropped by stepping k back, so the next
                            ' line overwrites its slot; it also sets serr, which suppresses the
                            ' tail line.
                            If InStr(myTrickLines(k), "[") >= 1 Then
                                serr = True
                                k = k - 1
                            End If

                            j = InStr(ib, myAT, myDelim)
                        End While

                    End If

                    ' The text after the last CRLF is a trick too, unless a note came before
                    ' it or it is one.
                    If Not serr And myTricks = 0 And InStr(Mid(myAT, ib), "[") = 0 Then
                        k = k + 1
                        ReDim Preserve myTrickLines(k)
                        myTrickLines(k) = Trim(Mid(myAT, ib))
                    End If

                    myTricks = k

                    ' Each trick line is cleaned of "!", "?", "$" and "=" annotations in the same
                    ' way as the auction.
                    For j = 1 To myTricks

                        myS1 = myTrickLines(j)

                        ' get rid of "!" and "?"

                        myAZ = "!"
                        id = InStr(myS1, myAZ)

                        While id > 0
                            Mid(myS1, id, 1) = " "
                            id = InStr(myS1, myAZ)

                        End While

                        myAZ = "?"

                        id = InStr(myS1, myAZ)

                        While id > 0
                            Mid(myS1, id, 1) = " "
                            id = InStr(myS1, myAZ)
                        End While

                        'get rid of "$lm  $mm"

                        myAZ = "$"
                        id = InStr(myS1, myAZ)

                        While id > 0
                            ia = InStr(id, myS1, " ")

                            ib = InStr(id, myS1, vbCr)

                            If ia <> 0 And ib <> 0 And ia > ib Then
                                ic = ib

                            Else
                                If ia <> 0 And ib <> 0 And ia < ib Then
                                    ic = ia

                                Else
                                    If ia <> 0 And ib = 0 Then
                                        ic = ia

                                    Else
                                        If ia = 0 And ib <> 0 Then
                                            ic = ib

                                        Else
                                            ic = id + 1

                                        End If

                                    End If

                                End If

                            End If

                            Mid(myS1, id, ic - id) = New String(" "c, ic - id)
                            id = InStr(myS1, myAZ)
                        End While

                        myAZ = "="
                        id = InStr(myS1, myAZ)

                        While id > 0
                            ia = InStr(id + 1, myS1, "=")
                            If ia = 0 Then ia = id

                            Mid(myS1, id, 1 + ia - id) = New String(" "c, 1 + ia - id)


                            id = InStr(myS1, myAZ)
                        End While

                        ' Double spaces are collapsed one at a time until none remain, so "S2  H3"
                        ' becomes "S2 H3". This puts each two-character card at 3-column steps.
                        myAZ = "  "
                        ia = InStr(myS1, myAZ)

                        While ia > 0

                            If ia > 1 Then
                                myTrickLines(j) = Left(myS1, ia - 1) & Mid(myS1, ia + 1)
                            Else
                                myTrickLines(j) = Mid(myS1, ia + 1)
                            End If
                            myS1 = myTrickLines(j)
                            ia = InStr(myS1, myAZ)
                        End While

                        myTrickLines(j) = myS1


                    Next j

                    '                               ' make the plays readable - convert bern to BDI

                    myTrump = Mid(nPBNty.PBNcontract, 2, 1)

                    ' Mod binds tighter than +, so ic is the seat after the declarer. Example:
                    ' declarer "E" gives InStr=2 and ic=3, which is S; declarer "W" gives 1+0=1,
                    ' which is N.
                    ic = 1 + InStr("NESW", nPBNty.PBNdeclarer) Mod 4

                    j = 0

                    For k = 1 To myTricks

                        ' Padding to 12 gives four 3-character columns. Card ib is read from
                        ' column (j+ib-1) Mod 4, so with j=2, slot 1 is read from characters 7-8
                        ' and slot 3 from characters 1-2.
                        myS1 = Left(myTrickLines(k) & New String(" "c, 12), 12)
                        For ib = 1 To 4
                            myTrickCards(ib) = Mid(myS1, 3 * ((j + ib - 1) Mod 4) + 1, 2)

                        Next

                        ' id indexes myTrickCards from 1 to 4; 0 means no winner letter is printed.
                        id = myWinner(myTrump, myTrickCards)
                        If id <> 0 Then
                            ' The winner letter is the uppercased first character of the winning
                            ' card.
                            myAZ = UCase(Left(myTrickCards(id), 1))
                        Else
                            myAZ = " "
                        End If

                        ' (j+id+3) Mod 4 equals (j+id-1) Mod 4, which makes the winner's column
                        ' the next trick's lead column. Example: j=0 with winner id=3 gives j=2.
                        j = (j + id + 3) Mod 4

                        myBT = Mid("NESW", ic, 1)
                        ' The leader letter was taken from ic before this update, so the first
                        ' trick shows the seat after the declarer. Slot j is j seats after that
                        ' opening leader: with declarer E, j=1 gives ic=4, W, for the next trick.
                        ic = 1 + (InStr("NESW", nPBNty.PBNdeclarer) + j) Mod 4

                        ' j counts seats after the opening leader, who sits after the declarer. An
                        ' odd j is therefore dummy or declarer, and those tricks are marked "+";
                        ' an even j is a defender, marked "-".
                        If j = 1 Or j = 3 Then
                            myDelim = "+"

                        Else
                            myDelim = "-"

                        End If

                        '                                   '   NESW lower case and the winner  "+" "-"

                        For ib = 1 To 4
                            ' Each card's first letter is lowercased. Only the winning card gets
                            ' the "+" or "-" suffix, so every card stays three characters wide.
                            Mid(myTrickCards(ib), 1, 1) = LCase(Mid(myTrickCards(ib), 1, 1))
                            If ib = id Then
                                myTrickCards(ib) = myTrickCards(ib) & myDelim
                            Else
                                myTrickCards(ib) = myTrickCards(ib) & " "
                            End If
                        Next

                        ' Each line starts with the trick number right-aligned in 3 columns, then
                        ' the leader letter. Example: trick 1 led by S starts "  1  S   ".
                        myTrickLines(k) = Right("  " & CStr(k), 3) & "  " & myBT & "   "

                        For ib = 1 To 4
                            myTrickLines(k) = myTrickLines(k) & myTrickCards(ib) & "  "

                        Next

                        myTrickLines(k) = myTrickLines(k) & "  " & myAZ

                    Next

                    ' The first trick shares the "Tricks" label line; this needs myTricks to be at
                    ' least 1.
                    myAZ = Left("Tricks" & New String(" "c, 13), 13) & ":" & myTrickLines(1)

                    For k = 2 To myTricks

                        ' Later tricks get an unlabelled 13-column prefix and are joined with CR
                        ' LF, so the table goes out in a single PrintLine.
                        myAZ = myAZ & vbCr & vbLf & New String(" "c, 13) & ":" & myTrickLines(k)

                    Next

                    PrintLine(myPrOut, myAZ)

                    PrintLine(myPrOut, "")
                    PrintLine(myPrOut, "")
                    ' A row of 57 asterisks closes each deal's block.
                    PrintLine(myPrOut, New String("*"c, 57))

                End If

            End If

        Next

        ' Closing the file flushes everything printed under myPrOut.
        FileClose(myPrOut)
        Return i

    End Function

End Module
