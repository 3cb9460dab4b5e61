' Reads two deal-file formats into the shared PBN record nPBNty, one board at a time.
' rdWinDuplimat parses a text file that has a header of key=value lines and one encoded line per
' board, checking a header XOR checksum and a per-board XOR checksum before decoding each board.
' rdBigDeal parses a binary file of fixed 52-byte records. Both fill PBNdeal, PBNdealer,
' PBNvulnerable and PBNboard, then call mySetPBNclsData(0) to store the board and myZeroPBNty to
' clear the record, and that order must hold inside each loop. Both take the path from myFileIn
' and report problems in message boxes.
Imports System.IO

Partial Public Module veltazo_bridgeFileRW

    ''' <summary>
    ''' Header keys searched for in the WinDuplimat text, each followed by its value up to the next
    ''' CrLf; the Checksum value must equal the XOR of the other six numeric header values.
    ''' </summary>
    Public Const sFrBo As String = "From board="
    Public Const sToBo As String = "To board="
    Public Const snBotD As String = "Next board to duplimate="
    Public Const sPrintO As String = "PrintOuts="
    Public Const sDups As String = "Duplicates="
    Public Const sCheckS As String = "Checksum="
    Public Const sCryptokey As String = "Crypto key="
    Public Const sStatus As String = "Status="

    ''' <summary>
    ''' Returns the number of boards read, or -1 when a check fails or a runtime error occurs; each
    ''' failure is reported in a message box before returning.
    ''' </summary>
    Public Function rdWinDuplimat() As Integer
        Dim pos, t, x, j, dotPos, handOdd, handEven, sumLow, sumHigh, myX As Integer
        Dim sValue, mystring, handE, handW, handS, handN As String
        Dim cardChar As String = " "
        Dim FirstBoard As Integer, LastBoard As Integer
        Dim sKey As String

        rdWinDuplimat = -1

        sumHigh = 0
        sumLow = 0

        ' Any runtime error, including CShort or CLng on a non-numeric or out-of-range value,
        ' jumps to L0.
        On Error GoTo L0
        sumHigh = 0
        sumLow = 0
        FirstBoard = 1
        LastBoard = 1
        mystring = "This is not a WinDuplimate file with" & vbCrLf & "first line of file: " & vbCrLf & Chr(34) & UCase(WinDup) & Chr(34) & vbCrLf & vbCrLf & "Quitting read!" & vbCrLf & vbCrLf
        Dim mydeal, ss As String
        Dim bHasCr, crlf As Boolean
        Dim sOrigFile, original As String
        Dim fileno As Integer = FreeFile()
        Dim length As Integer = CInt(FileLen(myFileIn))
        ' Space(length) sizes the buffer so that FileGet in binary mode reads the whole file into
        ' one string.
        mydeal = Space(length)
        FileOpen(fileno, myFileIn, OpenMode.Binary)
        FileGet(fileno, mydeal)
        FileClose(fileno)
        '--- Check that the file has crlf and if lf or cr only then convert  
        If InStr(mydeal, vbCrLf) > 0 Then crlf = True Else crlf = False
        If Not crlf Then
            original = mydeal
            Dim bHasLf As Boolean
            If InStr(mydeal, vbLf) > 0 Then bHasLf = True Else bHasLf = False
            If InStr(mydeal, vbCr) > 0 Then bHasCr = True Else bHasCr = False
            ' With lone CR and LF both present, every CR is first turned into LF so that one
            ' LF-to-CrLf pass converts both kinds of break.
            If bHasCr And bHasLf Then
                MsgBox("The file" & vbCrLf & myFileIn & vbCrLf & "contains both CR and LF but no CrLf." & vbCrLf & "Trying to correct this", MsgBoxStyle.Exclamation, "Check the outcome!")
                mydeal = Replace(mydeal, vbCr, vbLf)
                mydeal = Replace(mydeal, vbLf, vbCrLf)
            Else
                If bHasCr Then
                    MsgBox("The file" & vbCrLf & myFileIn & vbCrLf & "contains CR but no CrLf." & vbCrLf & "Trying to correct this", MsgBoxStyle.Exclamation, "Check the outcome!")
                    mydeal = Replace(mydeal, vbCr, vbCrLf)
                Else
                    If bHasLf Then
                        MsgBox("The file" & vbCrLf & myFileIn & vbCrLf & "contains LF but no CrLf." & vbCrLf & "Trying to correct this.", MsgBoxStyle.Exclamation, "Check the outcome!")
                        mydeal = Replace(mydeal, vbLf, vbCrLf)
                    Else
                        MsgBox("The file" & vbCrLf & myFileIn & vbCrLf & "does not contains CR or LF or CrLf." & vbCrLf & "Cannot correct this", MsgBoxStyle.Critical, "Serious error!")
                    End If
                End If
            End If

            ' When a conversion was made, the untouched text is saved beside the input with _orig
            ' before the extension (deals.txt becomes deals_orig.txt, or _orig is appended if the
            ' path has no dot), and the converted text overwrites myFileIn.
            If bHasCr Or bHasLf Then
                dotPos = InStrRev(myFileIn, ".")
                If dotPos = 0 Then dotPos = Len(myFileIn) + 1
                sOrigFile = Left(myFileIn, dotPos - 1) & "_orig" & Mid(myFileIn, dotPos)
                fileno = FreeFile()
                FileOpen(fileno, sOrigFile, OpenMode.Binary)
                FilePut(fileno, original)
                FileClose(fileno)
                fileno = FreeFile()
                FileOpen(fileno, myFileIn, OpenMode.Binary)
                FilePut(fileno, mydeal)
                FileClose(fileno)
            End If
        End If

        '
        ' ---- begin reading and coding the file
        '
        ss = LCase(mydeal)
        ' Both sides are uppercased, so the WinDup marker is accepted in any case and anywhere in
        ' the file.
        pos = InStr(UCase(mydeal), UCase(WinDup))
        If pos = 0 Then
            MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error in file " & myFileIn)
            Exit Function
        End If

        mystring = "There is some problem with the file:" & vbCrLf & myFileIn & vbCrLf & vbCrLf & "Quitting read!" & vbCrLf & vbCrLf

        Dim status As Integer

        Dim Crypto As Integer, NextBoard As Integer, PrintOuts As Integer, checksum As Integer, Dups As Integer, boardChecksum As Integer
        ' Values are looked up in the lowercased copy ss; an empty result is treated as a missing
        ' key and ends the read.
        sValue = veltazo_realCommon.myGetDataToEnd(ss, sFrBo, vbCrLf, False)
        If sValue <> vbNullString Then
            FirstBoard = CShort(sValue)
        Else
            mystring = mystring & "Did not find 'From board=' in deal file."
            MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
            Exit Function
        End If
        sValue = veltazo_realCommon.myGetDataToEnd(ss, sToBo, vbCrLf, False)
        If sValue <> vbNullString Then
            LastBoard = CShort(sValue)
        Else
            mystring = mystring & "Did not find 'To board=' in deal file."
            MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
            Exit Function
        End If
        ' A reversed range is swapped so the loop below runs upward; this does not change the
        ' header checksum, since XOR ignores order.
        If FirstBoard > LastBoard Then
            x = FirstBoard
            FirstBoard = LastBoard
            LastBoard = x
        End If
        veltazo_bridgeCommon.FirstDupDeal = FirstBoard
        veltazo_bridgeCommon.LastDupDeal = LastBoard
        sValue = veltazo_realCommon.myGetDataToEnd(ss, sStatus, vbCrLf, False)
        ' sValue comes from the lowercased text, so it is compared in upper case; Sealed, Show and
        ' Edit become 0, 1 and 2 for the checksum.
        If UCase(sValue) = UCase("Sealed") Then
            status = 0
        Else
            If UCase(sValue) = UCase("Show") Then
                status = 1
            Else
                If UCase(sValue) = UCase("Edit") Then
                    status = 2
                Else
                    mystring = mystring & "Did not find string starting with 'Status=' in deal file."
                    MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
                    Exit Function
                End If
            End If
        End If

        sValue = veltazo_realCommon.myGetDataToEnd(ss, sDups, vbCrLf, False)
        If LCase(sValue) <> vbNullString Then
            Dups = CShort(sValue)
        Else
            mystring = mystring & "Did not find 'Duplicates=' in deal file."
            MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
            Exit Function
        End If

        sValue = veltazo_realCommon.myGetDataToEnd(ss, snBotD, vbCrLf, False)
        If LCase(sValue) <> vbNullString Then
            NextBoard = CShort(sValue)
        Else
            mystring = mystring & "Did not find 'Next board to duplimate=' in deal file."
            MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
            Exit Function
        End If

        sValue = veltazo_realCommon.myGetDataToEnd(ss, sPrintO, vbCrLf, False)
        If LCase(sValue) <> vbNullString Then
            PrintOuts = CShort(sValue)
        Else
            mystring = mystring & "Did not find 'PrintOuts=' in deal file."
            MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
            Exit Function
        End If
        sValue = veltazo_realCommon.myGetDataToEnd(ss, sCryptokey, vbCrLf, False)
        If LCase(sValue) <> vbNullString Then
            Crypto = CShort(sValue)
        Else
            mystring = mystring & "Did not find 'Crypto key=' in deal file."
            MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
            Exit Function
        End If
        sValue = veltazo_realCommon.myGetDataToEnd(ss, sCheckS, vbCrLf, False)
        If LCase(sValue) <> vbNullString Then
            checksum = CShort(sValue)
        Else
            mystring = mystring & "Did not find 'Checksum=' in deal file."
            MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
            Exit Function
        End If

        ' Example: status 0, Duplicates 2, boards 1 to 16, PrintOuts 0, Crypto key 5, Next board 1
        ' gives 0 Xor 2 Xor 1 Xor 16 Xor 0 Xor 5 Xor 1 = 23, so the file must hold Checksum=23.
        If Not checksum = (status Xor Dups Xor FirstBoard Xor LastBoard Xor PrintOuts Xor Crypto Xor NextBoard) Then
            mystring = mystring & "Original file header checksum error " & vbCrLf
            mystring = mystring & "Status=" & status & vbCrLf & "Duplicates=" & Dups & vbCrLf _
                & "From board=" & FirstBoard & vbCrLf & "To board=" & LastBoard & vbCrLf & "PrintOuts=" & PrintOuts & vbCrLf _
                & "Crypto key=" & Crypto & vbCrLf & "Next board to duplimate=" & NextBoard & vbCrLf & vbCrLf _
                & "Checksum=" & checksum & vbCrLf _
                & "Checksum should be: " & (status Xor Dups Xor FirstBoard Xor LastBoard Xor PrintOuts Xor Crypto Xor NextBoard)
            MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
            Exit Function
        End If
        ' This override comes after the header is validated and after FirstDupDeal and LastDupDeal
        ' were stored, so it affects only the board loop and the return value; every key from
        ' board 01 to board 99 must then exist.
        If bFromBOSdlm Then
            FirstBoard = 1
            LastBoard = 99
        End If

        For i As Integer = FirstBoard To LastBoard
            ' Keys are zero-padded to two digits, so board 7 is looked up as 'board 07='.
            sKey = "board " & Right("00" & CStr(i), 2) & "="
            sValue = veltazo_realCommon.myGetDataToEnd(ss, sKey, vbCrLf, False)
            If LCase(sValue) = vbNullString Then
                mystring = mystring & vbCrLf & "Missing board# " & i
                MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
                Exit Function
            Else
                ' Each board line must be exactly MyMax characters; the first 26 are card letters
                ' and the last three are the board checksum.
                If Not Len(sValue) = MyMax Then
                    mystring = mystring & "Wrong length of deal string " & i & vbCrLf & "It is: " & Len(sValue) & ", but it should be: " & MyMax
                    MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
                    Exit Function
                Else
                End If
            End If
            boardChecksum = CShort(Right(sValue, 3))
            sValue = Left(sValue, 26)
            For j = 1 To 26
                ' Only letters a to p are accepted, giving the sixteen values 0 to 15 that the
                ' decoding below needs.
                If Asc(Mid(sValue, j, 1)) < Asc("a") Or Asc(Mid(sValue, j, 1)) > Asc("p") Then
                    mystring = mystring & "Wrong character in deal string " & i & vbCrLf & "The string is :" & vbCrLf & sValue
                    MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
                    Exit Function
                Else
                End If
            Next

            'modify checksum and extract data
            myX = i
            With nPBNty
                .PBNdealer = dealNo2Dealer(i)
                .PBNvulnerable = dealNo2Vuln(i)
            End With
            ' Each letter holds two consecutive cards: 1 + t \ 4 and 1 + t Mod 4 are the hand
            ' numbers of card 2j-1 and card 2j, written as digits into the 52-character Bernasconi
            ' string. Example: 'g' gives t = 6, so card 2j-1 goes to hand 2 and card 2j to hand 3.
            ' The board checksum starts at the board number and XORs in each letter's character
            ' code.
            For j = 1 To 26
                t = Asc(Mid(sValue, j, 1)) - 97
                myX = myX Xor (t + 97)
                handOdd = 1 + (t \ 4)
                sumHigh = sumHigh + handOdd
                handEven = 1 + (t Mod 4)
                sumLow = sumLow + handEven
                Mid(Bernasconi, 2 * j - 1) = CStr(handOdd)
                Mid(Bernasconi, 2 * j) = CStr(handEven)
            Next

            sValue = ""
            sKey = "duplicates " & Right("00" & CStr(i), 2) & "="
            sValue = veltazo_realCommon.myGetDataToEnd(ss, sKey, vbCrLf, False)
            ' The board's duplicates count is XORed in last; a missing or non-numeric value makes
            ' CLng fail and jumps to L0.
            myX = myX Xor CLng(sValue)
            If Not myX = boardChecksum Then
                mystring = mystring & "Wrong checksum in deal string " & i & vbCrLf & "It is: " & boardChecksum & ", but it should be: " & myX
                MsgBox(mystring, MsgBoxStyle.Critical, "VELTAZO informs of error")
                Exit Function
            Else
            End If

            handW = ""
            handS = ""
            handE = ""
            handN = ""
            ' Position j stands for rank (j-1) Mod 13 of suit block (j-1) \ 13, ace first, and its
            ' digit 1 to 4 sends the card to N, E, S or W; a dot closes each of the first three
            ' suit blocks, so every hand reads as four dot-separated suits, each from high to low.
            For j = 1 To 52 'construct the string
                t = CShort(Mid(Bernasconi, j, 1))
                cardChar = Mid("AKQJT98765432x", 1 + ((j - 1) Mod 13), 1)
                If j >= 1 And j <= 13 Then
                    If t = 1 Then
                        handN = handN & cardChar
                    ElseIf t = 2 Then
                        handE = handE & cardChar
                    ElseIf t = 3 Then
                        handS = handS & cardChar
                    ElseIf t = 4 Then
                        handW = handW & cardChar
                    End If
                    If j = 13 Then
                        handN = handN & "."
                        handE = handE & "."
                        handS = handS & "."
                        handW = handW & "."
                    End If
                ElseIf j >= 14 And j <= 26 Then
                    If t = 1 Then
                        handN = handN & cardChar
                    ElseIf t = 2 Then
                        handE = handE & cardChar
                    ElseIf t = 3 Then
                        handS = handS & cardChar
                    ElseIf t = 4 Then
                        handW = handW & cardChar
                    End If
                    If j = 26 Then
                        handN = handN & "."
                        handE = handE & "."
                        handS = handS & "."
                        handW = handW & "."
                    End If
                ElseIf j >= 27 And j <= 39 Then
                    If t = 1 Then
                        handN = handN & cardChar
                    ElseIf t = 2 Then
                        handE = handE & cardChar
                    ElseIf t = 3 Then
                        handS = handS & cardChar
                    ElseIf t = 4 Then
                        handW = handW & cardChar
                    End If
                    If j = 39 Then
                        handN = handN & "."
                        handE = handE & "."
                        handS = handS & "."
                        handW = handW & "."
                    End If
                ElseIf j >= 40 And j <= 52 Then
                    If t = 1 Then
                        handN = handN & cardChar
                    ElseIf t = 2 Then
                        handE = handE & cardChar
                    ElseIf t = 3 Then
                        handS = handS & cardChar
                    ElseIf t = 4 Then
                        handW = handW & cardChar
                    End If
                End If
            Next

            ' The N: prefix means the hands follow clockwise from North, which is the order built
            ' above.
            nPBNty.PBNdeal = "N:" & handN & " " & handE & " " & handS & " " & handW
            nPBNty.PBNboard = CStr(i)

            ' The filled record is stored first and only then cleared, so the next board starts
            ' from an empty nPBNty.
            veltazoMain.bOK = veltazo_bridgeCommon.mySetPBNclsData(0)
            veltazo_realCommon.myOK = veltazo_bridgeCommon.myZeroPBNty()
        Next i

        ' With bFromBOSdlm set this is 99, since the range was replaced after validation.
        rdWinDuplimat = LastBoard - FirstBoard + 1

        Exit Function
' Reports the runtime error, then tries to close the handle in fileno with errors ignored.
L0:
        MsgBox("Problem with file " & vbCrLf & myFileIn & vbCrLf & Err.Description & vbCrLf & "This was not trapped by other checking routines", MsgBoxStyle.Critical, "VELTAZO informs of general error")
        On Error Resume Next
        FileClose(fileno)
    End Function

    ''' <summary>
    ''' Returns -1 if an error strikes before the file is opened; past that point the return value
    ''' doubles as a step marker from 1 to 12 that the L0 message shows along with the current
    ''' record number.
    ''' </summary>
    Public Function rdBigDeal(ByRef aa As String) As Integer
        Dim myR, myC, myS, cardCode, suitNo, rankNo As Integer
        Dim myRL(4), myCL(4), myV(4) As String
        Dim fileno, length As Integer, allCards As String
        Dim n As Integer
        Dim mydeal As String

        rdBigDeal = -1
        On Error GoTo L0
        fileno = FreeFile()
        length = FileLen(myFileIn)
        allCards = Space(length)
        Debug.Print(length)
        rdBigDeal = 1
        FileOpen(fileno, myFileIn, OpenMode.Binary)
        FileGet(fileno, allCards)
        FileClose(fileno)
        rdBigDeal = 2
        ' Each record is 52 bytes; CInt rounds length / 52 to the nearest whole number, so 520
        ' bytes give 10 deals.
        n = CInt(length / 52)
        Debug.Print(n)
        rdBigDeal = 3

        For myR = 1 To n
            mydeal = Mid(allCards, (myR - 1) * 52 + 1, 52)
            rdBigDeal = 4
            For myC = 1 To 4
                myRL(myC) = ""
                myV(myC) = ""
                ' A record holds four 13-byte blocks, taken as the hands of N, E, S and W in that
                ' order, matching the N: prefix used below.
                myCL(myC) = Mid(mydeal, (myC - 1) * 13 + 1, 13)
            Next
            rdBigDeal = 5
            For myC = 1 To 4
                For myS = 1 To 13
                    ' Each byte is a card number 1 to 52: (code-1) \ 13 + 1 is the suit and
                    ' (code-1) Mod 13 + 1 the rank, ace first. Example: byte 15 gives suit 2, rank
                    ' 2, the king. Cards join their suit in the order they appear in the block.
                    cardCode = Asc(Mid(myCL(myC), myS, 1))
                    suitNo = (cardCode - 1) \ 13 + 1
                    rankNo = (cardCode - 1) Mod 13 + 1
                    myV(suitNo) = myV(suitNo) & Mid("AKQJT98765432x", rankNo, 1)
                Next
                For cardCode = 1 To 4
                    myRL(myC) = myRL(myC) & myV(cardCode) & "."
                    myV(cardCode) = ""
                Next cardCode
                ' Thirteen cards plus four dots make 17 characters, so keeping the first 16 drops
                ' the trailing dot.
                myRL(myC) = Left(myRL(myC), 16)
            Next myC

            rdBigDeal = 6
            nPBNty.PBNdeal = "N:" & myRL(1) & " " & myRL(2) & " " & myRL(3) & " " & myRL(4)

            rdBigDeal = 7
            nPBNty.PBNdealer = dealNo2Dealer(myR)

            rdBigDeal = 8
            nPBNty.PBNvulnerable = dealNo2Vuln(myR)

            rdBigDeal = 9
            nPBNty.PBNboard = CStr(myR)

            rdBigDeal = 10
            veltazoMain.bOK = veltazo_bridgeCommon.mySetPBNclsData(0)
            rdBigDeal = 11
            veltazo_realCommon.myOK = veltazo_bridgeCommon.myZeroPBNty()
            rdBigDeal = 12
        Next myR

        ' After a finished For loop myR is n + 1, and that is the value returned.
        rdBigDeal = myR

        Exit Function
L0:
        ' The message includes the step marker held in rdBigDeal and the record number myR,
        ' showing where the read stopped.
        MsgBox("Problem with file " & vbCrLf & myFileIn & vbCrLf & Err.Description & vbCrLf & vbCrLf & rdBigDeal & vbCrLf & myR, MsgBoxStyle.Critical, "VELTAZO informs of error")
        On Error Resume Next
        FileClose(fileno)
        Exit Function
    End Function
End Module
