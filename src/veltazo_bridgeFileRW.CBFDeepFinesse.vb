' Converts Deep Finesse text files into PBN records, and rewrites suit-labelled hand text into
' dotted PBN holdings. rdDeepFinesse reads the whole file and splits it at each line that begins
' with "Deal:". For each chunk it reads the deal number, the four hands from fixed columns, the
' contract, the declarer, the play and the commentary, writing them into the shared MyCrdN grid
' and nPBNty record. Each deal goes to mySetPBNclsData and the record is reset before the next
' one. myParseCBF stands alone, and it fills in missing suit labels only when MyFileTypeIn is 8.
Partial Public Module veltazo_bridgeFileRW

    Public Function myParseCBF(ByRef a1 As String) As String

        Dim a, b As Integer
        Dim suitLetters As String = "SHDC"
        Dim textS As Char

        ' Slots 1 to 4 hold S, H, D, C, found by the letter's position in suitLetters. Slot 0 is
        ' not used.
        Dim textParts() As String : ReDim textParts(4)

        Dim textA As String

        textA = a1

        Dim myStr1 As String

        ' Spaces, and then dashes, are removed until none remain, so a void written "-" becomes an
        ' empty part. Parsing below needs each label to be exactly the one letter before its
        ' colon.
        a = InStr(textA, " ")
        Do While a > 0
            textA = Left(textA, a - 1) & Mid(textA, a + 1)
            a = InStr(textA, " ")
        Loop
        a = InStr(textA, "-")
        Do While a > 0
            textA = Left(textA, a - 1) & Mid(textA, a + 1)
            a = InStr(textA, "-")
        Loop

        myStr1 = textA

        ' Missing labels are added so that all four exist. The step of 3 visits only S (1), which
        ' is added at the front, and C (4), which is added at the end.
        If MyFileTypeIn = 8 Then

            a = 1
            Do
                If InStr(myStr1, Mid(suitLetters, a, 1)) = 0 Then
                    If a = 1 Then myStr1 = "S:" & myStr1
                    If a = 4 Then myStr1 = myStr1 & "C:"
                End If
                a = a + 3
            Loop While a <= 4

            ' D is checked before H because a missing H is inserted just before D, which must
            ' exist by then. C is already certain from the loop above.
            a = 3
            Do
                If InStr(myStr1, Mid(suitLetters, a, 1)) = 0 Then
                    b = InStr(myStr1, Mid(suitLetters, a + 1, 1))
                    myStr1 = Left(myStr1, b - 1) & Mid(suitLetters, a, 1) & ":" & Mid(myStr1, b)
                End If
                a = a - 1
            Loop While a >= 2
        End If

        textA = myStr1

        ' Worked example: with "S:AKQH:JTD:98C:2", S picks slot 1 and the text after "S:" is
        ' "AKQH:JTD:98C:2". Its colon is at 5, so the cards are the first 3 characters, "AKQ", and
        ' the text restarts at "H:". Parts are placed by their letter, so the order of the input
        ' does not matter.
        textS = Left(textA, 1) : a = InStr(suitLetters, textS)
        textA = Mid(textA, 3) : b = InStr(textA, ":") : textParts(a) = Left(textA, b - 2)
        textA = Mid(textA, b - 1)

        textS = Left(textA, 1) : a = InStr(suitLetters, textS)
        textA = Mid(textA, 3) : b = InStr(textA, ":") : textParts(a) = Left(textA, b - 2)
        textA = Mid(textA, b - 1)

        textS = Left(textA, 1) : a = InStr(suitLetters, textS)
        textA = Mid(textA, 3) : b = InStr(textA, ":") : textParts(a) = Left(textA, b - 2)
        textA = Mid(textA, b - 1)

        ' The last part has no colon after it, so all the remaining text is its cards.
        textS = Mid(textA, 1, 1) : a = InStr(suitLetters, textS)
        textA = Mid(textA, 3)
        textParts(a) = textA

        myParseCBF = textParts(1) & "." & textParts(2) & "." & textParts(3) & "." & textParts(4)

    End Function


    ''' <summary>
    ''' Returns the upper bound of pbn, which is the number of deals kept, or 0 when none is kept.
    ''' The deals themselves leave through mySetPBNclsData, not through the return value.
    ''' </summary>
    Public Function rdDeepFinesse(ByRef fi As String) As Integer
        Dim i As Integer
        Dim mystr As String
        Dim a As String
        Dim b As String
        Dim c As String
        Dim pointer As Integer

        Dim strState As String


        Dim myIndex As Integer
        Dim myLth As Integer

        Dim numFirst As Integer

        Dim nE As Integer
        Dim pbn() As String
        Dim myDealMarker As String : myDealMarker = vbCrLf & "Deal:"
        Dim myLeadMarker As String : myLeadMarker = vbCrLf & "Lead:"


        i = myZeroOldPBN() : i = myZeroPBNty() : i = myZeroPBN()
        myLth = CInt(FileLen(myFileIn))
        i = myZeroOldPBN()

        myHDLin = FreeFile()
        i = 0
        binLength = CInt(FileLen(myFileIn))

        ' FileGet on a string in Binary mode reads as many bytes as the string holds, so a buffer
        ' the length of the file reads the whole file.
        binString = New String(" "c, binLength)

        FileOpen(myHDLin, myFileIn, OpenMode.Binary)
        FileGet(myHDLin, binString)

        FileClose(myHDLin)
        binString = Trim(binString)

        numFirst = 1

        nE = 0

        ReDim pbn(1)

        ' Text before the first marker is dropped, so the first chunk starts at position 1. With
        ' no marker at all, nE stays 0 and the split loop is skipped.
        i = InStr(binString, myDealMarker)

        If i > 0 Then
            binString = Mid(binString, i)
        End If

        i = InStr(binString, myDealMarker)
        If i > 0 Then
            nE = InStr(i + 1, binString, myDealMarker)
        End If

        i = Len(myDealMarker)

        myIndex = 1
        Do While nE > 0

            ' pbn(0) stays unused, so deals start at index 1. Each chunk still begins with the
            ' CRLF of its marker, and it keeps the next marker's CRLF, which ends its last line.
            pbn(UBound(pbn)) = Trim(Mid(binString, numFirst, nE - numFirst + 2))

            ' The search resumes past the whole marker, while the next chunk starts at that
            ' marker's CRLF.
            myIndex = nE + i

            numFirst = nE

            ReDim Preserve pbn(UBound(pbn) + 1)

            nE = InStr(myIndex, binString, myDealMarker)

        Loop

        ' The text after the last marker counts as a deal only when more than 80 characters
        ' remain; otherwise the slot the loop added is removed. Worked example: three markers fill
        ' slots 1 and 2 in the loop and slot 3 here, and the function returns 3.
        If Len(Trim(Mid(binString, myIndex))) > 80 Then
            pbn(UBound(pbn)) = Trim(Mid(binString, numFirst))
        Else
            ReDim Preserve pbn(UBound(pbn) - 1) ' decrease UBound by 1 to ignore last entry
        End If

        For nE = 1 To UBound(pbn)

            Dim dealNo As Integer
            Dim strDealNo As String

            ' The grid is cleared for each deal because voids are never written into it below.
            bOK = myZeroCRDn()

            mystr = pbn(nE)

            Do While Left(mystr, 2) = vbCrLf Or Left(mystr, 2) = "--" ' skip blank lines and remarks

                If Left(mystr, 2) = vbCrLf Then
                    mystr = Mid(mystr, 3)
                ElseIf Left(mystr, 2) = "--" Then
                    pointer = InStr(mystr, vbCrLf)

                    If pointer > 0 Then
                        ' The remark's CRLF is kept, so the next pass strips it as a blank line.
                        mystr = Mid(mystr, pointer)
                    End If
                End If


            Loop

            ' The first line is the deal header. The deal number sits in columns 7 to 10, just
            ' after "Deal: ", and it sets the dealer, vulnerability and board.
            i = InStr(mystr, vbCrLf) : a = Left(mystr, i - 1) : mystr = Mid(mystr, i + 2)

            strDealNo = Trim(Mid(a, 7, 4)) : dealNo = CInt(strDealNo)
            nPBNty.PBNdealer = dealNo2Dealer(dealNo)
            nPBNty.PBNvulnerable = dealNo2Vuln(dealNo)
            nPBNty.PBNboard = CStr(dealNo)


            ' Columns 34 to 58 hold four space-separated holdings for suits j = 0 to 3. The
            ' trailing space lets every pass find a separator, and "-" leaves that suit empty.
            a = Trim(Mid(a, 34, 25)) & " "
            For j = 0 To 3

                i = InStr(a, Space(1))
                b = Trim(Left(a, i))
                If b <> "-" Then
                    MyCrdN(0, j) = b
                End If

                a = Trim(Mid(a, i)) & Space(1)

            Next

            ' On the second line, columns 20 to 44 give hand 3, and columns 52 up to the line end
            ' give hand 1.
            a = Trim(Mid(mystr, 20, 25)) & Space(1)
            For j = 0 To 3
                i = InStr(a, Space(1))
                b = Trim(Left(a, i))
                If b <> "-" Then
                    MyCrdN(3, j) = b
                End If

                a = Trim(Mid(a, i)) & Space(1)
            Next

            a = Trim(Mid(mystr, 52, 35))
            i = InStr(a, vbCrLf) : a = Left(a, i - 1) & Space(1)
            For j = 0 To 3

                i = InStr(a, Space(1))
                b = Trim(Left(a, i))
                If b <> "-" Then
                    MyCrdN(1, j) = b
                End If

                a = Trim(Mid(a, i)) & Space(1)
            Next

            ' The first 19 columns carry a label and a contract such as "3n-S", which becomes
            ' "3NT" with declarer S. A colon past column 10 sets bEndPosition, and the declarer
            ' then comes from the next line instead.
            strState = Trim(Left(mystr, 19)) : i = InStr(strState, ":") : bEndPosition = IIf(i > 10, True, False) : strState = Trim(Mid(strState, i + 1))
            i = InStr(strState, "-") : nPBNty.PBNcontract = UCase(Left(strState, i - 1))
            If Right(nPBNty.PBNcontract, 1) = "N" Then : nPBNty.PBNcontract = nPBNty.PBNcontract & "T" : End If
            If Not bEndPosition Then : nPBNty.PBNdeclarer = Mid(strState, i + 1, 1) : End If

            i = InStr(mystr, vbCrLf) : a = Left(mystr, i - 1) : mystr = Mid(mystr, i + 2)

            strState = Trim(Left(mystr, 19)) : i = InStr(strState, ":")
            strState = Trim(Mid(strState, i + 1, 6))
            ' The seat letter maps to the seat before it in N, E, S, W order. N gives (2+1) Mod 4
            ' = 3, which is W, and E gives 4 Mod 4 = 0, which is N. A letter outside NESW gives 2,
            ' which is S.
            i = (2 + InStr("NESW", Left(strState, 1))) Mod 4
            If bEndPosition Then nPBNty.PBNdeclarer = Mid("NESW", i + 1, 1)

            a = Trim(Mid(mystr, 34, 25)) : i = InStr(a, vbCrLf) : a = Left(a, i - 1) & Space(1)
            For j = 0 To 3

                i = InStr(a, Space(1))
                b = Trim(Left(a, i))
                If b <> "-" Then
                    MyCrdN(2, j) = b
                End If
                a = Trim(Mid(a, i)) & Space(1)
            Next

            ' All four hands are in MyCrdN by now, so the grid can be turned into the PBN deal
            ' string.
            nPBNty.PBNdeal = myCRDn2PBN()

            i = InStr(mystr, myLeadMarker) : pointer = Len(myLeadMarker)
            If i > 0 Then
                c = Space(1) & Mid(mystr, i + pointer)
            Else
                c = "?" ' no leading card found
            End If

            i = InStr(c, vbCrLf)
            If i > 0 Then
                c = Left(c, i - 1)
            Else
                c = "?"
            End If

            c = Trim(c)

            If UCase(c) = "ANY" Or c = "" Then : c = "?" : End If

            ' Double spaces separate tricks, so each becomes a line break. A full trick of four
            ' 2-character cards is 11 characters, plus CRLF makes 13.
            c = Replace(c, Space(2), vbCrLf) : c = Trim(c)

            If c <> "?" Then
                i = Len(c) Mod 13 ' check if lead card is only card missed.

                If i = 0 Then
                    c = c & "*" ' replay option default 1t
                Else
                    pointer = Len(c)
                    If Right(c, 2) = vbCrLf Then
                        c = Left(c, pointer - 2)   ' get rid of trailing cr/lf
                    End If
                    c = Trim(c)

                    ' The remainder shows how many cards the last trick holds, and the trick is
                    ' padded with "-" up to four cards. For example, "SA" has length 2, so it
                    ' becomes "SA - - -", a CRLF and "*". A remainder other than 2, 5, 8 or 11
                    ' adds nothing.
                    pointer = Len(c) Mod 13

                    If pointer = 2 Then
                        c = c & Space(1) & "- - -" & vbCrLf & "*" ' replay option default 1t
                    ElseIf pointer = 5 Then
                        c = c & Space(1) & "- -" & vbCrLf & "*" ' replay option default 1t
                    ElseIf pointer = 8 Then
                        c = c & Space(1) & "-" & vbCrLf & "*" ' replay option default 1t
                    ElseIf pointer = 11 Then
                        c = c & vbCrLf & "*" ' replay option default 1t
                    End If

                End If
            End If

            nPBNty.PBNplay = c

            ' The commentary runs from "Commentary:" to the end of the chunk. One leading line
            ' break and up to four trailing ones are removed; if there is no commentary,
            ' PBNcommentMain is not set here.
            i = InStr(mystr, "Commentary:")
            pointer = Len("Commentary:")
            If i > 0 Then
                mystr = Mid(mystr, i + pointer)
                i = InStr(mystr, vbCrLf)
                If i = 1 Then
                    mystr = Trim(Mid(mystr, 3))
                End If
                pointer = Len(mystr)
                If Right(mystr, 2) = vbCrLf Then
                    mystr = Left(mystr, pointer - 2)
                End If
                pointer = Len(mystr)
                If Right(mystr, 2) = vbCrLf Then
                    mystr = Left(mystr, pointer - 2)
                End If
                pointer = Len(mystr)
                If Right(mystr, 2) = vbCrLf Then
                    mystr = Left(mystr, pointer - 2)
                End If
                pointer = Len(mystr)
                If Right(mystr, 2) = vbCrLf Then
                    mystr = Left(mystr, pointer - 2)
                End If
                nPBNty.PBNcommentMain = mystr
            End If

            ' The filled record is stored, then reset with myZeroPBNty before the next deal.
            bOK = mySetPBNclsData(0)
            myOK = myZeroPBNty()

        Next

        ' bEndPosition is module state set for each deal, so it is cleared before returning.
        bEndPosition = False
        Return UBound(pbn)
    End Function


End Module
