Option Strict Off
Option Explicit On

Partial Public Module veltazo_bridgeFileRW

    'Duplimat record in binary (old: 78 byte, 
    '    new: two lines: 156 plus two byte),
    '    Length156FixedString makes a structure with
    '    a 156 character fixed string.

    Public Structure Length156FixedString
        'Defines a fixed-length string.

        <VBFixedString(156)> Public myFixed156String As String
    End Structure

    Public Structure Length78FixedString
        'Defines a fixed-length string in Structure.

        <VBFixedString(78)> Public myFixed78String As String
    End Structure

    Public Structure Length8FixedString
        'Defines a fixed-length string in Structure.

        <VBFixedString(8)> Public myFixedString As String
    End Structure

    Public Structure ExampleStructure
        'Defines a field of fixed-length strings.

        <VBFixedArray(7)> Public myArray As Length8FixedString
    End Structure

    Public Const MyMax As Int32 = 29

    Public Function Initialize_Form() As Int32

        myRoutine = "initialize_form_01"
        ' myRoutine is set first so the error prompt names this routine.
        On Error GoTo L0

        '    response to .exe file information
        Dim inExe As String
        Dim MyTitle As String
        Dim inI As Int32
        Dim i As Int32

        inExe = My.Application.Info.DirectoryPath
        MyTitle = Trim(My.Application.Info.AssemblyName)
        ' Anything up to and including the first space in the assembly name is dropped, so "A B"
        ' gives "B" as the exe name.
        inI = InStr(MyTitle, " ")
        If (inI > 0) Then
            MyTitle = Mid(MyTitle, inI + 1)
        End If
        ' The stamp is the last-modified time of the running exe file.
        timeStamp = FileDateTime(myDelDouble(inExe & "\" & MyTitle & ".exe"))
        Debug.WriteLine(timeStamp)
        ' The format is year.month.dayThour:minute with two-digit fields. Right("00" + "7", 2)
        ' gives "07".
        MyStamp = CStr(Year(timeStamp)) & "." & Right("00" + CStr(Month(timeStamp)), 2) & "." & Right("00" + CStr(DatePart(DateInterval.Day, timeStamp)), 2) & "T" & Right("00" + CStr(Hour(timeStamp)), 2) & ":" & Right("00" + CStr(Minute(timeStamp)), 2)

        myOK = myChkDelimiter(0)

        '    InternalOrExternal file
        MyFileTypeIn = 0  '   INTERNAL
        myFileTypeOut = 1   '   EXTERNAL

        ' The arrays must already hold index MyMax (30 entries). Index i is the same program in
        ' MyProg, MyExte, MyAb and MyExteO.
        MyProg(0) = "Duplimat for Windows"
        MyExte(0) = "dlm"
        MyAb(0) = "XX"

        MyProg(1) = "Duplimat for DOS"
        MyExte(1) = "dup"
        MyAb(1) = "XX"

        MyProg(2) = "Micro Bridge 8/9 "
        MyExte(2) = "hnd"
        MyAb(2) = "MB"

        MyProg(3) = "MB8 with results "
        MyExte(3) = "hnd"
        MyAb(3) = "MR"

        MyProg(4) = "BridgeMate (Richardson) "
        MyExte(4) = "cbf"
        MyAb(4) = "XX"

        MyProg(5) = "Portable Bridge Notation"
        MyExte(5) = "pbn"
        MyAb(5) = "XX"

        MyProg(6) = "Q-plus 4.4 (Leber)"
        MyExte(6) = "bd?"
        MyAb(6) = "Q4"

        MyProg(7) = "Q-plus 5.1 (Leber)"
        MyExte(7) = "bd?"
        MyAb(7) = "Q5"

        MyProg(8) = "Q-plus 5.1 (CBF-format)"
        MyExte(8) = "cbf"
        MyAb(8) = "XX"

        MyProg(9) = "Oxford Bridge (Bracher)"
        MyExte(9) = "han"
        MyAb(9) = "XX"

        MyProg(10) = "MVP Bridge (Estvanik)"
        MyExte(10) = "hnd"
        MyAb(10) = "MV"

        MyProg(11) = "Meadowlark (Ludwig)"
        MyExte(11) = "hnd"
        MyAb(11) = "ML"

        MyProg(12) = "Dealer (Nigel Dutton)"
        MyExte(12) = "dge"
        MyAb(12) = "XX"

        MyProg(13) = "Old duplimat 78 byte"
        MyExte(13) = "bri"
        MyAb(13) = "XX"

        MyProg(14) = "BOREL simulation"
        MyExte(14) = "bhg"
        MyAb(14) = "XX"

        MyProg(15) = "Bridge Baron 'personal'"
        MyExte(15) = "ppl"
        MyAb(15) = "XX"

        MyProg(16) = "Bridge Baron 'ACBL'"
        MyExte(16) = "acl"
        MyAb(16) = "XX"

        MyProg(17) = "Bridge Baron 'learning'"
        MyExte(17) = "chl"
        MyAb(17) = "XX"

        MyProg(18) = "Comma separated CSV"
        MyExte(18) = "csv"
        MyAb(18) = "XX"

        MyProg(19) = "Visual Deal with "":s"
        MyExte(19) = "hnd"
        MyAb(19) = "VD"

        MyProg(20) = "Bridge Buff library"
        MyExte(20) = "hlb"
        MyAb(20) = "XX"

        MyProg(21) = "OKbridge Single"
        MyExte(21) = "txt"
        MyAb(21) = "OS"

        MyProg(22) = "OKbridge Multi"
        MyExte(22) = "rec"
        MyAb(22) = "XX"

        MyProg(23) = "VuGraph (Gitelman)"
        MyExte(23) = "lin"
        MyAb(23) = "XX"

        MyProg(24) = "SCBridge(S. Brown)"
        MyExte(24) = "hnd"
        MyAb(24) = "SB"

        MyProg(25) = "Deep finesse (ver 2.0)"
        MyExte(25) = "txt"
        MyAb(25) = "DF"

        MyProg(26) = "BigDeal"
        MyExte(26) = "sbd"
        MyAb(26) = "XX"

        MyProg(27) = "Engvall's CDS"
        MyExte(27) = "cds"
        MyAb(27) = "XX"

        MyProg(28) = "Simple LIN files (only deals)"
        MyExte(28) = "lin"
        MyAb(28) = "XX"

        MyProg(MyMax) = "All Files (show them!)"
        MyExte(MyMax) = "*"

        ' MyExteO holds the extensions used when writing. It copies MyExte and then replaces the
        ' "bd?" wildcard of entries 6 and 7 with a concrete extension.
        For i = 0 To MyMax
            MyExteO(i) = MyExte(i)
        Next

        MyExteO(6) = "bde"
        MyExteO(7) = "bde"

        Return True

L0:
        ' This prompt relies on myErrPr and myBTN from initError. Abort leaves the function
        ' returning 0, Retry runs the failing statement again and Ignore continues after it.
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)

        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

    End Function

    Public Function myZeroCRDn() As Boolean
        '   only zero the hand array CRDn), not complete PBNty-structure (even if zeroing this part is performed as part of zeroing the PBNty structure)
        '   bacause MyCrdN is connected with components inside a class/object 
        '   that can be different for different deals!
        '   Therefore MyCrdN cannot be part of the PBNty structure,
        '   that is a data structure. See comments below on effects of this assignmet
        '   in veltazo_bridgePBN for details

        Dim i, j As Int32
        For i = 0 To 3
            For j = 0 To 3
                ' Readers append cards to these strings, so each must start empty.
                MyCrdN(i, j) = ""
            Next
        Next
        Return True
    End Function

    Public Function rdCDS(ByRef fext As String) As Int32
        '   read all kind of differently formatted files.

        Dim cdsSize, Nhnd, ReadFile As Int32
        Dim HndAll, HndOne As String
        Dim NoCards, j, kk As Int32
        Dim SuitC As String

        ' -1 means a length that is not a multiple of 14, and nothing is read then.
        rdCDS = -1

        cdsSize = FileLen(myFileIn)
        HndAll = Space(cdsSize)

        ' An empty file passes this check and returns 0.
        If cdsSize Mod 14 <> 0 Then
            'Ongeldige bestandslengte
            '(8283,14 hnd)
        Else
            ' One 14-byte record per deal: a board number byte plus 13 rank bytes. Example: 42
            ' bytes give 3 deals.
            NoCards = cdsSize / 14
            ' At most 99 deals are read, and later records are ignored.
            If NoCards > 99 Then
                NoCards = 99
            End If

            ReadFile = FreeFile()
            FileOpen(ReadFile, myFileIn, OpenMode.Binary)
            FileGet(ReadFile, HndAll)
            FileClose(ReadFile)

            For Nhnd = 1 To NoCards

                myOK = myZeroPBNty()
                ' Both are cleared per deal because MyCrdN is built by appending. Without the
                ' reset each hand would also hold the cards of earlier deals.
                myOK = myZeroCRDn()

                'verwerk een hand die in 14 bytes begint

                HndOne = Mid(HndAll, 14 * Nhnd - 14 + 1, 14)
                ' A zero first byte means no board number was stored, so the record's position is
                ' used instead.
                If Asc(Left(HndOne, 1)) Then
                    nPBNty.PBNboard = CStr(Asc(Left(HndOne, 1)))
                Else
                    nPBNty.PBNboard = CStr(Nhnd)
                End If

                For j = 0 To 12
                    ' Each of the 13 bytes is one rank, ace first. Its four 2-bit fields, high
                    ' bits first, name the holder of that rank in suit columns 0 to 3 of MyCrdN.
                    kk = Asc(Mid(HndOne, j + 2, 1))

                    Dim IndexPl, IndexEs, IndexZu, IndexNo As Integer

                    'Denk aan 4-mod-4 rekenwerk in Basic (ook 3-mod-4 = -1 mod 4 = 3)
                    '1 + interne rol-groepsindex mod 4 = Index van de speler
                    'interne rolgroepsi-index zit in de bovenste 2 bits van de byte,
                    'gevolgd door 2 bits voor de linkerbuur van die speler, gevolgd
                    '2 bits voor diens linkerbuur, gevolgd door 2 bits voor de partner
                    'van de oorspronkelije speler.
                    IndexPl = (3 + CShort(kk And 192) / 64) Mod 4
                    ' A field value v goes to hand (3 + v) Mod 4, so v = 1 gives 0 and v = 0 gives
                    ' 3. Example: byte 27 (00 01 10 11) puts the card in hands 3, 0, 1 and 2 for
                    ' columns 0 to 3.
                    IndexEs = (3 + CShort(kk And 48) / 16) Mod 4
                    IndexZu = (3 + CShort(kk And 12) / 4) Mod 4
                    IndexNo = (3 + CShort(kk And 3)) Mod 4
                    'toevoegen van kaart aan elk van de 4 handen

                    SuitC = Mid("AKQJT98765432x", j + 1, 1)
                    MyCrdN(IndexPl, 0) = MyCrdN(IndexPl, 0) + SuitC
                    MyCrdN(IndexEs, 1) = MyCrdN(IndexEs, 1) + SuitC
                    MyCrdN(IndexZu, 2) = MyCrdN(IndexZu, 2) + SuitC
                    MyCrdN(IndexNo, 3) = MyCrdN(IndexNo, 3) + SuitC

                Next

                With nPBNty
                    ' Dealer and vulnerability come from the board number alone, not from the
                    ' file.
                    .PBNdealer = dealNo2Dealer(CType(nPBNty.PBNboard, Int16))
                    .PBNvulnerable = dealNo2Vuln(CType(nPBNty.PBNboard, Int16))
                    .PBNdeal = myCRDn2PBN()
                End With

                bOK = mySetPBNclsData(0)

                Debug.Print(nPBNco.Item(Nhnd).PBNdeal)

            Next
            rdCDS = NoCards
        End If

    End Function
    Public Function svCDS(ByRef fext As String) As Int32

        Dim iDeals, iFile As Int32
        Dim NoCards, i, j, k, l As Int32

        Dim inBit1(13) As Int32
        Dim inBit2(3) As Int32
        Dim inBit3(3) As Int32
        Dim sRecords() As String

        Dim SuitC As String
        Dim HandC As String
        Dim SuitN As String
        Dim HandN As String
        Dim d As String
        Dim f As String
        Dim CardC As String
        Dim Index As Int32

        Dim inC(14) As Byte
        Dim inC2 As String

        On Error GoTo E007
        svCDS = -1

        ' inBit2 is the inverse of the reader's (3 + v) Mod 4. Hand 0 is written as field 1 and
        ' hand 3 as field 0, so rdCDS gets the same hand back.
        inBit2(0) = 1
        inBit2(1) = 2
        inBit2(2) = 3
        inBit2(3) = 0

        ' inBit3 shifts a field into suit column k, from 64 for the high two bits down to 1 for
        ' the low two. Example: hand 2 holding the ace in column 1 adds 3 * 16 = 48 to the ace
        ' byte.
        inBit3(0) = 64
        inBit3(1) = 16
        inBit3(2) = 4
        inBit3(3) = 1

        ' Only the first 99 deals are written, the same cap rdCDS applies on reading.
        iDeals = CInt(IIf(nPBNco.Count > 99, 99, nPBNco.Count))

        ReDim sRecords(iDeals)


        'verwerk alle handen

        For NoCards = 1 To iDeals
            For i = 1 To 13
                inBit1(i) = 0
            Next
            ' The first byte holds the deal's position in the collection, not its PBN board
            ' number. rdCDS reads it back as the board number.
            inC(1) = CType(NoCards, Byte)


            'verwerk een hand

            inC2 = Mid(nPBNco.Item(NoCards).PBNdeal, 3) & " "

            ' The first two characters of the PBN deal (first seat and colon) are skipped. Each
            ' hand is then taken as 16 characters at a stride of 17, which assumes 13 cards, three
            ' dots and one separator per hand.
            For i = 0 To 3
                ' The added dot ends the fourth suit, so the InStr split below finds it like the
                ' others.
                f = Mid(inC2, 1 + i * 17, 16) & "."

                'om de speler te bepalen
                For k = 0 To 3

                    'separeer iedere unieke kaart uit een gegroepeerde string

                    j = InStr(f, ".")
                    ' An empty suit (dot first) gives an empty group, and Mid still moves past the
                    ' dot.
                    If j = 1 Then
                        d = ""
                    Else
                        d = Left(f, j - 1)
                    End If
                    f = Mid(f, j + 1)

                    CardC = ""
                    For l = 1 To Len(d)
                        CardC = Mid(d, l, 1)
                        'selecteer de leden uit de groep en tel de rankwaarde in bitvorm
                        'bijeen voor iedere kaart in de groep

                        Index = InStr("AKQJT98765432x", CardC)
                        If Index > 0 Then   'skip all 0 ranks
                            ' Each card adds its holder's field once, so the four suits of one
                            ' rank fill the four fields of that rank's byte.
                            inBit1(Index) = inBit1(Index) + (inBit2(i) * inBit3(k))
                        End If
                    Next l

                Next k
            Next i

            'plaats de waarden in bijbehorende byte

            For i = 1 To 13
                inC(i + 1) = CType(inBit1(i), Byte)
            Next i

            sRecords(NoCards) = ""

            For i = 1 To 14
                sRecords(NoCards) = sRecords(NoCards) & Chr(inC(i))
            Next

        Next


        ' The file is deleted first because Binary mode does not shorten an existing file. Stale
        ' trailing records would otherwise be read back by rdCDS.
        If System.IO.File.Exists(myFileOut) Then
            Kill(myFileOut)
        End If


        iFile = FreeFile()
        FileOpen(iFile, myFileOut, OpenMode.Binary)

        For NoCards = 1 To iDeals
            ' Each record is 14 characters with no separator, so the file length is 14 times the
            ' count, the rule rdCDS checks.
            FilePut(iFile, sRecords(NoCards))
        Next

        FileClose(iFile)

        Return iDeals

' Only reached on error. The function then returns -1 as set at the start.
E007: MsgBox("Error: " & Err.Number & " " & Err.Description & ", during registration!",
  MsgBoxStyle.Critical, "error in svcds")

    End Function

    Public Function fSetPBNmessages() As Boolean

        ' Row 1 holds the IMPORT header lines and row 2 the EXPORT ones. Column 1 starts with a
        ' space because it follows a record count, and columns 3 to 6 are padded to one width.
        myPBNmessage(1, 1) = " records in this file"
        myPBNmessage(1, 2) = "% IMPORT"
        myPBNmessage(1, 3) = "% If you like to convert this file to a true  "
        myPBNmessage(1, 4) = "% EXPORT format, please change all CrLf to    "
        myPBNmessage(1, 5) = "% Lf, but be informed that this program       "
        myPBNmessage(1, 6) = "% cannot read such a file!                    "

        myPBNmessage(2, 1) = " records in this file"
        myPBNmessage(2, 2) = "% EXPORT"
        myPBNmessage(2, 3) = "% Time and date format above are according    "
        myPBNmessage(2, 4) = "% to local conventions, not according         "
        myPBNmessage(2, 5) = "% to PBN's Date and Time tags. Edit this      "
        myPBNmessage(2, 6) = "% manually if you like another format!        "

        Return True
    End Function

    Public Function svLIN() As Int32
        '   LIN files

        Dim LINstr As String
        Dim Dealno As Int32
        Dim inI, inJ, inK, inL As Int32
        Dim myBoard As String
        Dim myScoring As String = ""
        Dim myfile As String
        Dim mydummy As Int32
        Dim mydealer As String = ""
        Dim myvuln As String
        Dim lastDealNo As Int32
        Dim Contract As String
        Dim inHuman As String

        '    get and save the empty lines until the last dealno
        '        save the LIN text into LINstr

        If bSaveLin Then
            svLIN = -1
        Else
            ' 99 tells the caller that this format was not written.
            Return 99  'skip this conversion
        End If

        ' No error handler here, so any failure goes to the caller.
        On Error GoTo 0

        '    get first deal no
        Dim bFirst = True

        ' This pass reads every record. The first sets Dealno, and nPBNty is left on the last,
        ' which gives lastDealNo.
        For Each nPBNcls In nPBNco

            mydummy = myZeroPBNty()
            mydummy = myGetData()
            If bFirst Then
                Dealno = CType(nPBNty.PBNboard, Int16)
            End If
            bFirst = False
        Next

        'get last dealnno in file
        lastDealNo = CType(nPBNty.PBNboard, Int16)

        ' Field counts follow the number of records, whatever their board numbers. Example: four
        ' records give 7 commas in s1 and 12 in s2.
        Dim s1 As String = New String(","c, 2 * (nPBNco.Count - 1) + 1)
        Dim s2 As String = New String(","c, 4 * (nPBNco.Count - 1))

        'Generate Player info
        LINstr = "vg|?,?,P," &
            CType(Dealno, String) & "," &
            CType(lastDealNo, String) &
            ",Team 1,0,Team 2,0|" + vbCrLf
        LINstr = LINstr & "rs|" & s1 & "|" & vbCrLf
        LINstr = LINstr & "pw|?,?,?,?" & s2 & "|" & vbCrLf
        LINstr = LINstr & "mp|" & s1 & "|" & vbCrLf
        LINstr = LINstr & "bn|"

        ' Board numbers are read from the records, in their order.
        For inI = 1 To nPBNco.Count - 1
            LINstr = LINstr & CType(nPBNco.Item(inI).PBNboard, Int16) & ","
        Next
        LINstr = LINstr & CType(lastDealNo, Int16) & "|" & vbCrLf

        '     pg says unknown, and it's empty  ??
        LINstr = LINstr & "pg||" + vbCrLf
        LINstr = LINstr & "mn|? -  ?|"  '?? places, but we do not know it
        LINstr = LINstr & vbCrLf

        For Each nPBNcls In nPBNco
            mydummy = myZeroPBNty()
            mydummy = myGetData()

            myBoard = nPBNty.PBNboard
            myvuln = nPBNty.PBNvulnerable
            ' A value not in the list leaves myScoring from the previous board, or empty before
            ' the first.
            Select Case myvuln
                Case "None"
                    myScoring = "o"
                Case "NS"
                    myScoring = "n"
                Case "EW"
                    myScoring = "e"
                Case "All"
                    myScoring = "b"
            End Select

            myvuln = nPBNty.PBNdealer
            ' N, E, S, W become 3, 4, 1, 2 as the leading digit of the md field. An unmatched
            ' value keeps the previous board's digit.
            Select Case myvuln
                Case "N"
                    mydealer = "3"
                Case "E"
                    mydealer = "4"
                Case "S"
                    mydealer = "1"
                Case "W"
                    mydealer = "2"
            End Select

            ' Mid(..., 3) skips the first seat and colon of the PBN deal. After this call the md
            ' field is built from MyCrdN rows in the order 2, 3, 0, 1.
            myOK = mkDealToBern(Mid(nPBNty.PBNdeal, 3), True)    'translate into Bern ee board

            myvuln = mydealer
            myvuln = myvuln & "S" & MyCrdN(2, 0) & "H" & MyCrdN(2, 1) & "D" & MyCrdN(2, 2) & "C" & MyCrdN(2, 3) & ","
            myvuln = myvuln & "S" & MyCrdN(3, 0) & "H" & MyCrdN(3, 1) & "D" & MyCrdN(3, 2) & "C" & MyCrdN(3, 3) & ","
            myvuln = myvuln & "S" & MyCrdN(0, 0) & "H" & MyCrdN(0, 1) & "D" & MyCrdN(0, 2) & "C" & MyCrdN(0, 3) & ","
            myvuln = myvuln & "S" & MyCrdN(1, 0) & "H" & MyCrdN(1, 1) & "D" & MyCrdN(1, 2) & "C" & MyCrdN(1, 3)

            LINstr = LINstr & "pn|?,?,?,?" & "|qx|o" & myBoard & ",BOARD " & myBoard & "|rh||ah|Board " & myBoard & "|md|" & myvuln & "|sv|" & myScoring & "|" + vbCrLf & "sa|0|pg||" + vbCrLf

        Next

        '   saving of the created LIN string into a file

        inJ = FreeFile()
        If System.IO.File.Exists(myFileOut) Then
            Kill(myFileOut)
        End If
        FileOpen(inJ, myFileOut, OpenMode.Output)
        ' PrintLine adds a line break after the last record line.
        PrintLine(inJ, LINstr)
        FileClose(inJ)

        Return nPBNco.Count

    End Function

End Module
