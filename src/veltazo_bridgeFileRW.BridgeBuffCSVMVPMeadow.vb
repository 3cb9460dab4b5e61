' Reads bridge deals from several file layouts into a shared deal record, and writes one of those
' layouts back out. Each reader walks myFileIn board by board. It fills the module-wide MyCrdN
' grid (four hands by four suits of rank letters) and the dealer and vulnerability fields of
' nPBNty. It then gets a deal string from myCRDn2PBN (rdMeadow builds its own), stores the record
' with mySetPBNclsData(0) and clears nPBNty with myZeroPBNty before the next board. svMVP_bridge
' loads each item of nPBNco with myGetData and writes its numeric dealer and vulnerability codes
' as the inverse of those rdMVP_bridge reads.
Imports System.IO

Partial Public Module veltazo_bridgeFileRW
#Disable Warning IDE1006 ' Benennungsstile
#Enable Warning IDE1006 ' Benennungsstile
    ''' <summary>
    ''' Mode "HLB" skips two header lines and drops the first and last character of each hand line,
    ''' while "HND" uses lines as they stand. Any other mode returns -1 before the file is opened;
    ''' otherwise the result is 1 once the file is read to the end.
    ''' </summary>
    Public Function rdBridgeBuffVisualDeal(ByRef aa As String) As Integer
        Dim a As Integer
        Dim b, c As String
        Dim Counter, cHandNr, cSuitNr, cBoardNr, cDealerNr, cVulnNr, tCardLn As Integer
        Dim bHLB As Boolean
        Dim Filenr As Integer

        If Trim(UCase(aa)) = "HLB" Then
            bHLB = True
        ElseIf Trim(UCase(aa)) = "HND" Then
            bHLB = False
        Else
            a = -1
            Debug.Print("error in rdbridgebuffvisualdeal")
            Return a
        End If

        On Error GoTo 0
        cBoardNr = 0

        Filenr = FreeFile()

        FileOpen(Filenr, myFileIn, OpenMode.Input)

        ' In HLB mode the first two lines are discarded before any board. The asserts only act in
        ' debug builds.
        If bHLB And Not EOF(Filenr) Then
            'dump string with answer giver comment
            b = LineInput(Filenr)
        End If

        System.Diagnostics.Debug.Assert(Not EOF(Filenr), "zou niet mogen")

        If bHLB And Not EOF(Filenr) Then
            'dump string with additional info
            b = LineInput(Filenr)
            System.Diagnostics.Debug.Assert(Not EOF(Filenr), "zou niet mogen")
        End If

        Do While Not EOF(Filenr)
            cBoardNr += 1

            ' Dealer cycles N, E, S, W with the board number. The vulnerability index follows a
            ' 16-board cycle into myVUstr: board 5 gives (1 + 4) Mod 4 = 1, and board 6 gives (1 +
            ' 5) Mod 4 = 2.
            cDealerNr = (cBoardNr - 1) Mod 4
            cVulnNr = ((cBoardNr - 1) \ 4 + (cBoardNr - 1) Mod 16) Mod 4

            nPBNty.PBNdealer = Mid("NESW", cDealerNr + 1, 1)
            nPBNty.PBNvulnerable = myVUstr(cVulnNr)
            nPBNty.PBNboard = cBoardNr

            veltazoMain.bOK = myZeroCRDn()
            For Counter = 0 To 20
                '   read every line should have exactly 13 cards
                '   e.g. A4, J832, K942, K74
                '   or   AT444, xx, T843, AT5
                '           so 1 hand per line -- default sequential and not crosswise
                '           and complete separate hands  (all 52 cards should be present!)
                b = ""
                If Not EOF(Filenr) Then
                    b = LineInput(Filenr)
                End If
                If bHLB Then
                    tCardLn = Len(b)
                    ' A line of two characters or fewer becomes a void suit. Longer lines lose one
                    ' character at each end, so ",KQ," gives KQ.
                    If tCardLn > 2 Then
                        'remove leading and trailing ',' from the Handline
                        c = Mid(b, 2, tCardLn - 2)
                    Else
                        c = ""  'empty hand line makes empty cards string -- void hand occurs !!
                    End If
                Else
                    c = b   'non-handprint format uses also leading/trailing ',' ???
                End If
                If Counter <= 15 Then
                    cHandNr = Counter \ 4       '0 --> 3
                    cSuitNr = Counter Mod 4    'default sequential, not crosswise !!
                    MyCrdN(cHandNr, cSuitNr) = c
                End If
            Next

            ' The deal is converted and stored only after all 16 suit strings are in MyCrdN.
            ' Clearing nPBNty afterwards keeps values from carrying into the next board.
            nPBNty.PBNdeal = myCRDn2PBN()
            veltazoMain.bOK = mySetPBNclsData(0)
            myOK = myZeroPBNty()
        Loop

        FileClose(Filenr)
        Return 1
    End Function

    ''' <summary>
    ''' Reads one deal per line and returns the number of lines read. FirstDupDeal and LastDupDeal
    ''' end up as the first and last board numbers, or as 1 and the line count when those do not
    ''' span exactly that many boards.
    ''' </summary>
    Public Function rdCSV(ByRef aa As String) As Integer
        On Error GoTo 0
        Dim a As Integer
        Dim b, c As String
        Dim cCrPos, cFieldStart, cHand, cHandNr, cFieldEnd As Integer
        Dim cDealer As String
        Dim cBoardNo As String
        Dim cVul As String
        Dim Filenr As Integer
        Dim mycsvCounter As Integer = 0
        cBoardNo = 0
        a = -1

        Filenr = FreeFile()

        ' The whole file is loaded as one string only to look for a carriage return. A file with
        ' bare line feeds is rewritten on disk, each LF replaced by CR+LF, before line reading
        ' starts.
        b = Space(FileLen(myFileIn))
        FileOpen(Filenr, myFileIn, OpenMode.Binary)
        FileGet(Filenr, b)
        FileClose(Filenr)
        cCrPos = InStr(b, Chr(13))     'check existence of chr(13)
        If cCrPos = 0 Then 'append all found chr(10) by chr(13)+chr(10)
            b = Replace(b, Chr(10), Chr(13) + Chr(10))
            If File.Exists(myFileIn) Then
                Kill(myFileIn)
            End If
            Filenr = FreeFile()
            FileOpen(Filenr, myFileIn, OpenMode.Binary)
            FilePut(Filenr, b)
            FileClose(Filenr)
        End If

        Filenr = FreeFile()

        FileOpen(Filenr, myFileIn, OpenMode.Input)

        Do While Not EOF(Filenr)
            '   read  every line with same format as came from siteswap: 59 commata
            '   e.g. ,,,,,,,,AT4,J832,K942,K74,1,,NS,w,,,,,,,
            '   e.g. like this ,,,,,,,,ATxx,xx,xx,x,1,,NS,w,,,,,,,          checked!
            '   so 1 hand per line -- default sequential and crosswise in hnd-file
            '           and 1 hand separated by 13 commata
            If Not EOF(Filenr) Then
                b = LineInput(Filenr)
                ' Wrapping the line in commas puts the first field at position 2 and gives the
                ' last field a closing comma for InStr to find.
                b = "," & b & ","
                mycsvCounter = mycsvCounter + 1
                veltazoMain.bOK = myZeroCRDn()
                cFieldStart = 2
                For cHand = 0 To 15
                    cFieldEnd = InStr(cFieldStart, b, ",")
                    ' Mid keeps the field minus its first and last character. A quoted field "AT4"
                    ' starting at 2 with its comma at 7 gives Mid(b, 3, 3) = AT4. Fields 0-15 fill
                    ' suits 0-3 of hands 0-3 in turn.
                    c = Mid(b, cFieldStart + 1, cFieldEnd - cFieldStart - 2)
                    cFieldStart = cFieldEnd + 1
                    If cHand <= 15 Then
                        cHandNr = cHand \ 4        '0 --> 3
                        MyCrdN(cHandNr, cHand Mod 4) = c   'default sequential, not crosswise !!!
                    End If
                Next

                ' The 17th field is the board number, kept as text.
                cFieldEnd = InStr(cFieldStart, b, ",")
                c = Mid(b, cFieldStart + 1, cFieldEnd - cFieldStart - 2)
                cFieldStart = cFieldEnd + 1
                cBoardNo = c


                ' The next field holds dealer and vulnerability split at the first slash: N/NS
                ' gives dealer N and vulnerability NS, and a dash becomes None. The field needs a
                ' slash for Left to get a valid length.
                cFieldEnd = InStr(cFieldStart, b, ",")
                c = Mid(b, cFieldStart + 1, cFieldEnd - cFieldStart - 2)
                cFieldEnd = InStr(1, c, "/")

                cDealer = Left(c, cFieldEnd - 1)
                b = Mid(c, cFieldEnd + 1)
                cVul = IIf(b = "-", "None", b)

                nPBNty.PBNdeal = myCRDn2PBN()
                nPBNty.PBNboard = cBoardNo
                nPBNty.PBNdealer = cDealer
                nPBNty.PBNvulnerable = cVul

                If mycsvCounter = 1 Then    ' at first record where board-number is available
                    FirstDupDeal = cBoardNo
                    Debug.Print("myCSVdealNo :" & cBoardNo)    'save for later use
                End If
                veltazoMain.bOK = mySetPBNclsData(0)
                myOK = myZeroPBNty()
            Else
                Exit Do
            End If
        Loop
        LastDupDeal = cBoardNo
        FileClose(Filenr)
        a = mycsvCounter
        ' Boards are expected to be consecutive. First 5, last 8 with 4 lines passes, while any
        ' gap or reordering resets the range to 1 through the line count.
        If LastDupDeal - FirstDupDeal + 1 <> mycsvCounter Then
            MsgBox("Some error in csv-file deal amount", MsgBoxStyle.Exclamation, "Setting values to default")
            FirstDupDeal = 1
            LastDupDeal = mycsvCounter
        End If

        Return a

    End Function

    ''' <summary>
    ''' Reads six-line board blocks: an event line, a dealer/vulnerability code line and four hand
    ''' lines. Returns 1 at end of file.
    ''' </summary>
    Public Function rdMVP_bridge() As Integer
        Dim a As Integer
        Dim b(4) As String
        Dim c(18) As Integer
        Dim d As String = " "
        a = -1
        Dim e As String
        Dim f As String
        Dim g As Integer
        Dim h As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim n As Integer
        Dim o As Integer
        Dim cFileNr As Integer

        cFileNr = FreeFile()
        FileOpen(cFileNr, myFileIn, OpenMode.Input)
        '   for each of #-boards read 6 lines to obtain layout (NESW hand deal)
        Do While Not EOF(cFileNr)
            If Not EOF(cFileNr) Then
                e = LineInput(cFileNr)
                nPBNty.PBNevent = e
            Else
                Exit Do
            End If
            If Not EOF(cFileNr) Then
                e = LineInput(cFileNr)
                e = Trim(e)
                ' The first and last characters of the trimmed code line are the dealer and
                ' vulnerability digits, so "1 2" gives dealer N and myVUstr(3). Codes outside 0-3
                ' fall back to N and myVUstr(0).
                g = CShort(Left(e, 1))
                h = CShort(Right(e, 1))
                If g = 0 Then
                    nPBNty.PBNdealer = "W"
                ElseIf g = 1 Then
                    nPBNty.PBNdealer = "N"
                ElseIf g = 2 Then
                    nPBNty.PBNdealer = "E"
                ElseIf g = 3 Then
                    nPBNty.PBNdealer = "S"
                Else
                    nPBNty.PBNdealer = "N"  'to be changed when using hdm-file
                End If

                If h = 0 Then
                    nPBNty.PBNvulnerable = myVUstr(2)
                ElseIf h = 1 Then
                    nPBNty.PBNvulnerable = myVUstr(1)
                ElseIf h = 2 Then
                    nPBNty.PBNvulnerable = myVUstr(3)
                ElseIf h = 3 Then
                    nPBNty.PBNvulnerable = myVUstr(0)
                Else
                    nPBNty.PBNvulnerable = myVUstr(0)  'to be changed when using hdm-file
                End If
            Else
                Exit Do
            End If

            ' The four hand lines are read without end-of-file checks, so every block must be
            ' complete.
            For m = 1 To 4
                e = LineInput(cFileNr)
                b(m) = Trim(e)
            Next
            For m = 1 To 4
                '   each record will contain 17 fields
                '   default format: card given in sequence  and then crosswise
                e = b(m)
                o = 1
                i = 1
                ' Splits the line on single spaces into 17 numbers: four suit counts, each
                ' followed by that many card values. Once no space is left, the remaining text
                ' fills every later slot, and two spaces in a row would give an empty field.
                Do While i <= 17
                    j = InStr(o, e, d)
                    If j > 0 Then
                        f = Trim(Left(e, j - 1))
                        e = Mid(e, j + 1)
                        c(i) = CShort(f)
                    Else
                        f = Trim(e)
                        c(i) = CShort(f)
                    End If
                    i = i + 1
                Loop
                'default format: all card of a suit together
                '                    number of cards and then their values
                j = c(1)
                k = 1
                For i = 3 To 6
                    o = i Mod 4
                    MyCrdN((m - 1), o) = ""
                    If j > 0 Then
                        For n = 1 + k To j + k
                            g = c(n)
                            ' Value g picks the letter at position g+2, so 0 gives 2 and 12 gives
                            ' A.
                            MyCrdN((m - 1), o) = MyCrdN((m - 1), o) + Mid("x23456789TJQKA", g + 2, 1)
                        Next n
                    End If
                    h = c(j + k + 1)
                    k = j + k + 1
                    j = h
                Next i
            Next m

            nPBNty.PBNdeal = myCRDn2PBN()
            veltazoMain.bOK = mySetPBNclsData(0)
            myOK = myZeroPBNty()

        Loop
        FileClose(cFileNr)
        a = 1
        Return a
    End Function

    ''' <summary>
    ''' Writes each deal in nPBNco that differs from the one before it to its own file, in the
    ''' layout rdMVP_bridge reads. File names are myFileOut's stem plus a three-digit running
    ''' number, unless the collection holds exactly one item. Returns 0 if MyStarted is false when a
    ''' file is opened, else -1.
    ''' </summary>
    Public Function svMVP_bridge() As Integer
        Dim zz As Integer
        Dim c As String
        Dim d As String = "", e As String = ""
        Dim f, g, h, i, j, k, m, n As Integer
        Dim o As String
        Dim q As String
        Dim r As String = " "
        Dim s As Boolean = False
        Dim t As Boolean
        Dim u As Integer

        For Each nPBNcls In nPBNco
            h = h + 1
        Next
        If h = 1 Then s = True

        t = False

        g = Len(myFileOut)
        ' Scans back to the last dot. d gets the text before it and e the dot with the extension,
        ' or .han when fewer than two characters follow the dot. So out.txt gives out and .txt,
        ' and a.b gives a and .han.
        For f = g To 1 Step -1
            If Mid(myFileOut, f, 1) = "." Then
                If f > 1 Then
                    d = Left(myFileOut, f - 1)
                Else
                    d = myFileOut
                End If
                If f + 1 < g Then
                    e = Mid(myFileOut, f)
                Else
                    e = ".han"
                End If
                t = True
            End If
            If t Then Exit For
        Next f

        MVPboNuW = 0

        For Each nPBNcls In nPBNco
            myOK = myZeroPBNty()

            myOK = myGetData()

            ' A deal equal to the last one written, or one that is ?, gets no file. With stem
            ' deals and extension .han, the third written deal goes to deals003.han.
            If Not OldPBNdeal = nPBNty.PBNdeal And Not "?" = Trim(nPBNty.PBNdeal) Then
                MVPboNuW = MVPboNuW + 1
                j = FreeFile()
                If s Then
                    myFileOut = d + e
                Else
                    myFileOut = d & Right("000" & MVPboNuW, 3) & e
                End If
                FileOpen(j, myFileOut, OpenMode.Output)

                ' When MyStarted is false, the just-opened file is closed empty and the export
                ' stops with 0.
                If Not MyStarted Then
                    FileClose(j)
                    Return 0
                End If
                Application.DoEvents()
                'note that crd-pos.7 == code N,W,S,E defines N,E,S,W in plain-text
                i = mkDealToBern(Mid(nPBNty.PBNdeal, 3), True)
                PrintLine(j, nPBNty.PBNevent)
                o = nPBNty.PBNdealer
                q = nPBNty.PBNvulnerable

                ' These codes invert rdMVP_bridge's mapping: N, E, S, W become 1, 2, 3, 0, and
                ' myVUstr indexes 0, 1, 2, 3 become 3, 1, 0, 2. If the dealer letter or
                ' vulnerability text matches none of them, r or n keeps its previous value.
                If "N" = o Then
                    r = "1"
                ElseIf "E" = o Then
                    r = "2"
                ElseIf "S" = o Then
                    r = "3"
                ElseIf "W" = o Then
                    r = "0"
                End If
                For k = 0 To 3
                    If myVUstr(k) = q Then Exit For
                Next k
                If 0 = k Then
                    n = 3
                ElseIf 1 = k Then
                    n = 1
                ElseIf 2 = k Then
                    n = 0
                ElseIf 3 = k Then
                    n = 2
                End If
                'X,#- W E N S|Vul
                c = r & " " & CStr(n)
                PrintLine(j, c)
                ' Hands are written in order 3, 0, 1, 2 and suits 0-3. Each line gives a count,
                ' then card values, where a letter's position in x23456789TJQKA minus 2 gives 0
                ' for 2 up to 12 for A. Every number, the first included, is preceded by a space.
                For k = 3 To 6
                    c = ""
                    For n = 0 To 3
                        m = Len(MyCrdN(k Mod 4, n Mod 4))
                        c = c & " " & CStr(m)
                        If m > 0 Then
                            For zz = 1 To m
                                o = Mid(MyCrdN(k Mod 4, n Mod 4), zz, 1)
                                u = InStr("x23456789TJQKA", o)
                                c = c & " " & CStr(u - 2)
                            Next
                        End If
                    Next
                    PrintLine(j, c)
                Next k
                ' Kept so the next item can be skipped if it holds the same deal.
                OldPBNdeal = nPBNty.PBNdeal
                FileClose(j)
            End If
        Next nPBNcls

        svMVP_bridge = -1

    End Function

    ''' <summary>
    ''' Checks that the first four characters contain the Meadow string, then decodes each record
    ''' starting at FORM into dealer, vulnerability and a deal string. Returns 1, or -1 after a
    ''' message box when the header does not match.
    ''' </summary>
    Public Function rdMeadow() As Integer
        Dim a, b, d, f, g, h, i As Integer
        Dim j As String
        Dim k As String
        Dim l As String
        Dim m, p, q As Integer
        Dim s1 As String = " "
        Dim s2 As String = " "
        Dim s3 As String = " "
        MeadowStr = Space(150)
        MeadowCrd = Space(52)
        a = -1
        Dim cFileNr As Integer

        cFileNr = FreeFile()
        k = "This is not a Meadowlark file with" & vbCrLf
        k += "first line of file: " & vbCrLf
        k = k & """" & Meadow & """" & vbCrLf & vbCrLf
        k = k & "Quitting read!"
        Dim nType1, nSeq1, nLen1, nLen2, nLen3 As Integer
        Dim lenMeadString As Boolean = False
        Dim lenMeadCrd As Boolean = False
        Dim FileLn As Integer

        FileLn = FileLen(myFileIn)
        Debug.Print("reallength " & FileLn)

        j = New String(" "c, FileLn)
        FileOpen(cFileNr, myFileIn, OpenMode.Binary)
        FileGet(cFileNr, j)
        FileClose(cFileNr)
        l = Left(j, 4)
        Debug.Print(l & Meadow)

        b = InStr(l, Meadow)

        If 0 = b Then   '   is not a Meadowlark file
            MsgBox(k, MsgBoxStyle.Critical, "VELTAZO's error message")
        Else
            ' Characters 5 to 8 combine into a length that appears only in debug output; nLen3 is
            ' used nowhere else.
            nLen1 = Asc(Mid(j, 5, 1))
            nType1 = Asc(Mid(j, 6, 1))
            nSeq1 = Asc(Mid(j, 7, 1))
            nLen2 = Asc(Mid(j, 8, 1))
            nLen3 = 12 + nLen1 + 256 * (nType1 + 256 * (nSeq1 + 256 * nLen2))
            Debug.Print("read ml= " & nLen3)

            ' After the 12-character header is dropped, FORM occurrences are counted. Each search
            ' restarts one past the previous hit, so h is the number of records.
            j = Mid(j, 13)
            d = 0
            f = 1
            Do While InStr(f, j, "FORM") > 0
                f = 1 + InStr(f, j, "FORM")
                d += 1
            Loop
            h = d
            f = 1
            For MeadoNuR = 1 To h
                '   each board is a record of at least  150 byte = 8 + 20 + 50 * 2 characters
                '   fix here, define record structure
                '   dum1            8 chars         8 chars
                '   dealer          1 char          0
                '   vulnerability   1 char          0
                '   spc             1 char          0
                '   cards           50 chars        50=  (4 * 12) + 1
                '   total chars in 1 record    (8+16+50)+77
                'max length meadow-record is (19-4+0.25)*8+1*8+2*8 = 150
                '   8 is length of "FORMxxxx" and 8 is length of next add-ons
                i = InStr(f, j, "FORM")
                ' A record is the 150 characters from its FORM, with dealer and vulnerability as
                ' single bytes at offsets 81 and 82. (code + 2) Mod 4 into SWNE? turns dealer 0
                ' into N and 3 into W. The vulnerability byte indexes myVUstr directly.
                MeadowStr = Mid(j, i, 150)
                f = 1 + i
                'reading will start at FORM with 4 trailing chars: #bytes in record
                s2 = Mid(MeadowStr, 81, 1)   'was 79, 5+4 added earlier
                s3 = Mid(MeadowStr, 82, 1)   'was 80
                myDealer = Asc(s2)
                myVuln = Asc(s3)
                myDealer = (myDealer + 2) Mod 4
                nPBNty.PBNdealer = Mid("SWNE?", myDealer + 1, 1)
                nPBNty.PBNvulnerable = myVUstr(myVuln)
                veltazoMain.bOK = myZeroCRDn()

                ' Offsets 21-72 hold 52 card bytes, 13 per hand in hand order 0-3. A byte minus 31
                ' gives a value 1-52: (a-1)\13 picks the suit counted down from 3, and (a-1) Mod
                ' 13 the rank. So byte 32 is the 2 of suit 3, byte 44 its ace, and byte 45 the 2
                ' of suit 2.
                For g = 21 To 72
                    If g >= 21 And g <= 33 Then
                        q = 0
                    ElseIf g >= 34 And g <= 46 Then
                        q = 1
                    ElseIf g >= 47 And g <= 59 Then
                        q = 2
                    ElseIf g >= 60 And g <= 72 Then
                        q = 3
                    End If
                    s1 = Mid(MeadowStr, g, 1)
                    '   A49, K48, Q47, J46, T45 ,... ,22
                    a = Asc(s1) - 31        ' data start with 22='2'
                    m = (a - 1) \ 13
                    m = 3 - m
                    p = 2 + (a - 1) Mod 13
                    MyCrdN(q, m) = MyCrdN(q, m) & Mid("x23456789TJQKA", p, 1)
                Next g

                ' Builds the deal string directly from N:, writing each suit's letters in reverse
                ' order of reading. Suits are joined by dots and hands by spaces, an empty suit
                ' still gets its separator, and Trim removes the space after the last hand.
                k = "N:"
                a = 0
                Do
                    b = 0
                    Do
                        d = Len(MyCrdN(a, b))
                        If d > 0 Then
                            For g = d To 1 Step -1
                                k = k & Mid(MyCrdN(a, b), g, 1)
                            Next g
                        Else
                            'usually no action: suit is completely stripped of
                        End If
                        If 3 = b Then
                            k += " "
                        Else
                            k += "."
                        End If
                        b = b + 1
                    Loop While b <= 3
                    a = a + 1
                Loop While a <= 3
                nPBNty.PBNdeal = Trim(k)

                veltazoMain.bOK = mySetPBNclsData(0)
                myOK = myZeroPBNty()

            Next MeadoNuR
            a = 1
        End If
        Return a
    End Function

End Module
