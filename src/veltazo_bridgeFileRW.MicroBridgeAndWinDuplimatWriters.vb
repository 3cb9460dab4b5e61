' Exports the deal collection nPBNco to two text formats. For each record, the code first calls
' myZeroPBNty, then myGetData to fill nPBNty, and then reads the board, deal, vulnerability and
' dealer from nPBNty. svMicroBridge writes an eight-line block for each distinct deal and can
' spread the blocks over several numbered part files according to mySplitD. svWinDuplimat writes a
' header, 99 board lines of letters and checksums, and a fixed [STARTUP] section. Both functions
' call DoEvents while looping and stop early once MyStarted is false.
Imports System.Runtime.InteropServices.Marshal

Imports System.IO               ' Directory class
Imports System.Runtime.InteropServices
Imports System.Reflection

Partial Public Module veltazo_bridgeFileRW

    ''' <summary>
    ''' Makes two passes over nPBNco. The first pass counts deals for mySplitDeal, and the second
    ''' pass writes each part file. It returns -1 on abort or when stopped early. Otherwise it
    ''' returns myCalcDeals from the last part's pass, which counts every record walked, in range or
    ''' not.
    ''' </summary>
    Public Function svMicroBridge() As Integer
        Dim myFNr As Integer
        Dim myOK As Integer
        Dim i As Integer
        Dim iHand As Integer
        Dim myMdeal As String
        Dim myVuln As String
        Dim MyMicroExtract(8) As String
        Dim myCalcDeals As Integer
        Dim ix As Integer

        Dim sPartFile() As String
        Dim ResultName As String
        Dim sBaseName As String
        Dim sExtension As String
        Dim sSplitNote As String
        Dim first_Deal_this_time As Integer
        Dim iy As Integer
        Dim last_deal_this_time As Integer
        Dim useDeal As Boolean

        svMicroBridge = -1
        On Error GoTo EXIT_FUNC
        myRoutine = "start of svMicroBridge"
        myCalcDeals = 0
        ' The sentinel never matches a real deal, so the first in-range record always counts as
        ' new.
        Dim myPrevDeal = "ZXCVVB2"
        For Each nPBNcls In nPBNco
            System.Windows.Forms.Application.DoEvents()
            myOK = myZeroPBNty()
            myOK = myGetData()
            ' Boards outside sDealInfoArr(3) to sDealInfoArr(4) fall into the empty Then branch
            ' and are skipped. Only a change from the previous in-range deal is counted, so
            ' consecutive repeats count once.
            If (CShort(nPBNty.PBNboard) < CShort(sDealInfoArr(3)) Or CShort(nPBNty.PBNboard) > CShort(sDealInfoArr(4))) Then
            Else
                myMdeal = nPBNty.PBNdeal
                If myMdeal <> myPrevDeal Then
                    myCalcDeals = myCalcDeals + 1
                End If
                myPrevDeal = myMdeal
            End If
        Next
        ' mySplitD(0) holds the part count. Part iy takes deal numbers mySplitD(iy)+1 through
        ' mySplitD(iy+1), so bounds 0, 240, 481 would give parts 1-240 and 241-481.
        veltazo_realCommon.myOK = mySplitDeal(myCalcDeals)
        ResultName = myFileOut

        ' InStrRev finds the last dot, so "a.b.txt" splits into "a.b" and ".txt".
        ix = InStrRev(ResultName, ".")
        ' sExtension keeps the dot, so "deals.txt" becomes "deals_1.txt", "deals_2.txt" and so on.
        sBaseName = Left(ResultName, ix - 1)
        sExtension = Mid(ResultName, ix)
        ReDim sPartFile(mySplitD(0))
        For ix = 1 To mySplitD(0)
            sPartFile(ix) = sBaseName & "_" & CStr(ix) & sExtension
        Next ix
        ' With a single part, the file keeps the requested name instead of getting a "_1" suffix.
        If (mySplitD(0) = 1) Then
            sPartFile(1) = ResultName
            sSplitNote = "All deals were saved in one file."
        Else
            sSplitNote = "MicroBridge file " & myFileOut & vbCr & vbLf & "will be split in " & CStr(mySplitD(0)) & " parts" & vbCr & vbLf & "due to file restrictions."
        End If

        ' Each part walks the whole collection again and restarts MicroNuW at zero. This keeps
        ' deal numbers identical across parts, and each part prints only its own window.
        For iy = 1 To UBound(sPartFile)
            first_Deal_this_time = 1 + mySplitD(iy)
            last_deal_this_time = mySplitD(iy + 1)
            myFNr = FreeFile()
            If System.IO.File.Exists(sPartFile(iy)) Then
                Kill(sPartFile(iy)) ' Delete old file
            End If
            FileOpen(myFNr, sPartFile(iy), OpenMode.Output)
            myPrevDeal = "abcdef"
            MicroNuW = 0
            myCalcDeals = 0
            For Each nPBNcls In nPBNco
                ' DoEvents lets the interface clear MyStarted mid-run. The open file is closed,
                ' and the function returns -1 because its result was not yet set.
                If Not MyStarted Then
                    FileClose(myFNr)
                    Exit Function
                End If
                myCalcDeals = myCalcDeals + 1
                System.Windows.Forms.Application.DoEvents()
                veltazo_realCommon.myOK = myZeroPBNty()
                veltazo_realCommon.myOK = myGetData()
                If (CShort(nPBNty.PBNboard) < CShort(sDealInfoArr(3)) Or CShort(nPBNty.PBNboard) > CShort(sDealInfoArr(4))) Then
                Else
                    ' A deal gets the next number only when it differs from the previous one and
                    ' is not "?". Numbering stops once MicroNuW reaches 481.
                    If (myPrevDeal <> nPBNty.PBNdeal And MicroNuW < 481) And ("?" <> Trim$(nPBNty.PBNdeal)) Then
                        MicroNuW = MicroNuW + 1
                        If (MicroNuW >= first_Deal_this_time And MicroNuW <= last_deal_this_time) Then
                            useDeal = True
                        Else
                            useDeal = False
                        End If

                        myPrevDeal = nPBNty.PBNdeal
                        ' The first two characters of PBNdeal are dropped before mkDealToBern is
                        ' called.
                        myMdeal = mkDealToBern(CStr(Mid$(nPBNty.PBNdeal, 3)), True)
                        myVuln = nPBNty.PBNvulnerable
                        ' The vulnerability is fitted to the four-character field. "All" becomes
                        ' "BOTH", "None" becomes "NONE", and any other value gets two trailing
                        ' spaces, so "NS" becomes "NS  ".
                        If nPBNty.PBNvulnerable = "All" Then
                            myVuln = "BOTH"
                        ElseIf nPBNty.PBNvulnerable = "None" Then
                            myVuln = "NONE"
                        Else
                            myVuln = nPBNty.PBNvulnerable & "  "
                        End If

                        For iHand = 0 To 3
                            For i = 0 To 3
                                ' An empty suit is printed as "-" so that no column is blank.
                                If Len(MyCrdN(iHand, i)) = 0 Then
                                    MyCrdN(iHand, i) = "-"
                                End If
                            Next
                        Next
                        MyMicroExtract(1) = "       *"
                        MyMicroExtract(2) = "         1      NONE    N"
                        ' The board is right-justified in two characters, so "7" gives " 7" and
                        ' "112" keeps its last two digits as "12". A "?" board is written as " 0".
                        If nPBNty.PBNboard <> "?" Then
                            Dim zDeal As Integer = CShort(nPBNty.PBNboard)
                            myMdeal = Right$("   " & CStr(zDeal), 2)
                        Else
                            Dim zDeal As Integer = 0
                            myMdeal = Right$("   " & CStr(zDeal), 2)
                        End If
                        ' Mid$ overwrites positions 9-10, 17-20 and 25 of the template in place,
                        ' so the line length does not change.
                        Mid$(MyMicroExtract(2), 9, 2) = myMdeal
                        Mid$(MyMicroExtract(2), 17, 4) = myVuln
                        Mid$(MyMicroExtract(2), 25, 1) = nPBNty.PBNdealer
                        MyMicroExtract(3) = "       *"
                        MyMicroExtract(4) = "       *South           West            North           East"

                        ' The hands are printed in index order 2, 3, 0, 1 to match the South,
                        ' West, North, East header, with each column padded to 16 characters. Rows
                        ' 5 to 8 take suit indices 0 to 3.
                        MyMicroExtract(5) = "        " & MyCrdN(2, 0) & New String(" "c, 16 - Len(MyCrdN(2, 0))) & MyCrdN(3, 0) _
                                         & New String(" "c, 16 - Len(MyCrdN(3, 0))) & MyCrdN(0, 0) & New String(" "c, 16 - Len(MyCrdN(0, 0))) & MyCrdN(1, 0)
                        MyMicroExtract(6) = "        " & MyCrdN(2, 1) & New String(" "c, 16 - Len(MyCrdN(2, 1))) & MyCrdN(3, 1) _
                                         & New String(" "c, 16 - Len(MyCrdN(3, 1))) & MyCrdN(0, 1) & New String(" "c, 16 - Len(MyCrdN(0, 1))) & MyCrdN(1, 1)
                        MyMicroExtract(7) = "        " & MyCrdN(2, 2) & New String(" "c, 16 - Len(MyCrdN(2, 2))) & MyCrdN(3, 2) _
                                         & New String(" "c, 16 - Len(MyCrdN(3, 2))) & MyCrdN(0, 2) & New String(" "c, 16 - Len(MyCrdN(0, 2))) & MyCrdN(1, 2)
                        MyMicroExtract(8) = "        " & MyCrdN(2, 3) & New String(" "c, 16 - Len(MyCrdN(2, 3))) & MyCrdN(3, 3) _
                                         & New String(" "c, 16 - Len(MyCrdN(3, 3))) & MyCrdN(0, 3) & New String(" "c, 16 - Len(MyCrdN(0, 3))) & MyCrdN(1, 3)

                        ' Deals outside the part's window have still been numbered and have
                        ' updated myPrevDeal. Only their printing is suppressed.
                        For i = 1 To 8
                            If useDeal Then
                                PrintLine(myFNr, MyMicroExtract(i))

                            End If
                        Next i
                    End If
                End If
            Next
            FileClose(myFNr)
        Next
        svMicroBridge = myCalcDeals

        myRoutine = "successfully out of svMicroBridge"
        Exit Function
EXIT_FUNC:
        ' The myBTN reply decides the outcome. Abort returns -1, Retry reruns the failing
        ' statement, and Ignore continues with the statement after it.
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case MsgBoxResult.Abort
                Exit Function
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Function
    ''' <summary>
    ''' Errors are not trapped here and reach the caller. The function returns -1 if the board range
    ''' is rejected or the run is stopped. Otherwise it returns the number of records in nPBNco.
    ''' </summary>
    Public Function svWinDuplimat(bdbg As Boolean) As Integer  ' version for new winduplimat-files (WDL)
        Dim I_Board As Integer
        Dim myOK As Integer
        Dim myWinDuDeal As String
        Dim myMdeal As String
        Dim myPutBuf As String
        Dim myFileNum As Integer
        Dim lFirstDeal As String
        Dim lLastDeal As String
        Dim kWinduDeal As String
        Dim kIXtoDeal As Integer
        Dim kIXtoVis As Integer
        Dim myCrypto As String
        Dim myCntrl As Integer
        Dim myCalcDeals As Integer
        Dim sLetters As String = Space(26)

        svWinDuplimat = -1

        Dim kcx As Integer
        Dim kas As Integer
        Dim kcharX As Integer
        Dim kcharY As Integer
        Dim kChecksum As Integer
        Dim kthisWuDeal As Integer
        On Error GoTo 0
        myCalcDeals = 0
        Dim myPrevDeal = "ZXCVVB2"

        For Each nPBNcls In nPBNco
            System.Windows.Forms.Application.DoEvents()
            myOK = myZeroPBNty()
            myOK = myGetData()
            myMdeal = nPBNty.PBNdeal
            ' This pass counts deal changes and skips "?" deals. The count is used only to set the
            ' automatic range below.
            If ((myMdeal <> myPrevDeal) And (Trim$(nPBNty.PBNdeal) <> "?")) Then
                myCalcDeals = myCalcDeals + 1
            End If
            myPrevDeal = myMdeal
        Next
        Debug.WriteLineIf(bdbg, "FirstDupDeal: " + FirstDupDeal.ToString + " LastDupDeal:" + LastDupDeal.ToString)
        ' When both limits are zero, the range is chosen automatically as 1 to the counted deals,
        ' capped at 99. For example, 130 deals give 1-99 and 24 deals give 1-24.
        If ((FirstDupDeal = 0) And (LastDupDeal = 0)) Then
            If myCalcDeals > 99 Then
                I_Board = 99
            Else
                I_Board = myCalcDeals
            End If
            FirstDupDeal = 1
            LastDupDeal = I_Board
        Else
            Dim errChange As Boolean = False
            ' A negative first deal or a last deal above 99 is clamped, and a notice is shown. A
            ' first deal of zero becomes 1 silently.
            If FirstDupDeal < 0 Then
                FirstDupDeal = 1
                errChange = True
            ElseIf FirstDupDeal = 0 Then
                FirstDupDeal = 1
            End If
            If LastDupDeal > 99 Then
                LastDupDeal = 99
                errChange = True
            End If
            If errChange Then MsgBox("First or last deal number" & vbCrLf & "has been changed to be within" & vbCrLf _
                                     & "the limits 1...99" & vbCrLf, MsgBoxStyle.Exclamation, "Notice this!!")
            ' Ranges that are still impossible after clamping, such as first 30 and last 20, end
            ' the function before any file is written.
            If LastDupDeal < FirstDupDeal Or LastDupDeal < 1 Or FirstDupDeal > 99 Then
                MsgBox("Cannot save dlm-file" & vbCrLf & "first deal = " & FirstDupDeal & vbCrLf & " last deal = " & LastDupDeal & vbCrLf, MsgBoxStyle.Critical, "Exiting without save")
                Exit Function
            End If
        End If
        lLastDeal = Right$("00" & CStr(LastDupDeal), 2)
        lFirstDeal = Right$("00" & CStr(FirstDupDeal), 2)
        WinDuNuW = 0
        ' If the identification starts with the fixed marker, the marker is stripped, and the rest
        ' becomes the headline. The marker also switches the duplicate count to iDLMduplicates.
        bBOS = InStr(myBDidentification, "zcxmywqq") = 1
        If bBOS Then
            myBDidentification = Mid(myBDidentification, 1 + Len("zcxmywqq"))
        End If
        If bBOS Then
            myPutBuf = "Headline=" & myBDidentification
        ElseIf Trim$(myBDidentification) = "" Then
            myPutBuf = "Headline=Converted by VELTAZO's BatchConverter " & CStr(Now)
        Else
            myPutBuf = "Headline=Generated by BigDeal program, ID: " & myBDidentification
        End If

        If System.IO.File.Exists(myFileOut) Then
            Kill(myFileOut) ' Delete old file
        End If
        myFileNum = FreeFile()
        Debug.WriteLine("  myFileOut " + myFileOut)
        FileOpen(myFileNum, myFileOut, OpenMode.Output)
        PrintLine(myFileNum, UCase$(WinDup))
        PrintLine(myFileNum, myPutBuf)
        kIXtoVis = iWinDupVis
        ' A visibility line is written only for values 0, 1 and 2. Any other value writes nothing.
        If iWinDupVis = 2 Then
            PrintLine(myFileNum, sEdit)
        ElseIf iWinDupVis = 1 Then
            PrintLine(myFileNum, sShow)
        ElseIf iWinDupVis = 0 Then
            PrintLine(myFileNum, sSeal)
        End If

        kIXtoDeal = IIf(bBOS, iDLMduplicates, 1)
        PrintLine(myFileNum, sDups + CStr(kIXtoDeal))
        PrintLine(myFileNum, sFrBo + lFirstDeal)
        PrintLine(myFileNum, sToBo + lLastDeal)
        PrintLine(myFileNum, "Dealing method=" + CStr(1))
        PrintLine(myFileNum, snBotD + CStr(0))
        PrintLine(myFileNum, sPrintO + CStr(0))
        PrintLine(myFileNum, sCryptokey + CStr(0))
        ' The header check value XORs visibility, duplicates, first and last board, and the three
        ' zero fields leave it unchanged. For example, 1 Xor 1 Xor 1 Xor 24 = 25, which is written
        ' as "025".
        myCntrl = (kIXtoVis Xor kIXtoDeal Xor FirstDupDeal Xor LastDupDeal Xor 0 Xor 0 Xor 0)
        myCrypto = Right$("000" & CStr(myCntrl), 3)
        PrintLine(myFileNum, sCheckS + myCrypto)
        ' Boards below the first one are filled with a fixed placeholder hand so the file still
        ' lists boards from 01.
        If FirstDupDeal > 1 Then
            For I_Board = 1 To FirstDupDeal - 1
                kWinduDeal = Right$("00" & CStr(I_Board), 2)
                PrintLine(myFileNum, "Duplicates " & kWinduDeal & "=" & CStr(0))
                PrintLine(myFileNum, "Property " & kWinduDeal & "=" & CStr(1))
                myWinDuDeal = "Board " & kWinduDeal & "=" & "aaaaaabffffffkkkkkklpppppp"
                ' 14 is the XOR of the 26 placeholder letters. The six each of a, f, k and p
                ' cancel, leaving 98 Xor 108 = 14, so placeholder boards follow the same checksum
                ' rule as real ones.
                myWinDuDeal = myWinDuDeal & Right$("000" & CStr(I_Board Xor 14), 3)
                PrintLine(myFileNum, myWinDuDeal)
            Next
            myCalcDeals = FirstDupDeal - 1
            WinDuNuW = FirstDupDeal - 1
        Else
            myCalcDeals = 0
            WinDuNuW = 0
        End If
        ' Both are seeded with 52 "1" characters. A record that leaves Bernasconi at that value is
        ' therefore treated as a repeat and gets no board.
        Bernasconi = New String("1"c, 52)
        oldBernasconi = New String("1"c, 52)
        For Each nPBNcls In nPBNco
            If Not MyStarted Then
                FileClose(myFileNum)
                MsgBox("Mystarted value should be tru to get anything converted", MsgBoxStyle.Critical, "exiting function svWinDuplimat")
                Exit Function
            End If
            System.Windows.Forms.Application.DoEvents()
            myCalcDeals = myCalcDeals + 1
            myOK = myZeroPBNty()
            myOK = myGetData()
            veltazo_realCommon.myOK = mkDealToBern(CStr(Mid$(nPBNty.PBNdeal, 3)), True)
            ' A board number is assigned only when Bernasconi changes from the previous record.
            If Bernasconi <> oldBernasconi Then
                oldBernasconi = Bernasconi
                WinDuNuW = WinDuNuW + 1
                kthisWuDeal = WinDuNuW
                kWinduDeal = Right$("00" & CStr(kthisWuDeal), 2)
                kChecksum = kthisWuDeal
                ' Each pair of Bernasconi digits (1 to 4) becomes one letter from 'a' to 'p', one
                ' letter per two cards. For example, the pair "23" gives 4*1 + 2 + 97 = 103, which
                ' is 'g'. kChecksum starts at the board number and XORs in all 26 letters. The values
                ' stay below 128, so the three-digit field always fits.
                For kcharY = 1 To 26
                    kcharX = CShort(Mid(Bernasconi, 2 * kcharY - 1, 1))
                    kas = CShort(Mid(Bernasconi, 2 * kcharY, 1))
                    kcx = 4 * (kcharX - 1) + (kas - 1) + 97
                    kChecksum = kChecksum Xor kcx
                    Mid$(sLetters, kcharY, 1) = Chr(kcx)
                Next
                ' Boards numbered beyond LastDupDeal are still counted in WinDuNuW but are not
                ' written.
                If WinDuNuW <= LastDupDeal Then
                    PrintLine(myFileNum, "Duplicates " & kWinduDeal & "=" & CStr(0))
                    PrintLine(myFileNum, "Property " & kWinduDeal & "=" & CStr(1))
                    myWinDuDeal = "Board " & kWinduDeal & "=" & sLetters
                    myWinDuDeal = myWinDuDeal & Right$("000" & CStr(kChecksum), 3)
                    PrintLine(myFileNum, myWinDuDeal)
                End If
            End If
        Next
        ' The file is padded with placeholder boards from LastDupDeal+1 up to 99.
        For kthisWuDeal = (LastDupDeal + 1) To 99
            kWinduDeal = Right$("00" & CStr(kthisWuDeal), 2)
            PrintLine(myFileNum, "Duplicates " & kWinduDeal & "=" & CStr(0))
            PrintLine(myFileNum, "Property " & kWinduDeal & "=" & CStr(1))
            myWinDuDeal = "Board " & kWinduDeal & "=" & "aaaaaabffffffkkkkkklpppppp"
            myWinDuDeal = myWinDuDeal & Right$("000" & CStr(kthisWuDeal Xor 14), 3)

            PrintLine(myFileNum, myWinDuDeal)
        Next
        PrintLine(myFileNum, "[STARTUP]")
        PrintLine(myFileNum, "Statistics=Yes")
        PrintLine(myFileNum, "SuppressDeals=No")
        PrintLine(myFileNum, "Add filename=Yes")
        PrintLine(myFileNum, "Makeable=0")
        PrintLine(myFileNum, "Reversed=0")
        PrintLine(myFileNum, "All copies=1")

        FileClose(myFileNum)
        ' The result is the record count of nPBNco, not the number of boards written.
        Return CShort(nPBNco.Count)
    End Function

End Module
