#Const DEBUG = 1

Imports System.IO

Partial Public Module veltazo_bridgeCommon

    ' BerIndex  = A .....x for Berbasconi
    ' BerIndexRev  = x .....A for the other system


    ''' <summary>
    ''' Returns 1 for a deal with all 52 cards exactly once and a negative code otherwise. Through
    ''' ByRef it trims myStr and fills MyCrdN, Bernasconi and DosDup as side effects.
    ''' </summary>
    Public Function mkDealToBern(ByRef myStr As String, Optional ByRef bDirect As Boolean = True) As Integer
        'converts myStr wich is a happy normal PBN-tekst
        'with spades, hearts and so on to Bernasconi 4 chacters per suit

        ' throws a reference to etc DosDup variable (global)
        'which consists of stuff like 26102914352401........ (N.S.H.D.C =26102921 spades.hearts.diamonds clubs)
        'ten twos nine of spades.10 twos ten of spades two of spades
        ' so if you want to check the pbn just iterate on this string and get the
        'figures if you want to return to the truely wonderful BRIDGE --as you know it--


        ' 1----+----2----+----3----+----4----+----5----+----6----+----7----+----8----+----9
        '  AKQJT98765432 AKQJ8 765 65 543 => Spade 4 chars/suit,Hearts Diamonds Clubs
        '         1         2         3         4         5
        ' 12345678901234567890123456789012345678901234567
        ' A... 13.......... 26......... 39......TC ........
        ' 102030405060708090A0B0C0D0E0F0G0H......mc ........
        '  0 => no card
        ' dir myPBNoneDeal(kk) is in front of this 

        Dim k, j, tv, sv, hv, dv, cv As Integer ' k cards counted; tv rank, sv suit, hv suit length, dv card position, cv hand (or card 1-52)
        Dim myIdx(52) As Integer ' 1-52 spades,hearts,diamonds, clubs
        Dim tmp As String
        Dim sPaddedDeal As String ' the deal with 3 spaces added, for the character check
        Dim cardAdrInMyCrdN() As String
        Dim bMissingCard, bDuplicateCard As Boolean
        Dim mystr4Idx() As String


        On Error GoTo 0
        'add 3 spaces if pbn comes from tht
        sPaddedDeal = myStr + "   "
        For Cv = 1 To 52
            myIdx(Cv) = 0
        Next
        'init pointer

        DosDup = New String("0", 2 * 39 + 1) '0 must be added 1 char
        ' Each character is checked after uppercasing, so a dealer prefix such as "N:" returns -1.
        ' The caller passes only the four hands.
        For Cv = 1 To Len(sPaddedDeal)
            tmp = UCase(Mid$(sPaddedDeal, Cv, 1))
            If InStr(AllowedCharactersInDeal, tmp) = 0 Then
                mkDealToBern = -1
                Exit Function
            End If
        Next Cv
        myStr = myStr.Trim

        ' 52 cards, 12 dots and 3 spaces make 67 characters.
        If Len(myStr) <> 67 Then
            mkDealToBern = -2
            Exit Function
        End If

        mystr4Idx = myStr.Split(" ")

        For k = LBound(mystr4Idx) To UBound(mystr4Idx)
            cardAdrInMyCrdN = mystr4Idx(k).Split(".")
            For j = LBound(cardAdrInMyCrdN) To UBound(cardAdrInMyCrdN)
                MyCrdN(k, j) = UCase(cardAdrInMyCrdN(j).Trim)
            Next
        Next k

        ' Rejoining the parsed suits must reproduce the trimmed input exactly. Any text that does
        ' not rejoin as four dot-separated hands with single spaces returns -32. Since MyCrdN
        ' holds uppercased cards, lowercase card letters also end here.
        If MyCrdN(0, 0) & "." & MyCrdN(0, 1) & "." & MyCrdN(0, 2) & "." & MyCrdN(0, 3) & " " &
            MyCrdN(1, 0) & "." & MyCrdN(1, 1) & "." & MyCrdN(1, 2) & "." & MyCrdN(1, 3) & " " &
            MyCrdN(2, 0) & "." & MyCrdN(2, 1) & "." & MyCrdN(2, 2) & "." & MyCrdN(2, 3) & " " &
            MyCrdN(3, 0) & "." & MyCrdN(3, 1) & "." & MyCrdN(3, 2) & "." & MyCrdN(3, 3) <> myStr Then
            mkDealToBern = -32
            Exit Function
        End If

        k = 0 ' Count of all cards, 52 cards max more unique

        For Cv = 0 To 3
            For Sv = 0 To 3
                hv = Len(MyCrdN(Cv, Sv)) ' Partial/suit card length
                If hv >= 1 Then
                    ' Have to find what type of PBN is here
                    For dv = 1 To hv ' dv number of chars in part deal
                        tmp = Mid$(MyCrdN(Cv, Sv), dv, 1)
                        If bDirect Then
                            tv = InStr(BerIndex, tmp)
                        Else
                            tv = InStr(BerIndexRev, tmp)
                        End If
                        ' Bernasconi must already hold at least 52 characters. The position is the
                        ' card's rank index plus 13 per suit, and the value is the hand number 1-4
                        ' in text order. With bDirect the heart queen goes to 3 + 13 = 16, with
                        ' BerIndexRev to 12 + 13 = 25. Positions of cards not in this deal keep
                        ' their previous character.
                        Mid$(Bernasconi, tv + 13 * Sv) = CStr(Cv + 1)
                        myIdx(tv + 13 * Sv) += 1
                        k += 1

                        If k <= 39 Then
                            ' Only the first 39 cards, the first three hands, are logged as
                            ' two-digit indices, since the fourth hand follows from them. The last
                            ' of the 79 characters stays "0".
                            Mid$(DosDup, 2 * k - 1, 2) = Right$("0" & CStr(tv + 13 * Sv), 2)
                        End If
                    Next dv
                End If
            Next Sv
        Next Cv

        ' bMissingCard marks a card never seen and bDuplicateCard a card seen twice. Together they
        ' give -4, -8 or -16.
        bMissingCard = False
        bDuplicateCard = False
        For Cv = 1 To 52
            If myIdx(Cv) = 0 Then bMissingCard = True
            If myIdx(Cv) > 1 Then bDuplicateCard = True
        Next Cv
        If bMissingCard = False And bDuplicateCard = False Then
            mkDealToBern = 1
        ElseIf bMissingCard = True And bDuplicateCard = False Then
            mkDealToBern = -4 ' ME
        ElseIf bMissingCard = False And bDuplicateCard = True Then
            mkDealToBern = -8 ' Dup
        ElseIf bMissingCard = True And bDuplicateCard = True Then
            mkDealToBern = -16 ' Both error dup and missing card = strange PBN
        End If
    End Function

    Public Function Add13Cards(ByRef ca39 As String) As String
        '<67>, from rs PBN Remark.txt, swap last <69> is copied to <67>
        'Deliverable: ca39            36 char, that you add 13 cards to   |

        Dim s, t, s7 As String 'all semi singles chars used
        Dim N As Integer 'single
        Dim Sv, Hv, Dv, Cv As String ' string values of suit  e.g AQT42
        Dim RightCards As String
        Dim iIdx As Integer

        s7 = " " ' initializes
        RightCards = Left$(ca39, 1)
        Sv = "AKQJT98765432" ' Suit cards in BerIndex ,spade
        ' to save time, only declare 3 new variables for suits
        Hv = Sv ' for Hearts
        Dv = Sv ' for Diamonds
        Cv = Sv ' for Clubs

        ' Three hands of 13 cards, 4 suit letters each and 2 commas make 53 characters after the
        ' leading character, which is kept apart in RightCards.
        Add13Cards = Mid(ca39, 2, 53) ' 36 char + rest of deal 3*13+2 commas
        For N = 1 To 53 'Nth char in string is analysed ca39
            s = Mid$(Add13Cards, N, 1) 'get one char at a time, also , for suit ic
            ' A comma ends the current hand, so characters before the next suit letter are matched
            ' to no suit.
            If s = "," Then ' beginning of new suit
                s7 = " "
                t = " "
            ElseIf s = "S" Or s = "H" Or s = "D" Or s = "C" Then 's7= suit
                s7 = s
                t = " "
            Else
                t = s
            End If
            If t <> " " Then
                If s7 = "S" Then
                    ' A card already removed or absent from the suit list gives InStr 0, and Mid$
                    ' with start 0 raises an error.
                    iIdx = InStr(Sv, t)
                    Mid$(Sv, iIdx, 1) = " " ' element
                ElseIf s7 = "H" Then
                    iIdx = InStr(Hv, t)
                    Mid$(Hv, iIdx, 1) = " "
                ElseIf s7 = "D" Then
                    iIdx = InStr(Dv, t)
                    Mid$(Dv, iIdx, 1) = " "
                ElseIf s7 = "C" Then
                    iIdx = InStr(Cv, t)
                    Mid$(Cv, iIdx, 1) = " "
                End If
            End If
        Next N


        ' What is left in each suit, in AKQ...2 order, is appended as the fourth hand in the same
        ' ",S..H..D..C.." form.
        s = ",S"
        For N = 1 To 13 ' Spades
            If Mid$(Sv, N, 1) <> " " Then s = s & Mid$(Sv, N, 1)
        Next
        s = s & "H"
        For N = 1 To 13 ' Hearts
            If Mid$(Hv, N, 1) <> " " Then s = s & Mid$(Hv, N, 1)
        Next
        s = s & "D"
        For N = 1 To 13 ' Diamonds
            If Mid$(Dv, N, 1) <> " " Then s = s & Mid$(Dv, N, 1)
        Next
        s = s & "C"
        For N = 1 To 13 ' Clubs
            If Mid$(Cv, N, 1) <> " " Then s = s & Mid$(Cv, N, 1)
        Next
        Add13Cards = RightCards & Add13Cards & s ' format accept N only
    End Function

    Public Function myCRDn2PBN() As String
        Dim i, j As Integer ' iteration
        myCRDn2PBN = "N:"
        ' i selects the hand and j the suit. Suits are joined by "." and hands by a space, and the
        ' trailing space is trimmed. The first hand is labelled North.
        For i = 0 To 3 ' suit (but row in grid, 0-based
            For j = 0 To 3 ' ie 0-3 identify the spades,hearts
                ' N.S.H.D.C
                If j = 3 Then 'last 13 cards
                    myCRDn2PBN = myCRDn2PBN & MyCrdN(i, j) & " "
                Else ' before space
                    myCRDn2PBN = myCRDn2PBN & MyCrdN(i, j) & "."
                End If
            Next j
        Next i
        myCRDn2PBN = myCRDn2PBN.Trim
    End Function


    ''' <summary>
    ''' Reads the file named by FileInputPath, myFileFPin and ".pbn" and strips brace comments. It
    ''' then splits the text at blank lines into myPBNoneDeal and parses each deal.
    ''' </summary>
    Public Function rdPBN(ByVal bdbg As Boolean, Optional ByVal bSubSet As Boolean = False) As Integer
        'Indlæser og parser pbn-filen til en række arrays
        ' den læser PBN-filer med tags player information og måske andre tags i Hands for print
        '                                            En PBN-fil med blot FØDSELSDAGSKORE          [Deal "W:...more...
        'Den kan parse en PBN-fil uden auction         [PBNinfo "NORTHCARDS~1.PBN"]               [Deal "W:...cards....
        'Den kan parse en PBN-fil med en auction          [PBNinfo "AuctionHand.PBN"]             [Deal "W:..5 cards"]
        '                                                                                        [Auction "W"]Pass auction...
        '
        'The reference to the PBNfile is given in the global variable \\global myFileIn
        Dim k As Integer
        Dim mystr As String ' input 2 readline
        Dim kk, z, zz, iDealsInPBNSplitted, iBoardTagCount As Integer ' working variables
        Dim FLrst, FLrst2 As Integer ' First pos in BS for Substring
        Dim bCurlyOK, bDealOK As Boolean
        Dim mybefStr, myaftStr As String
        Dim myhexOutFile As Integer
        ' build the pbnfile names from:
        ' FileInputPath, myFileFPin, myFilepathOut, myFileFOut, sStandardPBN
        Dim myfileout, myfile As String
        Dim bDoReadFlag As Boolean
        Dim sRoutine As String
        Dim sDealSeparator As String


        On Error GoTo partsErr

        Dim Word() As String
        Dim bPBNsplittedToOK As Boolean
        Dim bBracePair As Boolean = False
        sScoreHeaderMem = "" 'Header field

        ' Stays -1 on every early exit and when partsErr is reached. Success returns the deal
        ' count.
        rdPBN = -1 ' For faulty result
        bDoReadFlag = False
        Debug.WriteLineIf(bDoReadFlag, "file information: " & FileInputPath & "<--->" & myFileFPin & "<--")
        myFileIn = myDelDouble(FileInputPath & "\" & myFileFPin & sStandardPBN)
        myFileIn = myFileIn.Replace("#1#1", "#1") ' when software is not given correct
        myFileIn = myFileIn.Replace("\\", "\")

        Debug.WriteLineIf(bDoReadFlag, "file to be read by rdpbn " & myFileIn)
        ' sRoutine is updated at each stage so the partsErr message shows how far reading got.
        sRoutine = "called from" & myRoutine & " File in " & myFileIn

        If File.Exists(myFileIn) = False Then
            bDoNotShowMsgbox = True
            If bIsNetHandPrint And bInFacitRoutine Then
                bDoNotShowMsgbox = True
                MsgBox("Gossipcards require a .PBN file." & vbCrLf &
                       "You can generate one with Import/Export program.", MsgBoxStyle.Critical,
                       "No PBN")
            Else

                MsgBox("File : " & vbCrLf & myFileIn & vbCrLf & "does not exist! Cannot continue.",
                   MsgBoxStyle.Critical, "VELTAZO informs of error in rdpbn NOW")
            End If
            Exit Function
        End If
        sRoutine = "File read ok " & myFileIn
        kk = FileLen(myFileIn)

        z = myZeroOldPBN() ' pbn arraye added razed
        'opening the PBNfile
        myHDLin = FreeFile() ' Finds the first free filehandle
        kk = 0
        FoundDeal = False ' set until found
        sRoutine = "binary start read " & myFileIn
        ' open file in one big string chop into variables
        binLength = FileLen(myFileIn)
        ' Create variable to hold the contents.
        binString = New String(" ", binLength)
        ' Open the file.
        FileOpen(myHDLin, myFileIn, OpenMode.Binary)
        ' Read the entire file.
        FileGet(myHDLin, binString)
        FileClose(myHDLin)
        If bDoReadFlag = True Then Debug.Print(myFileIn & vbCrLf &
                                        "filelen: " & binLength & " rdpbn") ' binary file in.

        ' A file with only LF line ends is converted. A file that has at least one CRLF is left as
        ' is.
        If InStr(binString, vbCrLf) = 0 Then binString = binString.Replace(vbLf, vbCrLf)
        bCurlyOK = False
        FLrst = 1
        kk = 0
        mystr = vbCrLf & "[Deal """
        ' Only "[Deal" tags right after a CRLF are counted, so the line-end conversion above must
        ' come first. The search resumes one character past each hit.
        FLrst2 = InStr(FLrst, binString, mystr)
        Do While FLrst2 > 0
            FLrst = FLrst2 + 1
            kk += 1
            FLrst2 = InStr(FLrst, binString, mystr)
        Loop

        bPBNsplittedToOK = False 'changed if tests OK

        sRoutine = kk & " deal amount" & vbCrLf & myFileIn & "called from " & myRoutine
        Debug.WriteLineIf(False, "after call to count of board tags,   kk=" & kk.ToString)
        iBoardTagCount = kk
        bBracePair = False
        kk = InStr(binString, "{")
        If kk > 0 Then
            ' A comment block ends only at a "}" directly followed by CRLF. A "}" elsewhere does
            ' not close it.
            zz = InStr(kk, binString, "}" & vbCrLf)
            If zz > 0 Then
                bBracePair = True
            Else
                MsgBox("Starting curly brace '{' is not followed" & vbCrLf &
                       "by an ending curly brace '}'", MsgBoxStyle.Critical, "Error")
            End If
        End If
        FLrst = Len(binString)
        Do While kk > 0 And zz > 0
            mybefStr = binString.Substring(0, kk - 1)
            ' kk and zz are 1-based InStr positions. Substring(0, kk - 1) keeps everything before
            ' "{", and zz + 2 is the 0-based index just past "}" and its CRLF. Example: "{" at 5
            ' and "}" at 20 keep indices 0-3 and resume at index 22.
            myaftStr = binString.Substring(zz + 2, FLrst - zz - 2)
            binString = mybefStr & myaftStr
            kk = InStr(binString, "{")
            If kk > 0 Then
                zz = InStr(kk, binString, "}" & vbCrLf)
                If zz = 0 Then
                    MsgBox("Starting curly brace '{' is not followed" & vbCrLf &
                        "by an ending curly brace '}'", MsgBoxStyle.Critical, "Error")
                End If
            End If
            FLrst = Len(binString)
        Loop

        If bWriteUnbracedPBNfile Then
            If bBracePair = True Then
                ' Any existing "_nobrace" file is deleted and replaced by the stripped text.
                myfileout = myDelDouble(FileInputPath & "\" & myFileFPin & "_nobrace" & ".pbn")
                myfile = addQuotes(myfileout, bIsOSnt4, False)
                If File.Exists(myfile) Then
                    Kill(myfile)
                End If

                myhexOutFile = FreeFile() ' Get unused file number.

                FileOpen(myhexOutFile, myfile, OpenMode.Binary)
                ' Write the entire array to the file.
                FilePut(myhexOutFile, binString)
                FileClose(myhexOutFile)
            Else
                MsgBox("No unbraced file was written because there" & vbCrLf &
                       "was no curly braces in the file at all!", MsgBoxStyle.Exclamation, "Information")
                Debug.WriteLineIf(True, "No unbraced file was written because there was no curly braces in the file at all!")
            End If

        End If
        ' Trimming first stops leading or trailing blank lines from producing empty pieces in the
        ' split.
        binString = binString.Trim
        ' Chr(137) serves as the separator for the split, so a file already containing it cannot
        ' be split.
        sDealSeparator = Chr(137)
        If InStr(binString, sDealSeparator) > 0 Then
            MsgBox("You cannot parse this pbn because it contains" & vbCrLf & "character '" & sDealSeparator & "'", MsgBoxStyle.Exclamation, "take away")
            Exit Function
        End If
        ' Removing a space after "]" or before "[" lets a blank line between deals match CRLF
        ' CRLF.
        binString = binString.Replace("] " & vbCrLf, "]" & vbCrLf)
        binString = binString.Replace(vbCrLf & " [", vbCrLf & "[")
        binString = binString.Replace("] " & vbCrLf, "]" & vbCrLf)
        binString = binString.Replace(vbCrLf & " [", vbCrLf & "[")
        ' Each blank line separates two deals. Three blank lines in a row produce an empty piece,
        ' and the count check below then fails.
        binString = binString.Replace(vbCrLf & vbCrLf, sDealSeparator) 'Reorganized & copied, myPBNoneDeal
        Word = binString.Split(sDealSeparator)

        iDealsInPBNSplitted = 1 + Word.GetUpperBound(0)
        Debug.WriteLineIf(False, "in rdPBN iDealsInPBNSplitted: " & iDealsInPBNSplitted.ToString)
        veltazoMain.bOK = fResetRedimPBNarrays(iDealsInPBNSplitted, False) ' Global variable for PBNarrays

        ' The split count must equal the "[Deal" count, otherwise the function leaves with -1.
        If Not iDealsInPBNSplitted = iBoardTagCount Then
            MsgBox("Error in pbnfile, count of Board-tag " & vbCrLf & "not equal to deals splitted",
                  MsgBoxStyle.Critical, "exiting")
            Exit Function
        End If

        ' myPBNoneDeal and PBNdealNumbers are 1-based per deal, and index 0 stays empty.
        ReDim myPBNoneDeal(iDealsInPBNSplitted)
        ReDim PBNdealNumbers(iDealsInPBNSplitted)
        myPBNoneDeal(0) = ""
        Dim bsp As Boolean = False

        For k = 0 To Word.GetUpperBound(0)
            myPBNoneDeal(k + 1) = Word(k)
            If k < 4 Then
                Debug.WriteLineIf(bsp, "------------------------------" & k.ToString)
                Debug.WriteLineIf(bsp, myPBNoneDeal(k + 1))
                Debug.WriteLineIf(bsp, "------------------------------" & k.ToString)
            End If
        Next k
        veltazoMain.bOK = fFillXchange()
        For kk = 1 To iBoardTagCount
            bDealOK = fParsePBN(myPBNoneDeal(kk), kk)
            sRoutine = "Parse " & kk.ToString & "  " & bDealOK.ToString & " " & myPBNdeal
            Debug.WriteLineIf(False, sRoutine)
        Next kk
        rdPBN = iDealsInPBNSplitted
        myRoutine = "successfully out of rdPBN in HandPrintPBN  " 'bruges til at angive rutinens navn i fejlmeddelelser
        Debug.WriteLineIf(False, myRoutine & " deal amount : " & rdPBN.ToString)
        Exit Function

partsErr:
        MsgBox("error somewhere in rdPBN routine " & vbCrLf & sRoutine & vbCrLf & myFileIn, MsgBoxStyle.Critical,
               "VELTAZO informs")
        If myPBNoneDeal IsNot Nothing Then Debug.WriteLine("error in rdPBN " & UBound(myPBNoneDeal).ToString)


    End Function

End Module
