' Converts one LIN record string into the fields of the shared nPBNty record, then passes that
' record on through mkDealToBern and mySetPBNclsData. myParseLIN reads room, board, vulnerability,
' dealer and hands from the qx and md fields. It takes declarer, contract and result from the
' aDeclarer, aContract and aResult arrays at index dnu, and players from aPlayer. It then computes
' a North-South score and rebuilds the auction and play text from the mb and pc fields.
' myParseLINDeal handles a bare hand string with dealer and vulnerability passed in; both write
' into nPBNty, so fields a call does not set keep the previous deal's values.
Option Strict Off
Option Explicit On

Partial Public Module veltazo_bridgeFileRW
    ''' <summary>
    ''' Returns True once every section is parsed. Any runtime error, such as CShort on a non-digit
    ''' or an index outside an array, jumps to L0, which shows a message and returns False; fields
    ''' already written to nPBNty stay set.
    ''' </summary>
    Public Function myParseLIN(ByRef theDealx As String, ByRef dnu As Integer) As Boolean
        Dim temp, temp1 As String
        Dim t, x, y,
            i As Integer
        Dim s1, s2, s3, s4 As String
        Dim iDealer As Integer
        Dim iDeclarer, iShift, x1 As Integer
        ' Slot 0 is never assigned and stays 0. Slots 1 and 2 hold two candidate end positions
        ' handed to myMinPositiveButNotZero.
        Dim aQx(0 To 2) As Integer
        Dim acolor As String = " "
        Dim alsoRed As Boolean
        Dim sDeal, sRoom As String
        Dim bVulnBot As Boolean
        Dim s As String = ""
        Dim mySeparator, sAuctionText As String
        Dim aSplit() As String
        Dim sCallList() As String
        Dim aCARDBUF(0 To 7) As String
        Dim aCARD() As String
        Dim aMove(0 To 3) As String
        Dim ic As Integer

        mySeparator = "|"
        myParseLIN = False
        On Error GoTo L0

        '---get room
        sDeal = theDealx
        temp = "qx" & mySeparator
        temp1 = mySeparator & "md" & mySeparator
        s2 = mySeparator & mySeparator & "md" & mySeparator
        x = Len(temp)
        If InStr(1, sDeal, temp) > 0 Then
            y = InStr(1, sDeal, temp)
            aQx(1) = InStr(y, sDeal, temp1)
            aQx(2) = InStr(y, sDeal, s2)
            t = myMinPositiveButNotZero(aQx)
            If t > 1 Then
                ' The room text runs from "qx|" to the nearer of "|md|" and "||md|". Example:
                ' "qx|c12|md|" gives y=1, x=3, t=7, so Mid takes 7-3-1=3 characters, "c12".
                sRoom = Trim(Mid(sDeal, y + x, t - x - y))
                ' Closed needs C as the first letter. A C elsewhere gives Open, and no C at all
                ' gives "?".
                If InStr(UCase(sRoom), "C") > 0 Then
                    nPBNty.PBNroom = IIf(UCase(Left(sRoom, 1)) = "C", "Closed", "Open")
                Else
                    nPBNty.PBNroom = "?"
                End If

                ' With "BOARD" present, the board is the next three characters with any "|"
                ' removed. Otherwise it is everything after the first character, so "c12" yields
                ' "12".
                y = InStr(UCase(sRoom), "BOARD")
                If y > 0 Then
                    s = Trim(Mid(sRoom, y + 5, 3))
                    nPBNty.PBNboard = Replace(s, mySeparator, "")
                Else
                    nPBNty.PBNboard = Mid(sRoom, 2)
                End If
            Else
            End If
        End If

        '---The deal
        temp = "md" & mySeparator
        If InStr(1, sDeal, temp) > 0 Then
            x = Len(temp)
            y = InStr(1, sDeal, temp)
            temp1 = mySeparator & "ob"
            s2 = mySeparator & "sv"
            t = InStr(y, sDeal, temp1)
            ' Without "|ob", t is set 5 past "|sv". The slice then ends on the first character of
            ' the sv value, and the hands go through Add13Cards below.
            If t = 0 Then
                t = 5 + InStr(y, sDeal, s2)
                alsoRed = True
            Else
                alsoRed = False
            End If
            sRoom = Trim(Mid(sDeal, y + x, t - x - y))
            ' Only 0 or O, B, N and E set a vulnerability. Any other letter leaves PBNvulnerable as
            ' it was.
            s = UCase(Right(sRoom, 1))

            If s = "0" Or s = "O" Then
                nPBNty.PBNvulnerable = "None"
            Else
                If s = "B" Then
                    nPBNty.PBNvulnerable = "All"
                Else
                    If s = "N" Then
                        nPBNty.PBNvulnerable = "NS"
                    Else
                        If s = "E" Then
                            nPBNty.PBNvulnerable = "EW"
                        End If
                    End If
                End If
            End If
            ' The first character must be a digit, or the error handler runs.
            iDealer = CShort(Left(sRoom, 1))

            If alsoRed Then
                sRoom = Add13Cards(UCase(sRoom))
            End If

            temp = Left(sRoom, 1)
            y = CShort(temp)
            ' Digit 1 gives 1+(2 Mod 4)=3, "S"; 2 gives "W"; 3 gives "N"; 4 gives 1+(5 Mod 4)=2,
            ' "E".
            nPBNty.PBNdealer = Mid("NESW", 1 + (y + 1) Mod 4, 1)

            sRoom = Mid(sRoom, 2)
            sRoom = Replace(sRoom, ",", " ")
            sRoom = Replace(sRoom, "S", "")
            sRoom = Replace(sRoom, "H", ".")
            sRoom = Replace(sRoom, "D", ".")
            sRoom = Replace(sRoom, "C", ".")

            s1 = sRoom & " "
            ' The offsets assume four 16-character hands, each followed by a space. Hands 1 and 2
            ' fill characters 1-33, and hands 3 and 4 fill 35-68 with the added space, so the
            ' result is hand 3, 4, 1, 2 after "N:".
            s3 = Trim("N:" & Mid(s1, 35, 34) & Mid(s1, 1, 33))
            nPBNty.PBNdeal = s3

            temp = Mid(nPBNty.PBNdeal, 3)
            myOK = mkDealToBern(temp, True)
        End If

        ' aPlayer holds the open room in slots 1-4 and the closed room in 5-8, each in South,
        ' West, North, East order. A "?" room uses the open slots.
        If nPBNty.PBNroom = "Closed" Then
            nPBNty.PBNnorth = aPlayer(7)
            nPBNty.PBNeast = aPlayer(8)
            nPBNty.PBNsouth = aPlayer(5)
            nPBNty.PBNwest = aPlayer(6)
        Else
            nPBNty.PBNnorth = aPlayer(3)
            nPBNty.PBNeast = aPlayer(4)
            nPBNty.PBNsouth = aPlayer(1)
            nPBNty.PBNwest = aPlayer(2)
        End If


        '~~~ declarer
        nPBNty.PBNdeclarer = aDeclarer(dnu)
        ' Gives 1-4 for N, E, S, W, or 0 when the declarer is not one of them. The play section
        ' later turns these into 1, 2, 3, 0.
        iDeclarer = InStr("NESW", nPBNty.PBNdeclarer)

        '~~~ contract
        nPBNty.PBNcontract = aContract(dnu)

        temp = mySeparator & "mc" & mySeparator
        temp1 = mySeparator & "pg" & mySeparator
        t = 0
        y = InStr(sDeal, temp)
        x = Len(temp)
        If y > 0 Then
            t = InStr(y, sDeal, temp1)
        End If

        ' The "|mc|" value is only compared with aResult(dnu). A mismatch warns, but aResult is
        ' still stored.
        If y > 0 And t > 0 Then
            s4 = Mid(sDeal, y + x, t - y - x)
            If s4 <> aResult(dnu) Then
                MsgBox("Discrepency in result calculation" & vbNewLine &
                       "From header reult is " & aResult(dnu) & vbNewLine &
                       "From deal data the same is " & s4,
                       MsgBoxStyle.Exclamation, Title:="Possible error")
            End If
        End If

        nPBNty.PBNresult = aResult(dnu)

        '~~~ score
        Dim bIsDoubled As Boolean
        Dim bIsRedoubled As Boolean
        bIsDoubled = False
        bIsRedoubled = False
        ' XX is tested first because a redoubled contract also contains X.
        If InStr(nPBNty.PBNcontract, "XX") > 0 Then
            bIsRedoubled = True
        Else
            If InStr(nPBNty.PBNcontract, "X") > 0 Then
                bIsDoubled = True
            End If
        End If
        If nPBNty.PBNvulnerable = "None" Then
            bVulnBot = False
        Else
            If nPBNty.PBNvulnerable = "All" Then
                bVulnBot = True
            Else
                If nPBNty.PBNvulnerable = "NS" Then
                    bVulnBot = IIf(InStr("NS", nPBNty.PBNdeclarer) > 0, True, False)
                Else
                    If nPBNty.PBNvulnerable = "EW" Then
                        bVulnBot = IIf(InStr("EW", nPBNty.PBNdeclarer) > 0, True, False)
                    End If
                End If
            End If
        End If

        ' x is the level from the first character, or 0 for a "P" or empty contract. y is the
        ' trick count, or 0 when aResult is empty.
        If Left(aContract(dnu), 1) = "P" Then
            x = 0
        Else
            If Len(aContract(dnu)) > 0 Then
                x = CShort(Left(aContract(dnu), 1))
            Else
                x = 0
            End If
        End If

        If Len(aResult(dnu)) = 0 Then
            y = 0
        Else
            y = CShort(aResult(dnu))
        End If

        ' The score is from North-South's side, so a CalcScore value of 420 with East declaring is
        ' stored as "NS -420".
        If nPBNty.PBNdeclarer = "N" Or nPBNty.PBNdeclarer = "S" Then
            nPBNty.PBNscore = "NS " & CalcScore(Mid(nPBNty.PBNcontract, 2, 1), bVulnBot, x, y, bIsDoubled, bIsRedoubled)
        Else
            nPBNty.PBNscore = "NS " & 0 - CalcScore(Mid(nPBNty.PBNcontract, 2, 1), bVulnBot, x, y, bIsDoubled, bIsRedoubled)
        End If

        'auction
        If InStr(1, sDeal, "mb" & mySeparator) > 0 Then
            y = Len("mb" & mySeparator)
            t = InStr(1, sDeal, "mb" & mySeparator)
            x = InStr(t, sDeal, mySeparator & "pg")
            ' "|mb" is appended so that the last call also ends in "|mb".
            sAuctionText = Trim(Mid(sDeal, t + y, x - y - t)) & mySeparator & "mb"
            ReDim sCallList(0 To 1)
            t = 1
            x = InStr(t, sAuctionText, mySeparator & "mb")
            Do While x > 0
                sRoom = Mid(sAuctionText, t, x - t)
                ' A trailing N becomes NT ("1n" to "1NT") and a trailing P becomes Pass. A leading
                ' D becomes X and a leading R becomes XX.
                If UCase(Right(sRoom, 1)) = "N" Then
                    sRoom = UCase(sRoom) & "T"
                End If
                If UCase(Right(sRoom, 1)) = "P" Then
                    sRoom = "Pass"
                End If
                If UCase(Left(sRoom, 1)) = "D" Then
                    sRoom = "X"
                End If
                If UCase(Left(sRoom, 1)) = "R" Then
                    sRoom = "XX"
                End If
                ' Index 0 is never filled, because calls start at index 1. The slot added after
                ' the last call is dropped after the loop.
                sCallList(UBound(sCallList)) = sRoom
                ReDim Preserve sCallList(0 To UBound(sCallList) + 1)
                ' Moves t past "|mb|" (x + 3 + 1) to the start of the next call.
                t = x + y + 1
                x = InStr(t, sAuctionText, mySeparator & "mb")
            Loop
            ReDim Preserve sCallList(0 To UBound(sCallList) - 1)

            alsoRed = False
            ' Four closing passes collapse into one "AP". Example: four Pass calls at indices 1-4
            ' leave sCallList(1)="AP" and UBound 1, so the three-pass test below is skipped.
            If sCallList(UBound(sCallList) - 3) = "Pass" And
               sCallList(UBound(sCallList) - 2) = "Pass" And
               sCallList(UBound(sCallList) - 1) = "Pass" And
               sCallList(UBound(sCallList)) = "Pass" Then
                alsoRed = True
            End If
            If alsoRed Then
                sCallList(UBound(sCallList) - 3) = "AP"
                ReDim Preserve sCallList(0 To UBound(sCallList) - 3)
            End If

            alsoRed = False
            ' Three closing passes after a bid also become "AP", so "1S Pass Pass Pass" ends as
            ' "1S AP".
            If UBound(sCallList) >= 3 Then
                If sCallList(UBound(sCallList) - 2) = "Pass" And
                   sCallList(UBound(sCallList) - 1) = "Pass" And
                   sCallList(UBound(sCallList)) = "Pass" Then
                    alsoRed = True
                End If
            End If
            If alsoRed Then
                sCallList(UBound(sCallList) - 2) = "AP"
                ReDim Preserve sCallList(0 To UBound(sCallList) - 2)
            End If

            sRoom = ""
            ' Calls are written four to a line, with nothing after the last one.
            For i = 1 To UBound(sCallList)
                sRoom = sRoom & sCallList(i)
                If i <> UBound(sCallList) Then
                    If i Mod 4 = 0 Then
                        sRoom = sRoom & vbNewLine
                    Else
                        sRoom = sRoom & " "
                    End If
                End If
            Next i
            nPBNty.PBNauction = sRoom
        End If

        ReDim aSplit(0 To 1)
        x = 1
        i = 1
        temp = mySeparator & mySeparator & "pc" & mySeparator
        temp1 = mySeparator & "pg" & mySeparator
        s2 = mySeparator & "mc" & mySeparator
        y = Len(temp)
        ' Each trick is the text from "||pc|" up to the nearer "|pg|" or "|mc|". With neither
        ' after it, the trick runs to the record's last "|".
        Do While InStr(i, sDeal, temp) > 0
            x = InStr(i, sDeal, temp)
            aQx(1) = InStr(x, sDeal, temp1)
            aQx(2) = InStr(x, sDeal, s2)
            If aQx(1) + aQx(2) = 0 Then aQx(1) = InStrRev(sDeal, mySeparator)
            t = myMinPositiveButNotZero(aQx)
            If t > x Then
                aSplit(UBound(aSplit)) = Trim(Mid(sDeal, x + y, t - y - x))
                ReDim Preserve aSplit(0 To UBound(aSplit) + 1)
                i = t
            End If
        Loop
        ' Drops the empty slot left after the last trick, unless no trick was found.
        If UBound(aSplit) > 1 Then
            ReDim Preserve aSplit(0 To UBound(aSplit) - 1)
        End If

        temp = UCase(mySeparator & "pc" & mySeparator)
        y = Len(s)
        For x = 1 To UBound(aSplit)
            ' A trick such as "s2|pc|S5|pc|SA|pc|S3" becomes "S2 S5 SA S3".
            s = UCase(aSplit(x))
            aSplit(x) = Replace(s, temp, " ")

            ' iDealer is reused here as the lead card's suit index, 0-3 for S, H, D, C. acolor
            ' holds the lead card's rank.
            iDealer = InStr("SHDC", UCase(Left(aSplit(x), 1))) - 1
            acolor = Mid(aSplit(x), 2, 1)

            '--- make it a 4 card string
            aCARD = Split(aSplit(x), " ")
            i = UBound(aCARD)
            ' A trick with fewer than four cards is padded with " -" up to index 3.
            If i <= 2 Then
                ReDim Preserve aCARD(0 To 3)
            End If
            For ic = i + 1 To 3
                aCARD(ic) = " -"
            Next ic

            '--- find the player
            For t = 0 To 3
                ' x1 ends as the last t whose MyCrdN(t, suit) contains the lead rank. If none
                ' matches, x1 keeps its value from the previous trick.
                If InStr(MyCrdN(t, iDealer), acolor) > 0 Then
                    x1 = t
                End If
            Next t
            '--- shift all so that indicides match what happened
            '    actually when playing
            iDeclarer = (iDeclarer + 4) Mod 4
            ' Example: iDeclarer 1 and x1 3 give iShift (0-3+1+4) Mod 4 = 2. aMove then gets
            ' aCARD(2), aCARD(3), aCARD(0), aCARD(1), and the lead lands in slot 2.
            iShift = (0 - x1 + iDeclarer + 4) Mod 4
            For t = 0 To 3
                aMove(t) = aCARD((t + iShift + 4) Mod 4)
            Next t
            ' Only unplayed slots at the end are cut.
            For t = 3 To 1 Step -1
                If aMove(t) = " -" And t = UBound(aMove) Then
                    ReDim Preserve aMove(0 To t - 1)
                End If
            Next t

            aSplit(x) = Join(aMove, " ")
        Next x

        ' A last trick of at most 8 characters has at most three cards ("S2 S5 SA") and gets " *"
        ' appended. A full last trick gets its own "*" line when there are at most 12 tricks, and
        ' 13 full tricks get none.
        If Len(aSplit(UBound(aSplit))) <= 8 Then
            aSplit(UBound(aSplit)) = aSplit(UBound(aSplit)) & " *"
        Else
            If UBound(aSplit) <= 12 Then
                x = UBound(aSplit)
                ReDim Preserve aSplit(0 To 1 + x)
                aSplit(UBound(aSplit)) = aSplit(UBound(aSplit)) & "*"
            End If
        End If

        ' The tricks start at index 1; index 0 is left out.
        s = Mid(Join(aSplit, vbNewLine), 1 + Len(vbNewLine))
        ' Play is kept only when the record has a "||pc|" field; otherwise PBNplay is cleared.
        If InStr(sDeal, mySeparator & mySeparator & "pc" & mySeparator) = 0 Then
            nPBNty.PBNplay = ""
        Else
            nPBNty.PBNplay = s
        End If

        ' mySetPBNclsData(0) runs only after the nPBNty fields are set. Its result goes to
        ' veltazoMain.bOK, while this function still returns True.
        veltazoMain.bOK = mySetPBNclsData(0)
        Return True
L0:
        MsgBox("Unfortunately there is no official specification of" & vbNewLine &
               "LIN-files. Thus some of them cannot be decoded auto-" & vbNewLine &
               "matically. Unfortunately this is one of those. If " & vbNewLine &
               "your need is only to convert the deals, a solution" & vbNewLine &
               "is perhaps to use selection 'Simple LIN files' in this" & vbNewLine &
               "program." & vbNewLine,
               MsgBoxStyle.Information,
               Title:="LIN file problem")
        Return myParseLIN
    End Function

    ''' <summary>
    ''' For the simple format, the deal has no dealer digit. Vulnerability falls back to
    ''' dealNo2Vuln(dnu) for any code other than 0, O, B, N or E.
    ''' </summary>
    Public Function myParseLINDeal(ByRef theDealx As String, ByRef iDealerNU As Integer, ByRef sVulnInfo As String, ByRef dnu As Integer) As Boolean
        ' Any runtime error goes to L0, which shows a message and returns False.
        On Error GoTo L0
        myParseLINDeal = False
        Dim temp, temp2 As String
        Dim x As Integer

        ' The code is compared exactly as given, without UCase, so a lower-case "b" falls through
        ' to dealNo2Vuln.
        If sVulnInfo = "0" Or sVulnInfo = "O" Then
            nPBNty.PBNvulnerable = "None"
        Else
            If sVulnInfo = "B" Then
                nPBNty.PBNvulnerable = "All"
            Else
                If sVulnInfo = "N" Then
                    nPBNty.PBNvulnerable = "NS"
                Else
                    If sVulnInfo = "E" Then
                        nPBNty.PBNvulnerable = "EW"
                    Else
                        x = dnu
                        nPBNty.PBNvulnerable = dealNo2Vuln(x)
                    End If
                End If
            End If
        End If

        nPBNty.PBNdealer = Mid("NESW", 1 + (iDealerNU + 1) Mod 4, 1)
        ' The board number is the deal number itself.
        nPBNty.PBNboard = dnu

        ' theDealx is ByRef, so the caller's string is rewritten in place.
        theDealx = Replace(theDealx, ",", " ")
        theDealx = Replace(theDealx, "S", "")
        theDealx = Replace(theDealx, "H", ".")
        theDealx = Replace(theDealx, "D", ".")
        theDealx = Replace(theDealx, "C", ".")

        temp = theDealx & " "
        ' This is the same cut as in myParseLIN, starting at character 1 because there is no
        ' dealer digit.
        temp2 = Trim("N:" & Mid(temp, 35, 34) & Mid(temp, 1, 33))
        nPBNty.PBNdeal = temp2

        temp = Mid(nPBNty.PBNdeal, 3)
        myOK = mkDealToBern(temp, True)

        veltazoMain.bOK = mySetPBNclsData(0)

        Return True
L0:
        MsgBox("Unexplained error in function myParseLinDeal")
        Return myParseLINDeal
    End Function
End Module
