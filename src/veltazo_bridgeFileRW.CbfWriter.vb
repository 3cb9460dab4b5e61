' Converts the boards held in nPBNco into a CBF text file at veltazo_bridgeCommon.myFileOut. svCBF
' writes a fixed header, then for each entry it reloads nPBNty through myZeroPBNty and myGetData
' and writes that board's deal block, table, players, bidding, contract, tricks, scores and play.
' A deal block, with hands taken from MyCrdN after mkDealToBern, is written only when the deal
' text differs from the previous board's, so several tables of one deal share it. Auction and play
' texts pass through chains of text rewrites that turn PBN annotations, note markers, "=" pairs
' and passes into CBF forms. CBFboNuW and MyStarted live outside the function: the first counts
' boards and is returned, the second is polled before each board to stop the export.
Partial Public Module veltazo_bridgeFileRW

    ''' <summary>
    ''' Writes every record in nPBNco to veltazo_bridgeCommon.myFileOut as CBF text and returns the
    ''' number of boards processed. If MyStarted turns False it closes the file and returns 0,
    ''' leaving the boards written so far in the file.
    ''' </summary>
    Public Function svCBF() As Integer

        Dim MyBoardAsString As String
        Dim ii As Integer
        Dim kk As Integer
        Dim jj As Integer
        Dim mm As Integer
        Dim ii1 As Integer
        Dim ii2 As Integer
        Dim ii3 As Integer
        Dim ii7 As Integer
        Dim iLines As Integer
        Dim iCardRows As Integer
        Dim iLine As Integer
        Dim iTable As Integer
        Dim statement As String
        Dim myuppr As String
        Dim sPlayText As String
        Dim findbased As String
        Dim fb2 As String
        Dim matyp As Integer
        Dim mystaa As String
        Dim mystab As String
        Dim strnote As String = " "
        Dim myfindd As String
        Dim strls As String
        Dim mydeal As String
        Dim fnRev As Integer

        'Setup some data, print the comments
        Dim VersionMajor As Integer = My.Application.Info.Version.Major
        Dim VersionMinor As Integer = My.Application.Info.Version.Minor
        Dim VersionBuild As Integer = My.Application.Info.Version.Revision
        ' FreeFile supplies an unused number for the FileOpen, PrintLine and FileClose calls; both
        ' exits below must close this same number.
        fnRev = FreeFile()
        mydeal = "afskjdf"

        ' OpenMode.Output creates the file or truncates an existing one, so each call rewrites the
        ' whole output.
        FileOpen(fnRev, veltazo_bridgeCommon.myFileOut, OpenMode.Output)
        PrintLine(fnRev, "DOCTYPE: CBF 1.1")
        PrintLine(fnRev, "REM: Converted by VELTAZO's BatchConverter")
        PrintLine(fnRev, "REM: Program version " & VersionMajor & "." & VersionMinor & ", " & "build is " & VersionBuild)
        PrintLine(fnRev, "REM: Converted " & Today & "T" & TimeOfDay)

        ' The counter drives the first-board Event line and is also the return value.
        CBFboNuW = 0

        For Each nPBNcls In nPBNco
            ' On cancellation the file is closed to release the handle, and 0 is returned even
            ' though earlier boards stay in the file.
            If (MyStarted = False) Then
                FileClose(fnRev)
                Return (0)
            End If

            ' Lets the form handle pending events between boards, which is where a UI action can
            ' clear MyStarted before the next check.
            System.Windows.Forms.Application.DoEvents()

            CBFboNuW = CBFboNuW + 1

            ' Read before nPBNty is reloaded, so mydeal holds the previous board's deal (on the
            ' first pass, whatever nPBNty held before the loop). The deal block below depends on
            ' this comparison.
            mydeal = nPBNty.PBNdeal
            ' nPBNty is cleared and then refilled by myGetData; every field read below comes from
            ' the refilled record.
            myOK = myZeroPBNty()
            myOK = myGetData()
            If CBFboNuW = 1 Then
                PrintLine(fnRev, "Event: " & nPBNcls.PBNevent)
            End If
            statement = Mid(nPBNty.PBNdeal, 3) & " "

            ' Only the exact values "All" and "None" are upper-cased; any other value, such as
            ' "NS", goes out unchanged.
            myuppr = nPBNty.PBNvulnerable
            If (nPBNty.PBNvulnerable = "All") Then
                myuppr = "ALL"
            ElseIf (nPBNty.PBNvulnerable = "None") Then
                myuppr = "NONE"
            End If

            ' A deal of "?" never gets a block. Boards that repeat the previous deal reuse the
            ' earlier block and keep counting iTable.
            If (mydeal <> nPBNty.PBNdeal) And ("?" <> Trim(nPBNty.PBNdeal)) Then
                PrintLine(fnRev, "DEAL: " & nPBNty.PBNboard)
                PrintLine(fnRev, "DEALER: " & nPBNty.PBNdealer)
                PrintLine(fnRev, "VULN: " & myuppr)
                iTable = 1
                'DEAL: can be a problem
                'SAS^172^KHD^QC3^HKS^HK5^DK2^SA642^HJ^986^CKJT4^CA72^^,^C543^HT72^DJ875^SJT83^,^HAQ8643^D9643^SQ9^C,^SK62^DAT^CQ65^SQJ965^|^

                MyBoardAsString = Mid(nPBNty.PBNdeal, 3)
                ' mkDealToBern fills MyCrdN from the deal text; on -1 the DEAL, DEALER and VULN
                ' lines are written with no CARDS lines.
                matyp = mkDealToBern(MyBoardAsString, True)
                If (matyp <> -1) Then
                    ' MyCrdN's first index is the hand in N, E, S, W order and its second the suit
                    ' in S, H, D, C order; the E, S and W lines are indented under N.
                    statement = "S:" & MyCrdN(0, 0) & "H:" & MyCrdN(0, 1) & "D:" & MyCrdN(0, 2) & "C:" & MyCrdN(0, 3)
                    statement = "CARDS: N: " & statement
                    PrintLine(fnRev, statement)
                    statement = "S:" & MyCrdN(1, 0) & "H:" & MyCrdN(1, 1) & "D:" & MyCrdN(1, 2) & "C:" & MyCrdN(1, 3)
                    statement = "       E: " & statement
                    PrintLine(fnRev, statement)
                    statement = "S:" & MyCrdN(2, 0) & "H:" & MyCrdN(2, 1) & "D:" & MyCrdN(2, 2) & "C:" & MyCrdN(2, 3)
                    statement = "       S: " & statement
                    PrintLine(fnRev, statement)
                    statement = "S:" & MyCrdN(3, 0) & "H:" & MyCrdN(3, 1) & "D:" & MyCrdN(3, 2) & "C:" & MyCrdN(3, 3)
                    statement = "       W: " & statement
                    PrintLine(fnRev, statement)
                End If
            End If

            ' Without a usable table name, iTable is used. iTable only grows after a board whose play
            ' was written.
            If (nPBNty.PBNtable <> "") And ("?" <> nPBNty.PBNtable) Then
                PrintLine(fnRev, "Table: " & nPBNty.PBNtable)
            Else
                PrintLine(fnRev, "Table: " & iTable)
            End If

            ' Each player line appears only for a known name, indented to line up under "Players:
            ' ".
            If (nPBNty.PBNnorth <> "") And ("?" <> nPBNty.PBNnorth) Then
                PrintLine(fnRev, "Players: N: " & nPBNty.PBNnorth)
            End If
            If (nPBNty.PBNeast <> "") And ("?" <> nPBNty.PBNeast) Then
                PrintLine(fnRev, "         E: " & nPBNty.PBNeast)
            End If
            If (nPBNty.PBNsouth <> "") And ("?" <> nPBNty.PBNsouth) Then
                PrintLine(fnRev, "         S: " & nPBNty.PBNsouth)
            End If
            If (nPBNty.PBNwest <> "") And ("?" <> nPBNty.PBNwest) Then
                PrintLine(fnRev, "         W: " & nPBNty.PBNwest)
            End If

            ' Most steps overwrite characters through the Mid statement, keeping the length; only
            ' the "*" and note steps change it.
            If (nPBNty.PBNauction <> "") And ("?" <> nPBNty.PBNauction) Then
                findbased = "!"
                ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                While (ii > 0)
                    Mid(nPBNty.PBNauction, ii, 1) = " "
                    ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                End While
                findbased = "?"
                ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                While (ii > 0)
                    Mid(nPBNty.PBNauction, ii, 1) = " "
                    ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                End While
                ' A "$" annotation is blanked up to the nearest following space or carriage
                ' return, for example "1H $3 2C" becomes "1H" followed by four spaces and "2C".
                ' With neither present only the "$" is blanked.
                findbased = "$"
                ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                While (ii > 0)
                    ii1 = InStr(ii, nPBNty.PBNauction, " ", CompareMethod.Binary)
                    ' ii1 and ii2 point at different characters, so they are never equal and the
                    ' branches cover every case.
                    ii2 = InStr(ii, nPBNty.PBNauction, Chr(13), CompareMethod.Binary)
                    If ii1 <> 0 And ii2 <> 0 And ii1 > ii2 Then
                        ii3 = ii2
                    ElseIf ii1 <> 0 And ii2 <> 0 And ii1 < ii2 Then
                        ii3 = ii1
                    ElseIf ii1 <> 0 And ii2 = 0 Then
                        ii3 = ii1
                    ElseIf ii1 = 0 And ii2 <> 0 Then
                        ii3 = ii2
                    Else
                        ii3 = ii + 1
                    End If
                    Mid(nPBNty.PBNauction, ii, ii3 - ii) = New String(" "c, ii3 - ii)
                    ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                End While
                ' Each pair of "=" marks becomes parentheses, e.g. "=1=" gives "(1)". A last "="
                ' without a partner only opens one.
                findbased = "="
                ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                While (ii > 0)
                    Mid(nPBNty.PBNauction, ii, 1) = "("
                    ii1 = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                    If ii1 > 0 Then Mid(nPBNty.PBNauction, ii1, 1) = ")"
                    ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                End While
                ' A quote followed by "]" closes a note reference and becomes two spaces.
                findbased = Char.ConvertFromUtf32(34) + "]"
                ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                While (ii > 0)
                    Mid(nPBNty.PBNauction, ii, 2) = "  "
                    ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                End While
                findbased = ":"
                ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                While (ii > 0)
                    Mid(nPBNty.PBNauction, ii, 1) = " "
                    ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                End While
                ' Binary compare is case-sensitive, so only "Pass" in that spelling becomes "P"
                ' padded with three spaces.
                findbased = "Pass"
                ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                While (ii > 0)
                    Mid(nPBNty.PBNauction, ii, 4) = "P   "
                    ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                End While
                findbased = "*"
                ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                While (ii > 0)
                    ' Each "*" becomes three passes, lengthening the string by four; "1NT *"
                    ' becomes "1NT P P P".
                    nPBNty.PBNauction = Left(nPBNty.PBNauction, ii - 1) + "P P P" + Mid(nPBNty.PBNauction, ii + 1)
                    ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                End While

                ' Only one character after the seven-character marker becomes the label, and the
                ' character after that is dropped: '[Note "1:strong"]', already turned into '[Note
                ' "1 strong  ', becomes "REM: (1) strong  ".
                findbased = "[Note " & Char.ConvertFromUtf32(34)
                ii7 = Len(findbased)
                ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                While (ii > 0)
                    strnote = Mid(nPBNty.PBNauction, ii + ii7, 1)
                    mystaa = Left(nPBNty.PBNauction, ii - 1) + "REM: ("
                    mystab = strnote & ") " + Mid(nPBNty.PBNauction, ii + ii7 + 2)
                    nPBNty.PBNauction = mystaa & mystab
                    ii = InStr(nPBNty.PBNauction, findbased, CompareMethod.Binary)
                End While

                PrintLine(fnRev, "BIDS: " & nPBNty.PBNauction)
            End If

            If (nPBNty.PBNcontract <> "") And ("?" <> nPBNty.PBNcontract) Then
                PrintLine(fnRev, "Contract: " & nPBNty.PBNcontract & " by " & nPBNty.PBNdeclarer)
            End If
            ' Every "^" is removed from a copy; the raw result is kept for the fallback line.
            If (nPBNty.PBNresult <> "") And ("?" <> nPBNty.PBNresult) Then
                myfindd = nPBNty.PBNresult
                ii = InStr(myfindd, "^", CompareMethod.Binary)
                While (ii > 0)
                    If ii = 1 Then
                        myfindd = Mid(myfindd, ii + 1)
                    Else
                        myfindd = Left(myfindd, ii - 1) + Mid(myfindd, ii + 1)
                    End If
                    ii = InStr(myfindd, "^", CompareMethod.Binary)
                End While
                ' With declarer N or S and a PBNround shorter than three characters, tricks are
                ' split out of 13: result "9" by S gives "Tricks: NS 9 EW 4". A result that is not
                ' a whole number makes the Short conversion throw.
                If (nPBNty.PBNdeclarer = "N" Or nPBNty.PBNdeclarer = "S") And Len(nPBNty.PBNround) < 3 Then
                    PrintLine(fnRev, "Tricks: NS " & myfindd & " EW " & CType((13 - CType(myfindd, Short)), String))
                ElseIf (nPBNty.PBNdeclarer = "E" Or nPBNty.PBNdeclarer = "W") And Len(nPBNty.PBNround) < 3 Then
                    PrintLine(fnRev, "Tricks: NS " & CType((13 - CType(myfindd, Short)), String) & " EW " & myfindd)
                Else
                    PrintLine(fnRev, "Tricks: " & nPBNty.PBNresult)
                End If
            End If
            ' Only declarer N or S scores for NS; every other value, including an empty one, lands
            ' on EW.
            If (nPBNty.PBNscore <> "") And ("?" <> nPBNty.PBNscore) Then
                If nPBNty.PBNdeclarer = "N" Or nPBNty.PBNdeclarer = "S" Then
                    PrintLine(fnRev, "Score: NS " & nPBNty.PBNscore)
                Else
                    PrintLine(fnRev, "Score: EW " & nPBNty.PBNscore)
                End If
            End If
            If (nPBNty.PBNscoreMP <> "") And ("?" <> nPBNty.PBNscoreMP) Then
                PrintLine(fnRev, "MP: " & nPBNty.PBNscoreMP)
            End If
            If (nPBNty.PBNscoreIMP <> "") And ("?" <> nPBNty.PBNscoreIMP) Then
                PrintLine(fnRev, "IMPS: " & nPBNty.PBNscoreIMP)
            End If
            ' The header starts with the player on declarer's left, the opening leader, in
            ' seven-character columns. A declarer outside N, E, S and W gets no header, but the
            ' play is still written.
            If (nPBNty.PBNplay <> "") And ("?" <> nPBNty.PBNplay) Then
                If nPBNty.PBNdeclarer = "N" Then
                    PrintLine(fnRev, "PLAY: E      S      W      N ")
                ElseIf nPBNty.PBNdeclarer = "E" Then
                    PrintLine(fnRev, "PLAY: S      W      N      E ")
                ElseIf nPBNty.PBNdeclarer = "S" Then
                    PrintLine(fnRev, "PLAY: W      N      E      S ")
                ElseIf nPBNty.PBNdeclarer = "W" Then
                    PrintLine(fnRev, "PLAY: N      E      S      W ")
                End If

                ' The play text is split on CRLF into zz1 from index 1; slot 0 stays unused.
                mystab = Chr(13) & Chr(10)
                ii1 = 1
                iLine = 0
                iCardRows = 0
                Dim zz1(0) As String

                mystaa = nPBNty.PBNplay
                ii1 = 1
                ii2 = InStr(ii1, mystaa, mystab, CompareMethod.Binary)
                ' Without a CRLF the text is one trimmed line with no trailing space, and it is
                ' handled as a card row.
                If ii2 = 0 Then
                    ReDim Preserve zz1(1)
                    zz1(1) = Trim(mystaa)
                    iLine = 1
                Else
                    ' A line ends in CRLF; the text after the last CRLF, if any, is the last line.
                    While ii2 > 0
                        iLine = iLine + 1
                        ReDim Preserve zz1(iLine)
                        zz1(iLine) = Trim(Mid(mystaa, ii1, ii2 - ii1)) + " "
                        ii1 = ii2 + 2
                        ' iCardRows ends one below the first line that contains "[". Lines up to iCardRows
                        ' are treated as card rows and the rest as notes.
                        If iCardRows = 0 And InStr(zz1(iLine), "[", CompareMethod.Binary) >= 1 Then
                            iCardRows = iLine - 1
                        End If
                        ii2 = InStr(ii1, mystaa, mystab, CompareMethod.Binary)
                        ' Text after the last CRLF is taken up to its end; a text ending in CRLF
                        ' adds no empty line.
                        If ii2 = 0 And ii1 <= Len(mystaa) Then ii2 = Len(mystaa) + 1
                    End While
                End If

                iLines = iLine

                ' If no line has "[", or the first line already has one, every line is handled as
                ' a card row.
                If iCardRows = 0 Then
                    iCardRows = iLines
                End If

                ' Every line, notes included, gets the same "!", "?" and "$" blanking as the
                ' auction.
                For ii = 1 To iLines
                    mystaa = zz1(ii)
                    findbased = "!"
                    jj = InStr(mystaa, findbased, CompareMethod.Binary)
                    While (jj > 0)
                        Mid(mystaa, jj, 1) = " "
                        jj = InStr(mystaa, findbased, CompareMethod.Binary)
                    End While
                    findbased = "?"
                    jj = InStr(mystaa, findbased, CompareMethod.Binary)
                    While (jj > 0)
                        Mid(mystaa, jj, 1) = " "
                        jj = InStr(mystaa, findbased, CompareMethod.Binary)
                    End While
                    findbased = "$"
                    mm = InStr(mystaa, findbased, CompareMethod.Binary)
                    While (mm > 0)
                        ii1 = InStr(mm, mystaa, " ", CompareMethod.Binary)
                        ii2 = InStr(mm, mystaa, Chr(13), CompareMethod.Binary)
                        If ii1 <> 0 And ii2 <> 0 And ii1 > ii2 Then
                            ii3 = ii2
                        ElseIf ii1 <> 0 And ii2 <> 0 And ii1 < ii2 Then
                            ii3 = ii1
                        ElseIf ii1 <> 0 And ii2 = 0 Then
                            ii3 = ii1
                        ElseIf ii1 = 0 And ii2 <> 0 Then
                            ii3 = ii2
                        Else
                            ii3 = mm + 1
                        End If
                        Mid(mystaa, mm, ii3 - mm) = New String(" "c, ii3 - mm)
                        mm = InStr(mystaa, findbased, CompareMethod.Binary)
                    End While
                    zz1(ii) = mystaa
                Next
                ' Runs of spaces in card rows shrink to one, so "SA   HK" becomes "SA HK". The
                ' swap below steps from space to space, so each token must start right after a
                ' single space.
                findbased = "  "
                For ii = 1 To iCardRows
                    strls = zz1(ii)
                    jj = InStr(strls, findbased, CompareMethod.Binary)
                    While (jj > 0)
                        If jj > 1 Then
                            zz1(ii) = Left(strls, jj - 1) + Mid(strls, jj + 1)
                        Else
                            zz1(ii) = Mid(strls, jj + 1)
                        End If
                        strls = zz1(ii)
                        jj = InStr(strls, findbased, CompareMethod.Binary)
                    End While
                Next
                ' Each card token is turned from suit-rank to rank-suit, so "SA" becomes "AS". jj
                ' is the position just before the token: 0 for the first, then each space found.
                findbased = " "
                For ii = 1 To iCardRows
                    jj = 0
                    mm = Len(zz1(ii))
                    Do
                        fb2 = Mid(zz1(ii), jj + 1, 1)
                        If fb2 = "=" Then ' We need to skip all the cards that were played as a matter of follows suit from that on.
                            ' jj moves past the closing "=", so the text between the marks is not
                            ' turned round. With no closing "=", the "=" is swapped like a card.
                            kk = InStr((jj + 2), zz1(ii), "=", CompareMethod.Binary)
                            If kk > 0 Then jj = kk + 1
                        End If
                        If (jj + 2) <= mm Then
                            fb2 = Mid(zz1(ii), jj + 1, 1)
                            myuppr = Mid(zz1(ii), jj + 2, 1)
                        Else
                            fb2 = " "
                            myuppr = " "
                        End If
                        ' Tokens with "-" in either of their first two places are left alone, as
                        ' is a token that starts on the row's last character.
                        If fb2 <> "-" And myuppr <> "-" And (jj + 2) <= mm Then
                            Mid(zz1(ii), jj + 1, 1) = myuppr
                            Mid(zz1(ii), jj + 2, 1) = fb2
                        End If
                        jj = InStr(jj + 1, zz1(ii), findbased, CompareMethod.Binary)
                    Loop Until jj <= 0
                Next

                findbased = "="
                For ii = 1 To iCardRows
                    jj = InStr(zz1(ii), findbased, CompareMethod.Binary)
                    While (jj > 0)
                        Mid(zz1(ii), jj, 1) = "("
                        kk = InStr(zz1(ii), findbased, CompareMethod.Binary)
                        If kk > 0 Then Mid(zz1(ii), kk, 1) = ")"
                        jj = InStr(zz1(ii), findbased, CompareMethod.Binary)
                    End While
                    ' Six spaces match the width of "PLAY: ", so the card rows line up under the
                    ' header's seat letters.
                    zz1(ii) = "      " + Trim(zz1(ii))
                Next

                ' Only the marker's length, seven, is kept. Note lines are taken to start with the
                ' marker, so cutting from position 7 keeps its opening quote.
                findbased = "[Note " & Char.ConvertFromUtf32(34)
                ii7 = Len(findbased)
                findbased = Char.ConvertFromUtf32(34) + "]"
                ' Note lines are numbered 1, 2, ... by their position after iCardRows. Each is cut at
                ' the closing quote and bracket.
                For ii = (iCardRows + 1) To iLines
                    ' Notes are numbered by their position after the card rows: '[Note "1:strong"]
                    ' ' as the first note becomes 'REM: (1) "1:strong"] ' and is then cut to 'REM:
                    ' (1) "1:strong'.
                    zz1(ii) = "REM: (" + CType((ii - iCardRows), String) + ") " + Mid(zz1(ii), ii7)
                    jj = InStr(zz1(ii), findbased, CompareMethod.Binary)
                    If jj > 0 Then
                        zz1(ii) = Left(zz1(ii), jj - 1)
                    End If
                Next

                ' Every "-" in every line becomes "...", adding two characters each time.
                findbased = "-"
                ii7 = Len(findbased)
                For ii = 1 To iLines
                    jj = InStr(zz1(ii), findbased, CompareMethod.Binary)
                    While (jj > 0)
                        zz1(ii) = Left(zz1(ii), jj - 1) + "..." + Mid(zz1(ii), jj + 1)
                        jj = InStr(zz1(ii), findbased, CompareMethod.Binary)
                    End While
                Next

                ' iLines is at least 1 on both paths above, so zz1(1) always exists; the lines are
                ' joined with CRLF and written by one PrintLine.
                sPlayText = zz1(1)
                For ii = 2 To iLines
                    sPlayText = sPlayText + Chr(13) + Chr(10) + zz1(ii)
                Next

                PrintLine(fnRev, sPlayText)

                ' iTable counts the boards with play written since the last deal header.
                iTable = iTable + 1
            End If

        Next nPBNcls
        FileClose(fnRev)

        ' Counts every board handled, including boards that got no deal block.
        Return (CBFboNuW)
    End Function


End Module
