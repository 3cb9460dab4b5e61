' Holds the shared flags, buffers and marker constants of the bridge file converter, declares the
' ANSI Windows INI-file functions, and reads LIN deal files in two ways. rdVuGraph and rdLIN each
' clear the old PBN state, load the whole file named by myFileIn into binString in one binary
' read, cut it into deals at the "qx|" tag and hand each deal to a parser. Once one deal fails,
' neither reader calls its parser for the deals after it. rdVuGraph also takes the event, team
' names, board results and player names from the vugraph header before the first "qx". Both return
' the deal count, or -1 on failure, and send any runtime error to a message box.
Partial Public Module veltazo_bridgeFileRW

    Public sFiDLM As String
    Public Const Dbg_Zenmeren As Boolean = False

    Public Const sJstenFrBo = "% DuplimateFromBoard="
    Public Const sJstenToBo = "% DuplimateToBoard="
    Public Const sSeal = "Status=Sealed"
    Public Const sEdit = "Status=Edit"
    Public Const sShow = "Status=Show"
    Public sSortedPBN As String
    ' a constant sorting order
    Public Const sCardsInOrder As String = "AKQJT98765432"
    Public bFromBOSdlm As Boolean
    Public bFromBOSdup As Boolean
    Public bCalledFromReadScorebridge As Boolean
    Public bDUPwrittenONCE As Boolean
    Public bPBNwrittenONCE As Boolean
    Public bSetSuitSorted As Boolean

    Public mySplitD() As Integer
    Public myLINoneDeal As String()
    Public bShowDupError As Boolean

    Public NextData As String
    Public NextDataUC As String
    Public DoNotRead As Boolean

    Public timeStamp As Date
    Public myMousePointer As Object

    Public MB8char As String = " "
    Public MB8type As Boolean
    Public MB9type As Boolean
    Public MB8loop As Int32
    Public M8ScoreRow As String

    Public WinDuNuW As Int32
    Public DosDuNuW As Int32
    Public MicroNuW As Int32
    Public MeadoNuR As Int32
    Public OXFboNuW As Int32
    Public MVPboNuW As Int32
    Public CBFboNuW As Int32

    Public MyStamp As String
    Public NewDuplimat As String, MyNoteNu As Int32, MyFoundNote As Boolean
    Public myReadSomeBDL As Boolean

    Public bDoShowDeals As Boolean
    Public sDUPinfoFrom As String

    Public MeadowStr As String
    Public MeadowCrd As String
    Public OKbArr() As String
    Public lpKeyNameIn() As String
    Public lpKeyNameOut() As String
    Public lpStringIn() As String
    Public lpStringOut() As String
    Public lpReturnedstring() As String
    ''' <summary>
    ''' Section names and file name for the batch converter INI file handled through the two
    ''' kernel32 functions below.
    ''' </summary>
    Public Const lpAppNameIn As String = "VELTAZO's Batch Converter In"
    Public Const lpAppNameOut As String = "VELTAZO's Batch Converter Out"
    Public Const lpFileName As String = "Batch_converter.ini"
    Public lpFileNameIni As String
    Public lpDefaultString As String

    ''' <summary>
    ''' The "A" aliases bind the ANSI versions, so the strings are passed as ANSI text.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName _
        As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedstring As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Int32

    Public wString As String = "                "
    Public nString As String = "                "
    Public eString As String = "                "
    Public sString As String = "                "

    Public DuplDGE As String = "                                                                    "
    Public DuplEnd As String = "          "

    Public WinDup As String = "[Document]"
    Public Meadow As String = "CATS"
    Public CbfType As String = "DOCTYPE: CBF 1.1"

    Public SSa(24) As String
    Public MyProg(MyMax) As String
    Public MyExte(MyMax) As String, MyAb(MyMax) As String, MyExteO(MyMax) As String

    ''' <summary>
    ''' Puts back the cursor saved in myMousePointer when Bctrl is True; the result is always -1,
    ''' and Bctrl is never changed despite ByRef.
    ''' </summary>
    Function myResetAll(ByRef Bctrl As Boolean) As Int32
        If Bctrl Then
            Cursor.Current = myMousePointer
        End If
        myResetAll = -1
    End Function

    ''' <summary>
    ''' Replaces every tab with one space, so the length is kept; "a&lt;tab&gt;b&lt;tab&gt;c"
    ''' becomes "a b c".
    ''' </summary>
    Public Function myTabToSpace(ByVal aa As String) As String
        Dim pp As Int32
        Dim ss As String
        pp = 1
        ss = aa
        Do
            pp = InStr(pp, ss, vbTab)
            If pp >= 1 Then
                Mid(ss, pp, 1) = " "
                pp += 1
            End If
        Loop While pp > 1
        myTabToSpace = ss
    End Function

    Function rdVuGraph(ByRef myExt As String) As Int32
        ' File reading of LIN files carrying a vugraph header
        Dim myEnd As Int32
        Dim st As String
        Dim Sx() As String, Sa() As String, Sab() As String
        Dim myDoubled As Boolean, myRedoubled As Boolean
        Dim i, j, iLIN, ri, rs, rd, sl, se, sp, ss As Int32
        Dim nCountRs As Int32, nCountBn As Int32
        Dim myCrLfSp As String, myCrLf As String, STmp As String
        Dim sEnd As String, sKey As String
        Dim myDeals() As String
        Dim nStmp As String, sWork As String
        Dim myAllParsed As Boolean
        Dim myUse As String = "|"
        On Error GoTo L0
        ' -1 is the result for the early exit and for the error path at L0.
        rdVuGraph = -1

        Dim sPlayerNames As String = ""
        Dim nLINvg As String = ""

        binLength = FileLen(myFileIn)
        j = myZeroOldPBN()
        j = myZeroPBNty()
        j = myZeroPBN()
        myHDLin = FreeFile()
        j = 0
        FoundDeal = False

        binString = New String(" ", binLength)

        FileOpen(myHDLin, myFileIn, OpenMode.Binary)      ' binary input stream open
        FileGet(myHDLin, binString)                       ' get the entire body in one run
        FileClose(myHDLin)                                ' Close the file

        ' The line ending depends on whether any CR-LF exists; ri is the length of myCrLf (a space
        ' plus the break), 3 for CR-LF and 2 for LF only.
        If InStr(binString, vbCrLf) > 0 Then
            OnlyLf = False
            myCrLf = " " & vbCrLf
            myCrLfSp = vbCrLf & " "
            STmp = vbCrLf
            ri = 3
        Else
            OnlyLf = True
            myCrLf = " " & Chr(10)
            myCrLfSp = Chr(10) & " "
            STmp = Chr(10)
            ri = 2
        End If

        ' Removes the space before each line break; the loop stops after 2000 rounds, so a very
        ' long file may keep some of them.
        rs = InStr(binString, myCrLf)
        rd = 1
        iLIN = 0
        Do While rs > 0
            binString = Left(binString, rs - 1) & STmp & Mid(binString, rs + ri)
            rd = rs
            rs = InStr(rd, binString, myCrLf)
            iLIN += 1
            If iLIN > 2000 Then Exit Do
        Loop

        ' A second pass drops the space right after a line break, also capped at 2000 rounds.
        rs = InStr(binString, myCrLfSp)
        rd = 1
        iLIN = 0
        Do While rs > 0
            binString = Left(binString, rs) & STmp & Mid(binString, rs + ri)
            rd = rs
            rs = InStr(rd, binString, myCrLfSp)
            iLIN += 1
            If iLIN > 2000 Then Exit Do
        Loop

        ' Everything before the first "qx" becomes the header nStmp and binString keeps the
        ' boards; with no "qx" Left gets a length of -1 and control goes to L0.
        rs = InStr(1, binString, "qx")
        nStmp = Left(binString, rs - 1)
        binString = Mid(binString, rs)

        se = 0
        ' The vg value starts 3 characters after "vg", past "vg|", and runs to "|" plus a line
        ' break; the event name is its first comma field.
        sp = InStr(nStmp, "vg")
        If sp > 0 Then se = InStr(sp, nStmp, myUse & STmp)
        st = Mid(nStmp, sp + 3, se - sp - 3)
        If sp > 0 Then se = InStr(sp, nStmp, ",")
        If se > 0 Then nPBNty.PBNevent = Mid(nStmp, sp + 3, se - sp - 3)

        ' Walks the comma fields of the vg value: Team_1 ends with the sixth field and Team_2 with
        ' the eighth, so "Cup,R1,I,1,16,Alpha,0,Beta,0" gives Alpha and Beta; too few commas make
        ' Mid fail and go to L0.
        sp = 1
        For i = 1 To 6
            se = InStr(sp, st, ",")
            Team_1 = Mid(st, sp, se - sp)
            sp = se + 1
        Next
        For i = 1 To 2
            se = InStr(sp, st, ",")
            Team_2 = Mid(st, sp, se - sp)
            sp = se + 1
        Next

        se = 0
        ' The rs| value is the list of results; when the tag is missing nLINvg stays empty, yet
        ' Split still yields one element, so a count of 1 means none.
        sKey = "rs" & myUse : sEnd = myUse & STmp : sl = Len(sKey) : sp = InStr(nStmp, sKey)
        If sp > 0 Then myEnd = InStr(sp, nStmp, sEnd)
        If myEnd > 0 Then nLINvg = Mid(nStmp, sp + sl, myEnd - sp - sl)
        Sx = Split(nLINvg, ",") : nCountRs = 1 + UBound(Sx)

        se = 0 : myEnd = 0 : nLINvg = ""
        ' The bn| value gives the board list, counted the same way.
        sKey = "bn" & myUse : sEnd = myUse & STmp : sl = Len(sKey) : sp = InStr(nStmp, sKey)
        If sp > 0 Then myEnd = InStr(sp, nStmp, sEnd)
        If myEnd > 0 Then nLINvg = Mid(nStmp, sp + sl, myEnd - sp - sl)
        Sa = Split(nLINvg, ",") : nCountBn = 1 + UBound(Sa)

        If nCountRs = 1 And nCountBn = 1 Then
            MsgBox("No deal information available in" & vbCrLf & myFileIn, MsgBoxStyle.Critical, "Exiting")
            Exit Function
        End If

        ' Number of boards to fill: boards alone or results alone give their own count, results
        ' exactly twice the boards give the board count, anything else just 1; 16 boards with 32
        ' results gives se = 16.
        If nCountRs = 1 And nCountBn > 2 Then
            se = nCountBn
        ElseIf nCountRs > 2 And nCountBn = 1 Then
            se = nCountRs
        ElseIf nCountRs = 2 * nCountBn Then
            se = nCountBn
        Else
            se = 1
        End If

        ' These tables are indexed from 1; element 0 is not filled, nor is a board past the
        ' results that rs holds.
        ReDim aContract(se), aResult(se), aDeclarer(se)

        ' Only the first se results are read, so with two results per board the second half of rs
        ' is not used.
        For i = 1 To Math.Min(se, nCountRs)
            sWork = Sx(i - 1)
            If Len(sWork) = 0 Then Continue For
            ' A one-character result is taken as a passed-out board.
            If Len(sWork) = 1 Then
                aContract(i) = "Pass"
                aDeclarer(i) = ""
                aResult(i) = ""
            ElseIf Len(sWork) > 1 Then
                ' A result like "4SN-1" gives contract "4S", declarer "N" and 6+4-1 = 9 tricks;
                ' "3NW=" becomes "3NT" by W with 9 tricks.
                aContract(i) = UCase(Left(sWork, 2))
                If Right(aContract(i), 1) = "N" Then aContract(i) = aContract(i) & "T"
                aDeclarer(i) = UCase(Mid(sWork, 3, 1))
                sWork = Mid(sWork, 4)
                ' XX is tested before X because any "XX" also contains "X"; up to two X after the
                ' declarer are then stripped before the sign.
                myRedoubled = IIf(InStr(UCase(sWork), "XX") > 0, True, False)
                myDoubled = IIf(InStr(UCase(sWork), "X") > 0, True, False)
                If myRedoubled Then
                    aContract(i) = aContract(i) & "XX"
                ElseIf myDoubled Then
                    aContract(i) = aContract(i) & "X"
                End If
                If Left(UCase(sWork), 1) = "X" Then sWork = Mid(sWork, 2)
                If Left(UCase(sWork), 1) = "X" Then sWork = Mid(sWork, 2)
                ' CShort on a non-numeric level or trick count raises an error that goes to L0.
                If Left(sWork, 1) = "=" Then
                    aResult(i) = 6 + CShort(Left(aContract(i), 1))
                ElseIf Left(sWork, 1) = "+" Then
                    sWork = Mid(sWork, 2)
                    aResult(i) = 6 + CShort(Left(aContract(i), 1)) + CShort(sWork)
                ElseIf Left(sWork, 1) = "-" Then
                    sWork = Mid(sWork, 2)
                    aResult(i) = 6 + CShort(Left(aContract(i), 1)) - CShort(sWork)
                End If
            End If
        Next

        se = 0
        ' Player names run from "pn|" to "|pg", or to the next "|" when no "|pg" follows; any "|"
        ' left is removed before splitting at commas.
        sp = InStr(nStmp, "pn")
        If sp > 0 Then se = InStr(sp, nStmp, myUse & "pg")
        If se = 0 Then se = InStr(sp + 3, nStmp, myUse)
        If se > 0 Then sPlayerNames = Mid(nStmp, sp + 3, se - sp - 3)
        sPlayerNames = Replace(sPlayerNames, myUse, "")
        Sab = Split(sPlayerNames, ",")
        ' aPlayer is indexed from 1 like the result tables.
        ReDim aPlayer(UBound(Sab) + 1)
        For i = 1 To 1 + UBound(Sab)
            aPlayer(i) = Sab(i - 1)
        Next

        ' With exactly eight names, team 1 is seats 1 and 3 in the open room and 6 and 8 in the
        ' closed room, team 2 the other four.
        If 8 = UBound(aPlayer) Then
            Team_1 = Team_1 & ": Open room - " & aPlayer(1) & " & " & aPlayer(3) & ", Closed room - " & aPlayer(6) & " & " & aPlayer(8)
            Team_2 = Team_2 & ": Open room - " & aPlayer(2) & " & " & aPlayer(4) & ", Closed room - " & aPlayer(5) & " & " & aPlayer(7)
        Else
            ' Any other count is cut or padded to eight entries, with seats 5 to 8 shown as "?".
            ReDim Preserve aPlayer(8)
            aPlayer(5) = "?"
            aPlayer(6) = "?"
            aPlayer(7) = "?"
            aPlayer(8) = "?"
            Team_1 = Team_1 & " No player names available"
            Team_2 = Team_2 & " No player names available"
        End If

        ' extract the boards
        sKey = myUse & "qx" & myUse : sl = Len(binString)
        If Right(binString, Len(STmp)) = STmp Then sWork = Left(binString, sl - Len(STmp)) Else sWork = binString
        sWork = Replace(sWork, STmp & STmp, myUse)
        sWork = Replace(sWork, STmp, myUse)
        If Left(sWork, 3) = "qx" & myUse Then sWork = Mid(sWork, 4)
        myDeals = Split(sWork, sKey)
        ReDim myLINoneDeal(UBound(myDeals) + 1)
        For i = 0 To UBound(myDeals)
            myLINoneDeal(i + 1) = sKey & myDeals(i)
        Next

        myAllParsed = True

        ' After the first deal that fails, myParseLIN is not called for the rest.
        For ss = 1 To UBound(myLINoneDeal)
            If myAllParsed Then
                myAllParsed = myParseLIN(myLINoneDeal(ss), ss)
            End If
        Next

        ' Returns the number of deals read, or -1 if any deal failed.
        If myAllParsed Then
            Return UBound(myLINoneDeal)
        Else
            Return -1
        End If

' Reached only through a runtime error, since both branches above return; the result stays -1.
L0:
        MsgBox("Unfortunately there is no official specification of" & vbCrLf & _
               "LIN-files. Thus some of them cannot be decoded auto-" & vbCrLf & _
               "matically. Unfortunately this is one of those. If " & vbCrLf & _
               "your need is only to convert the deals, a solution" & vbCrLf & _
               "is perhaps to use selection 'Simple LIN files' in this" & vbCrLf & _
               "program." & vbCrLf, _
               MsgBoxStyle.Information, "LIN file problem")
    End Function

    Function rdLIN(ByRef myExt As String) As Int32
        ' File reading of simple LIN files
        Dim iLIN, kPos, kh, ck As Int32
        Dim Sx As String, sNum As String
        Dim bAllParsed As Boolean
        Dim Sa() As String
        Dim aDealerDigit() As Int32
        Dim aVulnLetter() As String
        Dim aBoardNo() As Int32
        Dim myUse As String = "|"
        On Error GoTo L0
        rdLIN = -1

        binLength = FileLen(myFileIn)
        kPos = myZeroOldPBN()
        kPos = myZeroPBNty()
        kPos = myZeroPBN()

        ' the file name serves as the name of the event
        iLIN = InStr(myFileIn, "." & myExt)
        If iLIN > 0 Then
            nPBNty.PBNevent = Left(myFileIn, iLIN - 1)
            kh = InStrRev(nPBNty.PBNevent, "\")
            If kh > 0 Then nPBNty.PBNevent = Mid(nPBNty.PBNevent, kh + 1)
        Else
            nPBNty.PBNevent = "Unknown event name"
        End If
        myHDLin = FreeFile()
        kPos = 0
        FoundDeal = False
        binLength = FileLen(myFileIn)
        binString = New String(" ", binLength)
        FileOpen(myHDLin, myFileIn, OpenMode.Binary)      ' binary input stream open
        FileGet(myHDLin, binString)                       ' get the entire body in one run
        FileClose(myHDLin)                                ' Close the file

        ' Text before the first "qx|" is blanked; Sa(1..n) hold one deal each, and the three
        ' tables use the same indexes with slot 0 unused.
        Sx = "qx" & myUse
        Sa = Split(binString, Sx)
        Sa(0) = "" ' to not take care about this one
        ReDim aDealerDigit(UBound(Sa)), aVulnLetter(UBound(Sa)), aBoardNo(UBound(Sa))

        bAllParsed = True
        For ck = 1 To UBound(Sa)
            ' The board number is the text up to the first comma or "|", at most nine characters,
            ' with "o" and "c" removed: "o12,Board 12|" gives 12; a deal with no "|" makes the
            ' length -1 and goes to L0.
            kh = InStr(Sa(ck), ",")
            If kh = 0 Or kh > 10 Then kh = 10
            kPos = InStr(Sa(ck), myUse)
            If kPos <= kh Then kh = kPos
            sNum = Left(Sa(ck), kh - 1)
            sNum = Replace(sNum, "o", "")
            sNum = Replace(sNum, "c", "")
            aBoardNo(ck) = CShort(sNum)
            ' Cuts the deal to the text after "md|", whose first character is read as the dealer
            ' digit.
            Sx = "md" & myUse
            kh = InStr(Sa(ck), Sx)
            Sa(ck) = Mid(Sa(ck), kh + 3)
            Sx = "sv" & myUse
            kh = InStr(Sa(ck), Sx)
            ' The vulnerability letter follows "sv|"; without that tag "Z" is used.
            If kh = 0 Then
                aVulnLetter(ck) = "Z" : kPos = InStrRev(Sa(ck), ",")
            Else
                aVulnLetter(ck) = UCase(Mid(Sa(ck), kh + 3, 1))
            End If
            aDealerDigit(ck) = CShort(Left(Sa(ck), 1))
            ' Only the first 55 characters go to Add13Cards, in upper case, and the leading
            ' character of its result is dropped.
            Sa(ck) = Mid(Sa(ck), 1, 55)
            Sa(ck) = Add13Cards(UCase(Sa(ck)))
            Sa(ck) = Mid(Sa(ck), 2)
            ' Parsing stops after the first failing deal, but the loop still reads every board
            ' number, dealer and vulnerability.
            If bAllParsed Then bAllParsed = myParseLINDeal(Sa(ck), aDealerDigit(ck), aVulnLetter(ck), aBoardNo(ck))
        Next
        ' Set to the number of deals found, even when parsing failed.
        MyAllDealco_myCount = UBound(Sa)
        If bAllParsed Then
            rdLIN = UBound(Sa)
        Else
            rdLIN = -1
        End If
        Exit Function
' Any runtime error lands here, and the result stays -1.
L0:
        MsgBox("Unfortunately there is no official specification of" & vbCrLf & _
               "lin-files. But if you get errors in this routine, " & vbCrLf & _
               "the file type is certainly not a real LIN file. " & vbCrLf, _
               MsgBoxStyle.Critical, "Big LIN file problem")
    End Function

End Module
