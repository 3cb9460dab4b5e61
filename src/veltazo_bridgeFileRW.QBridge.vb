' Converts a bridge board report, the text file named by myFileIn, into PBN fields on nPBNty, one
' board at a time. A first pass checks the two header lines, picks English or German keywords and
' counts board lines. The file is then reopened and read line by line, and each line goes to the
' first keyword handler it matches; some handlers read their following lines themselves. A row of
' asterisks ends a board: the record goes to mySetPBNclsData and myZeroPBNty is called before the
' next board. The function returns -1 when the file is rejected and 1 after the read loop ends.
Partial Public Module veltazo_bridgeFileRW
  Public Function rdQ_bridge() As Integer

    Dim nPBNdate As Integer
    Dim laststring, laststringIn, myStringU, myStringU3 As String
    ' FinishedLastBoard is raised by the asterisk line that closes a board and lowered once that
    ' board has been passed on; doneit is set by each board-number line.
    Dim myGo, doneit, FinishedLastBoard As Boolean
    Dim myGerman, myEnglish As Boolean
    Dim dummy, myGameCount As String
    Dim myGames As Integer
    ' myString(1) to myString(4) hold the four cards of one trick after they are put into
    ' declarer-relative order; each slot holds one two-character card.
    Dim myString(4), myString2 As String
    ' myGnr is reused: first for the header test, then for the German tag, then for keyword hits
    ' in the counting pass, and from the second pass on as the fallback board number.
    Dim myGnr As Integer
    Dim linecount As Integer
    ' redeals counts the boards handed to mySetPBNclsData.
    Dim redeals As Integer
    dummy = ""
    myString2 = ""
    myStringU3 = "  "

    Dim j, line, posit, dummyline, length, endi, startl As Integer
    Dim i, i3, myGsize, myStart As Integer
    ' myPlayArray is a line buffer indexed from 1 and shared by the card, auction and trick
    ' handlers, so no board can use an index above 23. The card handler fills slots 1 to 16: four
    ' suits per hand, in North, East, South, West order.
    Dim myPlayArray(23) As String
    ' myPlayDirArray(k) holds the seat letter cut from trick line k, used as the starting seat
    ' when that line's cards are rotated.
    Dim myPlayDirArray(23) As String

    ' Every card slot starts as two spaces, the width of one card in a cleaned trick line.
    For i3 = 0 To 4
      myString(i3) = Space(2)
    Next i3

    ' -1 stays the result for every early exit below.
    rdQ_bridge = -1

    ' FreeFile gives an unused file number. The module-level handle myHDLin is closed after the
    ' first pass and opened again for the second.
    myHDLin = FreeFile()
    '...........................................................................
    ' open infile
    '...........................................................................
    FileOpen(myHDLin, myFileIn, OpenMode.Input)
    '...........................................................................
    ' get line of text in
    laststringIn = LineInput(myHDLin)
    laststringIn = Trim(UCase(laststringIn))
    ' Both header tests work on trimmed, upper-cased lines, so case and surrounding spaces do not
    ' matter. The first line must contain DOCTYPE: BD and the second .DESCRIPTION.; otherwise the
    ' file is closed and -1 returned.
    myGnr = InStr(laststringIn, "DOCTYPE: BD")        'name: board report
    laststringIn = LineInput(myHDLin)
    laststringIn = Trim(UCase(laststringIn))
    i = InStr(laststringIn, ".DESCRIPTION.")        'description: ...
    If i = 0 Or myGnr = 0 Then
      MsgBox("This is not a Q-plus file!", vbCritical, "Error, exiting")
      FileClose(myHDLin)
      rdQ_bridge = -1
      Return rdQ_bridge
    End If
    '...........................................................................
    ' test for english, german or french
    '...........................................................................
    i = InStr(laststringIn, ".ENG")                'english
    j = InStr(laststringIn, ".FRA")           ' french
    myGnr = InStr(laststringIn, ".DEU")             'german
    ' The language tags come from the second header line. French stops the read. German is tested
    ' before English, so a line carrying both tags is read as German. The last branch is reached
    ' only when neither tag was found, since both positions are then zero.
    If j > 0 Then
      MsgBox("At time this program cannot read French files", vbInformation, "Sorry must exit")
      FileClose(myHDLin)
      rdQ_bridge = -1
      Return rdQ_bridge
    End If
    If myGnr > 0 Then
      myGerman = True
    ElseIf i > 0 Then
      myEnglish = True
    ElseIf i + myGnr = 0 Then
      myGerman = False
      myEnglish = False
      MsgBox("Unexpected error!", vbCritical, "Error, exiting")
      FileClose(myHDLin)
      rdQ_bridge = -1
      Return rdQ_bridge
    End If
    i = 0
    ' The first pass counts lines holding the language's board keyword, starting from the third
    ' line. The count sits in rdQ_bridge only until the second pass finishes.
    Do While Not EOF(myHDLin)
      laststringIn = LineInput(myHDLin)
      laststringIn = Trim(UCase(laststringIn))
      If myEnglish Then
        myGnr = InStr(laststringIn, "GAME")
      ElseIf myGerman Then
        myGnr = InStr(laststringIn, "SPIEL")
      End If
      If myGnr > 0 Then
        i = i + 1
      End If
    Loop
    FileClose(myHDLin)
    rdQ_bridge = i
    If myGerman Then
      MsgBox("German version still in development phase." & vbCrLf & "Check PBN output with Jan Peeters's verifier", MsgBoxStyle.Exclamation, "Not for seroius work yet")
    End If

    ' The file is reopened from the top. Its two already checked header lines are read into
    ' myPlayArray, where later handlers overwrite them.
    myHDLin = FreeFile()
    FinishedLastBoard = False
    myGo = False

    Debug.Print("MyStarted " & MyStarted)
    '...........................................................................
    ' open infile
    '...........................................................................
    FileOpen(myHDLin, myFileIn, OpenMode.Input)

    '...........................................................................
    ' read in first 2 lines
    '...........................................................................
    myPlayArray(1) = LineInput(myHDLin)
    myPlayArray(2) = LineInput(myHDLin)
    ' From here on, myGnr numbers boards whose header gives no number after a dash. myReadSomeBDL
    ' is raised by every field handler except the board-number and auction ones.
    myGnr = 0
    myReadSomeBDL = False
    doneit = False
    '...........................................................................
    ' loop reading in file
    '...........................................................................
    Dim trickcount As Integer
    ' myZeroPBN is called once before the first board; after each finished board, myZeroPBNty is
    ' called instead.
    myOK = myZeroPBN()
    Dim newLine As Boolean
    ' newLine is True when the players handler has already read a line that is not a seat line.
    ' That line is then left in dummy and myString2 and dispatched on the next pass instead of a
    ' fresh read.
    newLine = False

    Do

      Dim dummyStuff As String

      ' DoEvents lets pending window messages run on every line. Any change they make to MyStarted
      ' is seen by the loop condition at the end of this pass.
      Application.DoEvents()

      If Not newLine Then
        laststringIn = LineInput(myHDLin)

        ' dummy keeps the original case for handlers that copy names or card text, while myString2
        ' is the upper-cased copy used for keyword matching.
        dummy = Trim(laststringIn)
        myString2 = UCase(dummy)
      End If
      newLine = False
      If myGerman Then
      End If
      ' Dispatch order matters: a line goes to the first branch whose keyword it contains, so a
      ' line holding two keywords is handled only by the earlier branch.
      If myEnglish Then
        If InStr(myString2, "SCORING") > 0 Then
          myReadSomeBDL = True
          ' The scoring value is the text after the first colon. Only RUBBER maps to Rubber; PAIR,
          ' TEAM or any other value gives IMP.
          trickcount = InStr(1, myString2, ":")
          dummyStuff = Trim(Mid(myString2, trickcount + 1))
          If dummyStuff = "RUBBER" Then
            nPBNty.PBNscoring = "Rubber"
          ElseIf dummyStuff = "PAIR" Then
            nPBNty.PBNscoring = "IMP"
          ElseIf dummyStuff = "TEAM" Then
            nPBNty.PBNscoring = "IMP"
          Else
            nPBNty.PBNscoring = "IMP"
          End If
        ElseIf InStr(myString2, "PLAYERS") > 0 Then
          ' Player names: the header line may carry one seat after its colon, and up to three more
          ' lines follow, each tagged N:, E:, S: or W: after its own colon. The first untagged
          ' line stops the reads and is queued through newLine.
          newLine = False
          myReadSomeBDL = True
          i = InStr(1, dummy, ":")
          dummyStuff = Trim(Mid$(dummy, i + 1))
          myStringU3 = UCase(Left$(dummyStuff, 2))
          If myStringU3 = "N:" Then
            nPBNty.PBNnorth = Trim(Mid$(dummyStuff, 3))
          ElseIf myStringU3 = "E:" Then
            nPBNty.PBNeast = Trim(Mid$(dummyStuff, 3))
          ElseIf myStringU3 = "S:" Then
            nPBNty.PBNsouth = Trim(Mid$(dummyStuff, 3))
          ElseIf myStringU3 = "W:" Then
            nPBNty.PBNwest = Trim(Mid$(dummyStuff, 3))
          Else
            ' A header without a seat tag has its names on the lines below, which the reads that
            ' follow take in; queued again, the header itself would be parsed over and over.
            newLine = False
          End If
          ' Each of the three follow-up reads is skipped once an earlier one has met an untagged
          ' line.
          If Not newLine Then
            dummy = LineInput(myHDLin)
            i = InStr(1, dummy, ":")
            dummyStuff = Trim(Mid$(dummy, i + 1))
            myStringU3 = UCase(Left$(dummyStuff, 2))
            If myStringU3 = "N:" Then
              nPBNty.PBNnorth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "E:" Then
              nPBNty.PBNeast = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "S:" Then
              nPBNty.PBNsouth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "W:" Then
              nPBNty.PBNwest = Trim(Mid$(dummyStuff, 3))
            Else
              newLine = True
              ' The untagged line's upper-cased text replaces myString2, so the next pass matches
              ' its keyword without reading again.
              myString2 = UCase(dummy)
            End If
          End If
          If Not newLine Then
            dummy = LineInput(myHDLin)
            i = InStr(1, dummy, ":")
            dummyStuff = Trim(Mid$(dummy, i + 1))
            myStringU3 = UCase(Left$(dummyStuff, 2))
            If myStringU3 = "N:" Then
              nPBNty.PBNnorth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "E:" Then
              nPBNty.PBNeast = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "S:" Then
              nPBNty.PBNsouth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "W:" Then
              nPBNty.PBNwest = Trim(Mid$(dummyStuff, 3))
            Else
              newLine = True
              myString2 = UCase(dummy)
            End If
          End If
          If Not newLine Then
            dummy = LineInput(myHDLin)
            i = InStr(1, dummy, ":")
            dummyStuff = Trim(Mid$(dummy, i + 1))
            myStringU3 = UCase(Left$(dummyStuff, 2))
            If myStringU3 = "N:" Then
              nPBNty.PBNnorth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "E:" Then
              nPBNty.PBNeast = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "S:" Then
              nPBNty.PBNsouth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "W:" Then
              nPBNty.PBNwest = Trim(Mid$(dummyStuff, 3))
            Else
              newLine = True
              myString2 = UCase(dummy)
            End If
          End If
          ' A seat given as ? takes the name remembered from an earlier board; any other value
          ' becomes the remembered name. Example: board 1 names North and board 2 lists North as
          ' ?, so board 2's North is board 1's name. The myPBN fields persist across boards.
          If nPBNty.PBNeast = "?" Then
            nPBNty.PBNeast = myPBNeast
          Else
            myPBNeast = nPBNty.PBNeast
          End If
          If nPBNty.PBNwest = "?" Then
            nPBNty.PBNwest = myPBNwest
          Else
            myPBNwest = nPBNty.PBNwest
          End If
          If nPBNty.PBNnorth = "?" Then
            nPBNty.PBNnorth = myPBNnorth
          Else
            myPBNnorth = nPBNty.PBNnorth
          End If
          If nPBNty.PBNsouth = "?" Then
            nPBNty.PBNsouth = myPBNsouth
          Else
            myPBNsouth = nPBNty.PBNsouth
          End If
        ElseIf InStr(myString2, "GAME") > 0 Then
          i = InStr(1, dummy, ":")
          dummyStuff = Trim(Mid$(dummy, i + 1))
          i = InStr(1, dummyStuff, "-")
          posit = Len(dummyStuff)
          ' The text after the colon is split at its first dash: Game: 3 - 17 gives 3 - 17, the
          ' dash at 3 with length 6, so the board becomes 17. With no dash, or a dash at the very
          ' end, the counter is used, so the first such board gets 1.
          If i > 0 And posit > i Then
            nPBNty.PBNboard = Trim(Mid$(dummyStuff, i + 1))
          Else
            myGnr = myGnr + 1
            nPBNty.PBNboard = CStr(myGnr)
          End If
          doneit = True
        ElseIf InStr(myString2, "DEALER") > 0 Then
          myReadSomeBDL = True
          i = InStr(1, dummy, ":")
          dummyStuff = Trim(Mid$(dummy, i + 1))
          ' Only the first letter of the upper-cased value is kept, so Dealer: North gives N.
          nPBNty.PBNdealer = Left$(UCase(dummyStuff), 1)
        ElseIf InStr(myString2, "VULN") > 0 Then
          myReadSomeBDL = True
          ' The whole line is searched for ALL first, then E/W, then N/S, and no match gives 0.
          ' myVUstr turns the index 0 to 3 into the stored vulnerability text.
          If InStr(myString2, "ALL") > 0 Then
            myVuln = 3
          ElseIf InStr(myString2, "E/W") > 0 Then
            myVuln = 2
          ElseIf InStr(myString2, "N/S") > 0 Then
            myVuln = 1
          Else
            myVuln = 0
          End If
          nPBNty.PBNvulnerable = myVUstr(myVuln)
        ElseIf InStr(myString2, "CARDS") > 0 Then
          myReadSomeBDL = True
          myPlayArray(1) = dummy
          For i = 2 To 12
            myPlayArray(i) = LineInput(myHDLin)
          Next
          For i = 1 To 12
            dummyStuff = myPlayArray(i)
            posit = InStr(1, dummyStuff, ":")
            ' A line without a colon is left unchanged in its slot.
            If posit > 0 Then
              If i >= 5 And i <= 8 Then
                myPlayArray(i + 8) = UCase(Trim(Mid$(dummyStuff, posit + 1, 30)))
                myPlayArray(i) = UCase(Trim(Mid$(dummyStuff, posit + 30)))
              Else
                myPlayArray(i) = UCase(Trim(Mid$(dummyStuff, posit + 1)))
              End If
            End If
          Next i
          ' Each of the 16 slots loses its spaces one per pass and then every dash before the loop
          ' moves to the next slot. A suit shown only as a dash becomes empty. Example: A K 5
          ' becomes AK5.
          posit = 1
          Do
            i = InStr(myPlayArray(posit), " ")
            If i > 0 Then
              myPlayArray(posit) = Left$(myPlayArray(posit), i - 1) & Mid$(myPlayArray(posit), i + 1)
            End If
            If Not i > 0 Then
              Do
                i = InStr(myPlayArray(posit), "-")
                If i > 0 Then
                  myPlayArray(posit) = Left$(myPlayArray(posit), i - 1) & Mid$(myPlayArray(posit), i + 1)
                End If
              Loop While i > 0
              posit = posit + 1
              If posit > 16 Then Exit Do
            End If
          Loop
          ' Suits are joined with dots and the four hands follow N: in North, East, South, West
          ' order, which is the PBN Deal layout. An empty suit leaves two dots side by side.
          nString = myPlayArray(1) & "." & myPlayArray(2) & "." & myPlayArray(3) & "." & myPlayArray(4)
          eString = myPlayArray(5) & "." & myPlayArray(6) & "." & myPlayArray(7) & "." & myPlayArray(8)
          sString = myPlayArray(9) & "." & myPlayArray(10) & "." & myPlayArray(11) & "." & myPlayArray(12)
          wString = myPlayArray(13) & "." & myPlayArray(14) & "." & myPlayArray(15) & "." & myPlayArray(16)
          myString2 = "N:" & nString & " " & eString & " " & sString & " " & wString
          nPBNty.PBNdeal = myString2
        ElseIf InStr(myString2, "BIDS") > 0 Then
          ' The line right after the BIDS header is read and discarded. Lines are then gathered
          ' until one contains ======= or the file ends, and dummyline leaves out that last line
          ' read.
          dummy = LineInput(myHDLin)
          i = 0
          Do
            i = i + 1
            myPlayArray(i) = LineInput(myHDLin)
            posit = InStr(myPlayArray(i), "=======")
          Loop While Not EOF(myHDLin) And posit = 0
          dummyline = i - 1
          For i = 1 To dummyline
            dummy = myPlayArray(i)
            ' For each auction line, the text after the first colon is upper-cased, each ~ becomes
            ' a space and each dash becomes Pass. Pass is inserted after upper-casing, so it keeps
            ' its mixed case. Example: : 1H - 2S becomes 1H Pass 2S.
            posit = InStr(dummy, ":")
            dummy = UCase(Mid$(dummy, posit + 1))
            posit = InStr(dummy, "~")
            Do While posit > 0
              Mid$(dummy, posit, 1) = " "
              posit = InStr(dummy, "~")
            Loop
            posit = InStr(dummy, "-")
            Do While posit > 0
              dummy = Left$(dummy, posit - 1) & "Pass" & Mid$(dummy, posit + 1)
              posit = InStr(dummy, "-")
            Loop
            myPlayArray(i) = dummy
          Next
          ' Auction lines are joined with CRLF, with no separator after the last one.
          dummy = myPlayArray(1)
          For i = 2 To dummyline
            dummy = dummy & vbCrLf & myPlayArray(i)
          Next
          nPBNty.PBNauction = dummy
        ElseIf InStr(myString2, "CONTRACT") > 0 Then
          myReadSomeBDL = True
          ' Seat words are searched in the order SOUTH, WEST, NORTH, EAST. Each hit sets the
          ' declarer and cuts the text just before it, so a later word is found only if it stands
          ' earlier in the text. Runs of spaces then shrink to one. Example: 3NT   NORTH gives
          ' declarer N and contract 3NT.
          i = InStr(1, myString2, ":")
          dummy = Trim(Mid$(myString2, i + 1))
          i = InStr(1, dummy, "SOUTH")
          If i > 0 Then
            nPBNty.PBNdeclarer = "S"
            dummy = Left$(dummy, i - 1)
          End If
          i = InStr(1, dummy, "WEST")
          If i > 0 Then
            nPBNty.PBNdeclarer = "W"
            dummy = Left$(dummy, i - 1)
          End If
          i = InStr(1, dummy, "NORTH")
          If i > 0 Then
            nPBNty.PBNdeclarer = "N"
            dummy = Left$(dummy, i - 1)
          End If
          i = InStr(1, dummy, "EAST")
          If i > 0 Then
            nPBNty.PBNdeclarer = "E"
            dummy = Left$(dummy, i - 1)
          End If
          i = InStr(1, dummy, "  ")
          Do While i > 0
            dummy = Left$(dummy, i - 1) & Mid$(dummy, i + 1)
            i = InStr(1, dummy, "  ")
          Loop
          nPBNty.PBNcontract = Trim(dummy)
        ElseIf InStr(myString2, "TRICKS") > 0 Then
          myReadSomeBDL = True
          ' The TRICKS header carries the first trick after its colon. Lines are read while each
          ' still has a colon; the first line without one ends the block and is consumed rather
          ' than dispatched. trickcount then sits one past the stored lines, so linecount is the
          ' number of tricks kept.
          posit = InStr(1, myString2, ":")
          myPlayArray(1) = UCase(Mid(myString2, posit + 1))
          trickcount = 1
          Do Until (EOF(myHDLin) Or posit <= 0)
            trickcount += 1
            dummy = LineInput(myHDLin)
            posit = InStr(1, dummy, ":")
            If posit > 0 Then
              myPlayArray(trickcount) = UCase(Mid(dummy, posit + 1))
            End If
          Loop
          linecount = trickcount - 1
          For trickcount = 1 To linecount
            ' Fixed columns are used: characters 4 to 6 of the text after the colon give the seat
            ' letter, and characters 7 to 30 give the cards.
            myPlayDirArray(trickcount) = Trim(Mid(myPlayArray(trickcount), 4, 3))
            myPlayArray(trickcount) = Trim(Mid(myPlayArray(trickcount), 7, 24))
          Next
          For trickcount = 1 To linecount
            ' Every -, + and * is removed, each ... becomes one dash, and runs of spaces shrink to
            ' one, leaving cards two characters wide and one space apart for the rotation below.
            ' Dashes are removed before ... is turned into a dash, so the inserted dash stays.
            Do While InStr(myPlayArray(trickcount), "-") > 0
              length = InStr(myPlayArray(trickcount), "-")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & Mid(myPlayArray(trickcount), length + 1)
              End If
            Loop
            Do While InStr(myPlayArray(trickcount), "+") > 0
              length = InStr(myPlayArray(trickcount), "+")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & Mid(myPlayArray(trickcount), length + 1)
              End If
            Loop
            Do While InStr(myPlayArray(trickcount), "*") > 0
              length = InStr(myPlayArray(trickcount), "*")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & Mid(myPlayArray(trickcount), length + 1)
              End If
            Loop
            Do While InStr(myPlayArray(trickcount), "...") > 0
              length = InStr(myPlayArray(trickcount), "...")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & "-" & Mid(myPlayArray(trickcount), length + 3)
              End If
            Loop
            Do While InStr(myPlayArray(trickcount), "  ") > 0
              length = InStr(myPlayArray(trickcount), "  ")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & Mid(myPlayArray(trickcount), length + 1)
              End If
            Loop
          Next

          For trickcount = 1 To linecount
            Dim dir, bidDir, count2 As Integer
            ' InStr Mod 4 + 1 maps W, N, E, S to 1, 2, 3, 4, and an unknown letter also gives 1.
            ' Card k is put in column 1 + (k + bidDir - dir + 2) Mod 4, whose sum never drops
            ' below 0, so column 1 is always the seat after declarer. Example: declarer S gives
            ' dir 4 and a lead from N gives bidDir 2; the first card goes to column 2, since
            ' column 1 is West.
            bidDir = InStr("NESW", myPlayDirArray(trickcount)) Mod 4 + 1
            dir = InStr("NESW", nPBNty.PBNdeclarer) Mod 4 + 1
            For count2 = 1 To 4
              myString(1 + (count2 + bidDir - dir + 2) Mod 4) = Mid(myPlayArray(trickcount), 3 * count2 - 2, 2)
            Next count2
            ' The four columns are joined with single spaces into one play line.
            myPlayArray(trickcount) = myString(1)
            For count2 = 2 To 4
              myPlayArray(trickcount) = myPlayArray(trickcount) & " " & myString(count2)
            Next count2
          Next
          ' Trick lines are joined with CRLF, with none after the last one.
          dummy = ""
          For trickcount = 1 To linecount
            If trickcount <> linecount Then
              dummy = dummy & myPlayArray(trickcount) & vbCrLf
            Else
              dummy = dummy & myPlayArray(trickcount)
            End If
          Next
          ' Thirteen lines make a full play; any other count adds a final * line, the PBN mark for
          ' play not recorded to the end.
          If linecount <> 13 Then
            dummy = dummy & vbCrLf & "*"
          End If
          nPBNty.PBNplay = dummy
        ElseIf InStr(myString2, "RESULT") > 0 Then
          myReadSomeBDL = True
          ' The score follows the nearest =, - or + after the colon. Each missing marker gets a
          ' large, distinct position, so it never wins. Reading starts three characters after the
          ' marker and stops at the next space. Example: Result: 4H=  420 NS has = at 11, so
          ' reading starts at 14 and gives 420. With no marker, the start lies past the end of a
          ' shorter line and the score is empty.
          i = InStr(1, dummy, ":")
          dummyline = InStr(i + 1, dummy, "=")
          length = InStr(i + 1, dummy, "-")
          endi = InStr(i + 1, dummy, "+")
          If dummyline = 0 Then dummyline = &H3E8
          If length = 0 Then length = &H3E9
          If endi = 0 Then endi = &H3EA
          If dummyline > length Then
            i = length
          Else
            i = dummyline
          End If
          If endi > i Then
            length = i
          Else
            length = endi
          End If
          dummy = Mid$(dummy, length + 3)
          dummy = Trim(dummy)
          i = InStr(1, dummy, " ")
          If i > 0 Then
            dummy = Left$(dummy, i - 1)
          End If
          nPBNty.PBNscore = dummy
        Else
          ' A run of at least 14 asterisks closes the board; the German branch needs 20.
          If InStr(dummy, "**************") > 0 Then
            'no end available
            FinishedLastBoard = True
          End If
        End If
      ElseIf myGerman Then
        If InStr(myString2, "ABRECHNUNG") > 0 Then
          myReadSomeBDL = True
          ' ABRECHNUNG sets scoring in the same way: RUBBER gives Rubber and every other value
          ' gives IMP.
          i = InStr(1, myString2, ":")
          dummy = Trim(Mid$(myString2, i + 1))
          If dummy = "RUBBER" Then
            nPBNty.PBNscoring = "Rubber"
          ElseIf dummy = "PAAR" Then
            nPBNty.PBNscoring = "IMP"
          ElseIf dummy = "TEAM" Then
            nPBNty.PBNscoring = "IMP"
          Else
            nPBNty.PBNscoring = "IMP"
          End If
        ElseIf InStr(myString2, "SPIELER") > 0 Then
          newLine = False
          myReadSomeBDL = True
          i = InStr(1, dummy, ":")
          dummyStuff = Trim(Mid$(dummy, i + 1))
          myStringU3 = UCase(Left$(dummyStuff, 2))
          If myStringU3 = "N:" Then
            nPBNty.PBNnorth = Trim(Mid$(dummyStuff, 3))
          ElseIf myStringU3 = "O:" Then
            nPBNty.PBNeast = Trim(Mid$(dummyStuff, 3))
          ElseIf myStringU3 = "S:" Then
            nPBNty.PBNsouth = Trim(Mid$(dummyStuff, 3))
          ElseIf myStringU3 = "W:" Then
            nPBNty.PBNwest = Trim(Mid$(dummyStuff, 3))
          Else
            newLine = False
          End If
          If Not newLine Then
            dummy = LineInput(myHDLin)
            i = InStr(1, dummy, ":")
            dummyStuff = Trim(Mid$(dummy, i + 1))
            myStringU3 = UCase(Left$(dummyStuff, 2))
            If myStringU3 = "N:" Then
              nPBNty.PBNnorth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "O:" Then
              nPBNty.PBNeast = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "S:" Then
              nPBNty.PBNsouth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "W:" Then
              nPBNty.PBNwest = Trim(Mid$(dummyStuff, 3))
            Else
              newLine = True
              myString2 = UCase(dummy)
            End If
          End If
          If Not newLine Then
            dummy = LineInput(myHDLin)
            i = InStr(1, dummy, ":")
            dummyStuff = Trim(Mid$(dummy, i + 1))
            myStringU3 = UCase(Left$(dummyStuff, 2))
            If myStringU3 = "N:" Then
              nPBNty.PBNnorth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "O:" Then
              nPBNty.PBNeast = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "S:" Then
              nPBNty.PBNsouth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "W:" Then
              nPBNty.PBNwest = Trim(Mid$(dummyStuff, 3))
            Else
              newLine = True
              myString2 = UCase(dummy)
            End If
          End If
          If Not newLine Then
            dummy = LineInput(myHDLin)
            i = InStr(1, dummy, ":")
            dummyStuff = Trim(Mid$(dummy, i + 1))
            myStringU3 = UCase(Left$(dummyStuff, 2))
            If myStringU3 = "N:" Then
              nPBNty.PBNnorth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "O:" Then
              nPBNty.PBNeast = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "S:" Then
              nPBNty.PBNsouth = Trim(Mid$(dummyStuff, 3))
            ElseIf myStringU3 = "W:" Then
              nPBNty.PBNwest = Trim(Mid$(dummyStuff, 3))
            Else
              newLine = True
              myString2 = UCase(dummy)
            End If
          End If
          ' The same ? fallback to remembered names as in the English branch.
          If nPBNty.PBNeast = "?" Then
            nPBNty.PBNeast = myPBNeast
          Else
            myPBNeast = nPBNty.PBNeast
          End If
          If nPBNty.PBNwest = "?" Then
            nPBNty.PBNwest = myPBNwest
          Else
            myPBNwest = nPBNty.PBNwest
          End If
          If nPBNty.PBNnorth = "?" Then
            nPBNty.PBNnorth = myPBNnorth
          Else
            myPBNnorth = nPBNty.PBNnorth
          End If
          If nPBNty.PBNsouth = "?" Then
            nPBNty.PBNsouth = myPBNsouth
          Else
            myPBNsouth = nPBNty.PBNsouth
          End If
        ElseIf InStr(myString2, "SPIEL") > 0 Then
          i = InStr(1, dummy, ":")
          dummyStuff = Trim(Mid$(dummy, i + 1))
          i = InStr(1, dummyStuff, "-")
          posit = Len(dummyStuff)
          If i > 0 And posit > i Then
            nPBNty.PBNboard = Trim(Mid$(dummyStuff, i + 1))
          Else
            myGnr = myGnr + 1
            nPBNty.PBNboard = CStr(myGnr)
          End If
          doneit = True
        ElseIf InStr(myString2, "TEILER") > 0 Then
          myReadSomeBDL = True
          i = InStr(1, dummy, ":")
          dummyStuff = UCase(Trim(Mid$(dummy, i + 1)))
          ' German seat words are mapped to English so that the first letter gives the PBN seat;
          ' WEST needs no change.
          If dummyStuff = "SÜD" Then
            dummyStuff = "SOUTH"
          End If
          If dummyStuff = "OST" Then
            dummyStuff = "EAST"
          End If
          If dummyStuff = "NORD" Then
            dummyStuff = "NORTH"
          End If
          If dummyStuff = "WEST" Then
            dummyStuff = "WEST"
          End If
          nPBNty.PBNdealer = Left$(UCase(dummyStuff), 1)
        ElseIf InStr(myString2, "GEFAHR") > 0 Then
          myReadSomeBDL = True
          ' ALLE and O/W stand in for ALL and E/W; the index and the myVUstr lookup are unchanged.
          If InStr(myString2, "ALLE") > 0 Then
            myVuln = 3
          ElseIf InStr(myString2, "O/W") > 0 Then
            myVuln = 2
          ElseIf InStr(myString2, "N/S") > 0 Then
            myVuln = 1
          Else
            myVuln = 0
          End If
          nPBNty.PBNvulnerable = myVUstr(myVuln)
        ElseIf InStr(myString2, "KARTEN") > 0 Then
          myReadSomeBDL = True
          myPlayArray(1) = dummy
          For i = 2 To 12
            myPlayArray(i) = LineInput(myHDLin)
          Next
          For i = 1 To 12
            ' Z, B and D become T, J and Q on each raw line before the colon split. The replace is
            ' case-sensitive because the line is not yet upper-cased.
            myPlayArray(i) = Replace(myPlayArray(i), "Z", "T")
            myPlayArray(i) = Replace(myPlayArray(i), "B", "J")
            myPlayArray(i) = Replace(myPlayArray(i), "D", "Q")
            dummyStuff = myPlayArray(i)
            posit = InStr(1, dummyStuff, ":")
            If posit > 0 Then
              If i >= 5 And i <= 8 Then
                myPlayArray(i + 8) = UCase(Trim(Mid$(dummyStuff, posit + 1, 30)))
                myPlayArray(i) = UCase(Trim(Mid$(dummyStuff, posit + 30)))
              Else
                myPlayArray(i) = UCase(Trim(Mid$(dummyStuff, posit + 1)))
              End If
            End If
          Next i
          posit = 1
          Do
            i = InStr(myPlayArray(posit), " ")
            If i > 0 Then
              myPlayArray(posit) = Left$(myPlayArray(posit), i - 1) & Mid$(myPlayArray(posit), i + 1)
            End If
            If Not i > 0 Then
              Do
                i = InStr(myPlayArray(posit), "-")
                If i > 0 Then
                  myPlayArray(posit) = Left$(myPlayArray(posit), i - 1) & Mid$(myPlayArray(posit), i + 1)
                End If
              Loop While i > 0
              posit = posit + 1
              If posit > 16 Then Exit Do
            End If
          Loop
          ' The same dotted North, East, South, West layout as the English deal.
          nString = myPlayArray(1) & "." & myPlayArray(2) & "." & myPlayArray(3) & "." & myPlayArray(4)
          eString = myPlayArray(5) & "." & myPlayArray(6) & "." & myPlayArray(7) & "." & myPlayArray(8)
          sString = myPlayArray(9) & "." & myPlayArray(10) & "." & myPlayArray(11) & "." & myPlayArray(12)
          wString = myPlayArray(13) & "." & myPlayArray(14) & "." & myPlayArray(15) & "." & myPlayArray(16)
          myString2 = "N:" & nString & " " & eString & " " & sString & " " & wString
          nPBNty.PBNdeal = myString2
        ElseIf InStr(myString2, "GEBOTE") > 0 Then
          ' The same gathering as the English auction: the line after the header is skipped and
          ' lines run up to the ======= line.
          dummy = LineInput(myHDLin)
          i = 0
          Do
            i = i + 1
            myPlayArray(i) = LineInput(myHDLin)
            posit = InStr(myPlayArray(i), "=======")
          Loop While Not EOF(myHDLin) And posit = 0
          dummyline = i - 1
          For i = 1 To dummyline
            ' C becomes H before T becomes C, so clubs are not turned into hearts afterwards; P to
            ' S, K to D and SA to NT follow. All of this runs before dashes become Pass, so the
            ' letters of Pass are never rewritten.
            myPlayArray(i) = Replace(UCase(myPlayArray(i)), "C", "H")
            myPlayArray(i) = Replace(UCase(myPlayArray(i)), "T", "C")
            myPlayArray(i) = Replace(UCase(myPlayArray(i)), "P", "S")
            myPlayArray(i) = Replace(UCase(myPlayArray(i)), "K", "D")
            myPlayArray(i) = Replace(UCase(myPlayArray(i)), "SA", "NT")
            dummy = myPlayArray(i)
            posit = InStr(dummy, ":")
            dummy = UCase(Mid$(dummy, posit + 1))
            posit = InStr(dummy, "~")
            Do While posit > 0
              Mid$(dummy, posit, 1) = " "
              posit = InStr(dummy, "~")
            Loop
            posit = InStr(dummy, "-")
            Do While posit > 0
              dummy = Left$(dummy, posit - 1) & "Pass" & Mid$(dummy, posit + 1)
              posit = InStr(dummy, "-")
            Loop
            myPlayArray(i) = dummy
          Next
          dummy = myPlayArray(1)
          For i = 2 To dummyline
            dummy = dummy & vbCrLf & myPlayArray(i)
          Next
          nPBNty.PBNauction = dummy
        ElseIf InStr(myString2, "KONTRAKT") > 0 Then
          myReadSomeBDL = True
          i = InStr(1, myString2, ":")
          dummy = Trim(Mid$(myString2, i + 1))
          ' The German seat words give the same declarer letters. The suit rewrite used for the
          ' auction is applied once the declarer has been cut off.
          i = InStr(1, dummy, "SÜD")
          If i > 0 Then
            nPBNty.PBNdeclarer = "S"
            dummy = Left$(dummy, i - 1)
          End If
          i = InStr(1, dummy, "WEST")
          If i > 0 Then
            nPBNty.PBNdeclarer = "W"
            dummy = Left$(dummy, i - 1)
          End If
          i = InStr(1, dummy, "NORD")
          If i > 0 Then
            nPBNty.PBNdeclarer = "N"
            dummy = Left$(dummy, i - 1)
          End If
          i = InStr(1, dummy, "OST")
          If i > 0 Then
            nPBNty.PBNdeclarer = "E"
            dummy = Left$(dummy, i - 1)
          End If
          i = InStr(1, dummy, "  ")
          Do While i > 0
            dummy = Left$(dummy, i - 1) & Mid$(dummy, i + 1)
            i = InStr(1, dummy, "  ")
          Loop
          dummy = Replace(UCase(dummy), "C", "H")
          dummy = Replace(UCase(dummy), "T", "C")
          dummy = Replace(UCase(dummy), "P", "S")
          dummy = Replace(UCase(dummy), "K", "D")
          dummy = Replace(UCase(dummy), "SA", "NT")
          nPBNty.PBNcontract = Trim(dummy)
        ElseIf InStr(myString2, "STICHE") > 0 Then
          myReadSomeBDL = True
          posit = InStr(1, myString2, ":")
          myPlayArray(1) = UCase(Mid(myString2, posit + 1))
          trickcount = 1
          Do Until (EOF(myHDLin) Or posit <= 0)
            trickcount += 1
            dummy = LineInput(myHDLin)
            posit = InStr(1, dummy, ":")
            If posit > 0 Then
              myPlayArray(trickcount) = UCase(Mid(dummy, posit + 1))
            End If
          Loop
          linecount = trickcount - 1
          For trickcount = 1 To linecount
            ' O becomes E first, so each trick's seat letter fits NESW. The suit letters are then
            ' rewritten as in the auction, all before the fixed columns are cut out.
            myPlayArray(trickcount) = Replace(myPlayArray(trickcount), "O", "E")
            myPlayArray(trickcount) = Replace(myPlayArray(trickcount), "C", "H")
            myPlayArray(trickcount) = Replace(myPlayArray(trickcount), "T", "C")
            myPlayArray(trickcount) = Replace(myPlayArray(trickcount), "P", "S")
            myPlayArray(trickcount) = Replace(myPlayArray(trickcount), "K", "D")
            myPlayDirArray(trickcount) = Trim(Mid(myPlayArray(trickcount), 4, 3))
            myPlayArray(trickcount) = Trim(Mid(myPlayArray(trickcount), 7, 24))
          Next
          For trickcount = 1 To linecount
            Do While InStr(myPlayArray(trickcount), "-") > 0
              length = InStr(myPlayArray(trickcount), "-")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & Mid(myPlayArray(trickcount), length + 1)
              End If
            Loop
            Do While InStr(myPlayArray(trickcount), "+") > 0
              length = InStr(myPlayArray(trickcount), "+")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & Mid(myPlayArray(trickcount), length + 1)
              End If
            Loop
            Do While InStr(myPlayArray(trickcount), "*") > 0
              length = InStr(myPlayArray(trickcount), "*")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & Mid(myPlayArray(trickcount), length + 1)
              End If
            Loop
            Do While InStr(myPlayArray(trickcount), "...") > 0
              length = InStr(myPlayArray(trickcount), "...")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & "-" & Mid(myPlayArray(trickcount), length + 3)
              End If
            Loop
            Do While InStr(myPlayArray(trickcount), "  ") > 0
              length = InStr(myPlayArray(trickcount), "  ")
              If length > 0 Then
                myPlayArray(trickcount) = Left(myPlayArray(trickcount), length - 1) & Mid(myPlayArray(trickcount), length + 1)
              End If
            Loop
          Next

          ' The same rotation into declarer-relative columns as the English trick handler.
          For trickcount = 1 To linecount
            Dim dir, bidDir, count2 As Integer
            bidDir = InStr("NESW", myPlayDirArray(trickcount)) Mod 4 + 1
            dir = InStr("NESW", nPBNty.PBNdeclarer) Mod 4 + 1
            For count2 = 1 To 4
              myString(1 + (count2 + bidDir - dir + 2) Mod 4) = Mid(myPlayArray(trickcount), 3 * count2 - 2, 2)
            Next count2
            myPlayArray(trickcount) = myString(1)
            For count2 = 2 To 4
              myPlayArray(trickcount) = myPlayArray(trickcount) & " " & myString(count2)
            Next count2
          Next
          dummy = ""
          For trickcount = 1 To linecount
            If trickcount <> linecount Then
              dummy = dummy & myPlayArray(trickcount) & vbCrLf
            Else
              dummy = dummy & myPlayArray(trickcount)
            End If
          Next
          If linecount <> 13 Then
            dummy = dummy & vbCrLf & "*"
          End If
          nPBNty.PBNplay = dummy
        ElseIf InStr(myString2, "ERGEBNIS") > 0 Then
          ' The same nearest-marker search as the English result.
          myReadSomeBDL = True
          i = InStr(1, dummy, ":")
          dummyline = InStr(i + 1, dummy, "=")
          length = InStr(i + 1, dummy, "-")
          endi = InStr(i + 1, dummy, "+")
          If dummyline = 0 Then dummyline = &H3E8
          If length = 0 Then length = &H3E9
          If endi = 0 Then endi = &H3EA
          If dummyline > length Then
            i = length
          Else
            i = dummyline
          End If
          If endi > i Then
            length = i
          Else
            length = endi
          End If
          dummy = Mid$(dummy, length + 3)
          dummy = Trim(dummy)
          i = InStr(1, dummy, " ")
          If i > 0 Then
            dummy = Left$(dummy, i - 1)
          End If
          nPBNty.PBNscore = dummy
        Else
          If InStr(dummy, New String("*"c, 20)) > 0 Then
            'no end available
            FinishedLastBoard = True
            Debug.Print("found end")
          End If
        End If
      End If

      rdQ_bridge = nPBNdate
      ' A board is handed to mySetPBNclsData only when its asterisk line is seen, so fields read
      ' after the last such line are not handed on here. The remembered player names survive the
      ' myZeroPBNty call.
      If FinishedLastBoard Then
        bOK = mySetPBNclsData(0)
        redeals += 1
        myOK = myZeroPBNty()
        FinishedLastBoard = False
      End If
    Loop While Not EOF(myHDLin) And MyStarted
    FileClose(myHDLin)
    ' Callers see -1 for a rejected file and 1 otherwise; the first-pass count and the value set
    ' inside the loop are both replaced here.
    rdQ_bridge = 1

  End Function

End Module
