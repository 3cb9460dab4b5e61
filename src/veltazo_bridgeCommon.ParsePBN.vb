' Parses the text of one PBN deal into the shared nPBNty record, the module-level myPBN… variables
' and per-deal arrays indexed by dnu - 1, then passes control to mySetPBNclsData. Single-value
' tags are found by their first occurrence with InStr and cut out between the tag constant and the
' next "]"; an empty value keeps the variable's value from the previous call. The Deal tag is
' rebuilt so it always begins with "N:". Auction and play run until a blank line, a line starting
' with "[", or the end of a run of note tags, and the score, total-score and optimum tables are
' multi-line blocks read up to the next "[". Before each section a0 is set to a label, so the
' DEBUG error handler can report where parsing stopped.
Option Strict Off
Option Explicit On

Partial Public Module veltazo_bridgeCommon


#Region "control/event/etc"

    '****************************************
    Public Function fParsePBN(ByRef theDealx As String, ByRef dnu As Integer) As Boolean
        Dim pos1 As Integer, pos2 As Integer, pos3 As Integer
        Dim pos0 As Integer, pos4 As Integer
        Dim i0 As Integer, i1 As Integer
        Dim pos5 As Integer, pos6 As Integer, pos7 As Integer, pos8 As Integer
        ' myData(0) to myData(3) receive the four hands of the Deal tag in the order they are
        ' written; the rotation below picks from them by index modulo 4.
        Dim myData(4) As String, startpos As Integer, endpos As Integer

        ' With all three flags True at entry, each later "If Not …Boxes" check fails, so none of
        ' the diagnostic message boxes in this function appears unless a flag is cleared.
        bNoScoreTableBoxes = True
        bNoTotalScoreBoxes = True
        bNoOptimumBoxes = True
#If DEBUG Then
        ' The error handler is active only in DEBUG builds; in other builds runtime errors go to
        ' the caller. On a handled error the function returns False, and the message box appears
        ' only for the first failure, since bParseErrorShown stays True afterwards.
        On Error GoTo L0
#End If
        Dim index As Integer, c As Integer, notNumber2 As Boolean, a0 As String, tagValue As String, a1 As String
        Dim flagDefect As Boolean, flagShow As Boolean, flagShow2 As Boolean
        Dim debugLine As String

        ' Both branches leave the trace flags False, so the Debug.WriteLineIf calls write nothing.
        ' The a0 labels still matter, because the error handler shows a0 as the failing place.
        If dnu > 2 Then flagShow = False : flagShow2 = False Else flagShow = False : flagShow2 = False
        '.. make sure dealstring readonly in calling function
        a0 = "mParsePBNprogram start"
        Debug.WriteLineIf(flagShow, a0)

        myRoutine = "Called from " & myRoutine
        ' Runs before any nPBNty field is set below, so the tag sections that follow write into
        ' nPBNty only after this call.
        myOK = myZeroPBNty()
        Debug.WriteLineIf(flagShow, "starting to parse pbndeal")
        ' The flag is kept per deal at index dnu - 1, so dnu is taken as 1-based here. It is True
        ' exactly when sPrivilin occurs anywhere in the deal text.
        If InStr(theDealx, sPrivilin) > 0 Then bMagicCusedForDeal(dnu - 1) = True Else bMagicCusedForDeal(dnu - 1) = False
        a0 = "after program bar"
        Debug.WriteLineIf(flagShow, a0)
        flagDefect = False

        ' All searches and slices work on this copy with a line break appended, and theDealx
        ' itself is not changed. The appended break gives the auction and play end searches one
        ' more line break to match when a block ends the text.
        a1 = theDealx & vbCrLf
        pos1 = InStr(1, a1, "{")
        ' When there is no "{", pos2 keeps its start value of 0 and the test below fails.
        If pos1 > 0 Then pos2 = InStr(pos1, a1, "}")
        pos3 = InStr(1, a1, SPevent)
        If pos1 <> 0 And pos2 <> 0 And pos3 <> 0 Then
            If pos2 < pos3 And pos1 < pos2 Then
                ' The brace comment is taken only if "{" comes before "}", "}" comes before the
                ' Event tag, and the gap is under 7 characters. For example, with "}" at 5 and the
                ' Event tag at 8, 5 + 7 > 8 holds. With the Event tag at 12, the comment is
                ' ignored.
                If pos2 + 7 > pos3 Then ' beginning of:  comment_info [ Event "...."]
                    nPBNty.PBNcommentMain = Mid(a1, pos1 + 1, pos2 - pos1 - 1)
                End If
            End If
        End If

        a0 = "before control"
        Debug.WriteLineIf(flagShow, a0)
        ' Single-value tag pattern, repeated for every simple tag below. Only the first match
        ' counts, and InStr compares case-sensitively by default. The value starts right after the
        ' tag constant and stops one character before the next "]". For a constant of length 8 at
        ' position 1 and "]" at 14, Mid starts at 9 with length 14 - 8 - 1 - 1 = 4.
        If InStr(1, a1, SPcontrol) > 0 Then
            pos1 = InStr(1, a1, SPcontrol)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPcontrol)
            ' If no "]" follows, pos2 is 0 and the length is negative, so Mid raises an error that
            ' goes to L0 in DEBUG builds and to the caller otherwise.
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            ' An empty value leaves myPBNcontrol as it was from the previous call, and that older
            ' value is then copied into nPBNty. When the tag is absent, nPBNty.PBNkey is not
            ' written here at all.
            If tagValue = EmSt Then
            Else
                myPBNcontrol = tagValue
            End If
            nPBNty.PBNkey = myPBNcontrol
        End If

        a0 = "before event"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPevent) > 0 Then
            pos1 = InStr(1, a1, SPevent)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPevent)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNevent = tagValue
            End If
            nPBNty.PBNevent = myPBNevent
        End If

        a0 = "starting to parse pbndeal before site"
        Debug.WriteLineIf(flagShow, a0)
        '[Site "NLD+ntg2"]
        If InStr(1, a1, SPSite) > 0 Then
            pos1 = InStr(1, a1, SPSite)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPSite)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNsite = tagValue
            End If
            nPBNty.PBNsite = myPBNsite
        End If

        a0 = "before date"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPdate) > 0 Then
            pos1 = InStr(1, a1, SPdate)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPdate)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNdate = tagValue
            End If
            nPBNty.PBNdate = myPBNdate
        End If

        a0 = "before rounds"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPround) > 0 Then
            pos1 = InStr(1, a1, SPround)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPround)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNround = tagValue
            End If
            nPBNty.PBNround = myPBNround
        End If

        a0 = "before west"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPwest) > 0 Then
            ' InStr without a start position searches from 1, the same as the other sections.
            pos1 = InStr(a1, SPwest)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPwest)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNwest = tagValue
            End If
            nPBNty.PBNwest = myPBNwest
        End If

        a0 = "before north"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPnorth) > 0 Then
            pos1 = InStr(1, a1, SPnorth)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPnorth)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNnorth = tagValue
            End If
            nPBNty.PBNnorth = myPBNnorth
        End If

        a0 = "before east"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPeast) > 0 Then
            pos1 = InStr(1, a1, SPeast)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPeast)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNeast = tagValue
            End If
            nPBNty.PBNeast = myPBNeast
        End If

        a0 = "before south"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPsouth) > 0 Then
            pos1 = InStr(1, a1, SPsouth)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPsouth)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNsouth = tagValue
            End If
            nPBNty.PBNsouth = myPBNsouth
        End If

        a0 = "before dealer"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPdealer) > 0 Then
            pos1 = InStr(1, a1, SPdealer)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPdealer)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNdealer = tagValue
            End If
            nPBNty.PBNdealer = myPBNdealer
        End If

        a0 = "before vulnerable"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPvuln) > 0 Then
            pos1 = InStr(1, a1, SPvuln)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPvuln)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                MyPBNvulnerable = tagValue
            End If
            nPBNty.PBNvulnerable = MyPBNvulnerable
        End If

        a0 = "before deal with deal number " & dnu.ToString
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPdeal) > 0 Then
            pos1 = InStr(1, a1, SPdeal)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPdeal)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            ' bEndPosition is only ever switched on here, never back off. Once any Deal value has
            ' a length other than 69, it stays True for later calls too.
            If Not bEndPosition Then bEndPosition = CBool(IIf(Len(tagValue) = 69, False, True))
            If tagValue = EmSt Then
            Else
                myPBNdeal = tagValue
            End If

            '... we need the deal always starting with N hand
            pos5 = 5 - InStr(myHands, Microsoft.VisualBasic.Left(myPBNdeal, 1))
            ' The split needs a ":" and at least three spaces after it. With no ":", pos6 is 0 and
            ' InStr raises an error for start position 0. myData(3) takes everything after the
            ' third space.
            pos6 = InStr(myPBNdeal, ":")
            pos7 = InStr(pos6, myPBNdeal, " ")
            myData(0) = Mid(myPBNdeal, pos6 + 1, pos7 - pos6 - 1)
            pos6 = pos7
            pos7 = InStr(pos6 + 1, myPBNdeal, " ")
            myData(1) = Mid(myPBNdeal, pos6 + 1, pos7 - pos6 - 1)
            pos6 = pos7
            pos7 = InStr(pos6 + 1, myPBNdeal, " ")
            myData(2) = Mid(myPBNdeal, pos6 + 1, pos7 - pos6 - 1)
            myData(3) = Microsoft.VisualBasic.Mid(myPBNdeal, pos7 + 1)
            ' The rotation runs on myPBNdeal even when this deal's tag value was empty, so the
            ' previous deal's string is split and rotated again.
            myPBNdeal = "N:" & myData((0 + pos5) Mod 4) & " " & myData((1 + pos5) Mod 4) & " " & myData((2 + pos5) Mod 4) & " " & myData((3 + pos5) Mod 4)

            nPBNty.PBNdeal = myPBNdeal
            ' The normalised "N:" form is what goes into both nPBNty and the per-deal array.
            mPBNdeal(dnu - 1) = myPBNdeal
        End If

        a0 = "before declarer"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPdecl) > 0 Then
            pos1 = InStr(1, a1, SPdecl)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPdecl)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNdeclarer = tagValue
            End If
            nPBNty.PBNdeclarer = myPBNdeclarer
        End If

        a0 = "before contract"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPcontr) > 0 Then
            pos1 = InStr(1, a1, SPcontr)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPcontr)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNcontract = tagValue
            End If
            nPBNty.PBNcontract = myPBNcontract
        End If

        a0 = "before result"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPresult) > 0 Then
            pos1 = InStr(1, a1, SPresult)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPresult)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNresult = tagValue
            End If
            nPBNty.PBNresult = myPBNresult
        End If

        a0 = "before board number"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPboard) > 0 Then
            pos1 = InStr(1, a1, SPboard)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPboard)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            Debug.WriteLineIf(flagShow, dnu.ToString & " myData: >" & tagValue & "< in fParsePBN board number")
            If tagValue = EmSt Then
            Else
                myPBNboard = tagValue
            End If
            notNumber2 = False
            ' Each character must be a digit with a code from 48 to 57. One other character marks
            ' the board as non-numeric.
            For c = 1 To Len(myPBNboard)
                index = Asc(Microsoft.VisualBasic.Mid(myPBNboard, c, 1))
                If index < 48 Or index > 57 Then notNumber2 = True
            Next c
            Debug.WriteLineIf(flagShow, "has characters: " & notNumber2.ToString)
            If notNumber2 Then
                ' PBNdealNumbers is indexed by dnu, not dnu - 1 as the other per-deal arrays are.
                ' A non-numeric board stores -1, and FirstDupDeal and LastDupDeal are left alone.
                PBNdealNumbers(dnu) = -1
            Else
                PBNdealNumbers(dnu) = CInt(myPBNboard)
                ' The first and last board numbers are recorded only when dnu equals the lower or
                ' upper bound of myPBNoneDeal. Any deal in between updates PBNdealNumbers only.
                If dnu = myPBNoneDeal.GetLowerBound(0) Then FirstDupDeal = CInt(myPBNboard)
                If dnu = myPBNoneDeal.GetUpperBound(0) Then LastDupDeal = CInt(myPBNboard)
            End If
            ' This runs on every call that has a board tag, so a FirstDupDeal still at 0 becomes
            ' 1.
            If FirstDupDeal = 0 Then FirstDupDeal = 1
            nPBNty.PBNboard = myPBNboard
            Debug.WriteLineIf(flagShow, "boardnumber ok")
        End If

        a0 = "before generator"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPgen) > 0 Then
            pos1 = InStr(1, a1, SPgen)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPgen)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNgenerator = tagValue
            End If
            nPBNty.PBNgenerator = myPBNgenerator
        End If

        a0 = "before table open/close"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPtable) > 0 Then
            pos1 = InStr(1, a1, SPtable)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPtable)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNtable = tagValue
            End If
            nPBNty.PBNtable = myPBNtable
        End If

        a0 = "before score"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPscore) > 0 Then
            pos1 = InStr(1, a1, SPscore)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPscore)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNscore = tagValue
            End If
            nPBNty.PBNscore = myPBNscore
        End If

        a0 = "before IMPscore"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPscoreIMP) > 0 Then
            pos1 = InStr(1, a1, SPscoreIMP)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPscoreIMP)
            tagValue = Microsoft.VisualBasic.Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNscoreIMP = tagValue
            End If
            nPBNty.PBNscoreIMP = myPBNscoreIMP
        End If

        a0 = "before MPscore"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPscoreMP) > 0 Then
            pos1 = InStr(1, a1, SPscoreMP)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPscoreMP)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNscoreMP = tagValue
            End If
            nPBNty.PBNscoreMP = myPBNscoreMP
        End If

        a0 = "before auction"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPauction) > 0 Then
            pos1 = InStr(1, a1, SPauction)
            ' The auction text starts 3 characters after the tag's "]", which skips the bracket
            ' and the two characters that follow it. For "]" at 20, the text begins at 23.
            pos5 = 3 + InStr(pos1 + 1, a1, "]")
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "[")
            pos3 = InStr(pos0 + 1, a1, SPnote)
            pos4 = CInt(IIf(pos2 = pos3 And pos2 > 0, pos2, 0))
            ' While the next "[" is also the start of a note tag, the search moves past it. pos4
            ' keeps the position of the last note in that run, or 0 when the first following tag
            ' is not a note.
            Do While pos2 = pos3 And pos2 > 0 ' for acbl pbn files with [note:]
                pos0 = pos2 + 1
                pos2 = InStr(pos0 + 1, a1, "[")
                pos3 = InStr(pos0 + 1, a1, SPnote)
                pos4 = CInt(IIf(pos2 = pos3 And pos2 > 0, pos2, pos4))
            Loop
            If pos4 > 0 Then
                ' With notes present, the text ends just before the first "]" after the last
                ' note's "[", so the note tags stay inside the auction string.
                pos8 = InStr(pos0 + 1, a1, "]")
            Else
                ' Without notes, the end is the earlier of a blank line or a line break followed
                ' by "[".
                pos2 = InStr(pos0 + 1, a1, vbCrLf & vbCrLf)
                pos3 = InStr(pos0 + 1, a1, vbCrLf & "[")
                If pos2 > 0 And pos3 > 0 Then
                    ' pos8 is one less than the match, and Mid stops one before pos8. For a blank
                    ' line at 50 and "[" line at 80, pos8 = 49 and the text runs from pos5 to 48.
                    If pos2 > pos3 Then pos8 = pos3 - 1 Else pos8 = pos2 - 1
                Else
                    ' When only one match exists, the other is 0, so pos2 + pos3 - 1 picks the one
                    ' found. With neither, the text runs to the end of a1.
                    If pos2 > 0 Or pos3 > 0 Then pos8 = pos2 + pos3 - 1 Else pos8 = Len(a1)
                End If
            End If
            myPBNauction = Mid(a1, pos5, pos8 - pos5)
            'end of auction lookup

            nPBNty.PBNauction = myPBNauction

            mPBNauct(dnu - 1) = myPBNauction
        End If

        a0 = "before play"
        Debug.WriteLineIf(flagShow, a0)
        ' Same start offset, note-run handling and end search as the auction block above. The
        ' result is stored per deal in mPBNplay.
        If InStr(1, a1, SPplay) > 0 Then
            pos1 = InStr(1, a1, SPplay)
            pos5 = 3 + InStr(pos1 + 1, a1, "]")
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "[")
            pos3 = InStr(pos0 + 1, a1, SPnote)
            pos4 = CInt(IIf(pos2 = pos3 And pos2 > 0, pos2, 0))
            Do While pos2 = pos3 And pos2 > 0 ' for acbl pbn files with [note:]
                pos0 = pos2 + 1
                pos2 = InStr(pos0 + 1, a1, "[") ' next tag
                pos3 = InStr(pos0 + 1, a1, SPnote) 'next tag
                pos4 = CInt(IIf(pos2 = pos3 And pos2 > 0, pos2, pos4))
            Loop
            If pos4 > 0 Then
                pos8 = InStr(pos0 + 1, a1, "]")
            Else
                pos2 = InStr(pos0 + 1, a1, vbCrLf & vbCrLf)
                pos3 = InStr(pos0 + 1, a1, vbCrLf & "[")
                If pos2 > 0 And pos3 > 0 Then
                    If pos2 > pos3 Then pos8 = pos3 - 1 Else pos8 = pos2 - 1
                Else
                    If pos2 > 0 Or pos3 > 0 Then pos8 = pos2 + pos3 - 1 Else pos8 = Len(a1)
                End If
            End If
            myPBNplay = Microsoft.VisualBasic.Mid(a1, pos5, pos8 - pos5)
            nPBNty.PBNplay = myPBNplay

            mPBNplay(dnu - 1) = myPBNplay
        End If

        a0 = "deal numnder: " & dnu.ToString & " before scoretable [ScoreTable """
        debugLine = " in fparsepbn "
        ' Collects the three sXchange pairs into a trace line. This is only written when flagShow
        ' is on.
        For i0 = 0 To 1
            For i1 = 0 To 2
                debugLine &= sXchange(i0, i1) & "<-->"
            Next i1
        Next i0

        Debug.WriteLineIf(flagShow, debugLine)
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPscoreTable) > 0 Then

            ' flagDefect True records that a score-table header was found. Without one, the header
            ' is replaced by a marker further down.
            flagDefect = True ' means header OK
            startpos = InStr(1, a1, SPscoreTable)
            endpos = InStr(startpos, a1, "]")
            ' The header keeps everything from the tag start through the first "]", brackets
            ' included. It is stored as is, not cut down to its value.
            myPBNscoreHeader = Microsoft.VisualBasic.Mid(a1, startpos, endpos - startpos + 1)
            nPBNty.PBNscoreHeader = myPBNscoreHeader
            Debug.WriteLineIf(flagShow, "myPBNscoreHeader :" & vbCrLf & myPBNscoreHeader & "<---" & vbCrLf & "=========================")

            pos1 = InStr(1, a1, myPBNscoreHeader)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "[")
            ' When no "[" follows the header, the table runs to the end of a1.
            If pos2 = 0 Then pos2 = Len(a1)   '... end of file
            pos3 = Len(myPBNscoreHeader)
            ' The slice starts one character past the character after "]", and Mid(…, 2) then
            ' drops one more. For a header of length 30 at 100, "]" is at 129, the first Mid
            ' starts at 131, and the table begins at 132.
            tagValue = Mid(a1, pos1 + pos3 + 1, pos2 - pos3 - pos1)
            tagValue = Mid(tagValue, 2)   '... myData is string without header and without further comment

            If tagValue = EmSt Then

            Else

                myPBNscoreTable = tagValue    '....replaces comment and first sign A if any letter

            End If
            Debug.WriteLineIf(flagShow, "myPBNscoredata1 :" & vbCrLf & myPBNscoreTable & "<---" & vbCrLf & "=========================")

            '...    changing the ABC signs to NESW !!!!!

            myPBNscoreTable = myPBNscoreTable.Replace(sXchange(0, 0), sXchange(1, 0))
            ' The three replacements run in order, so text produced by one Replace can be changed
            ' again by a later one. Reordering them can change the result.
            myPBNscoreTable = myPBNscoreTable.Replace(sXchange(0, 1), sXchange(1, 1))
            myPBNscoreTable = myPBNscoreTable.Replace(sXchange(0, 2), sXchange(1, 2))

            Debug.WriteLineIf(flagShow, "myPBNscoredata2 ideal: " & dnu.ToString)

            nPBNty.PBNscoreTable = myPBNscoreTable
            ' mPBNscrT and mPBNscrH hold the converted table and its header for this deal at index
            ' dnu - 1.
            mPBNscrT(dnu - 1) = myPBNscoreTable
            mPBNscrH(dnu - 1) = myPBNscoreHeader


            Debug.WriteLineIf(flagShow, "myPBNscoredata3 :" & vbCrLf & myPBNscoreTable & "<---" & vbCrLf & "=========================")

            If dnu <= 2 Then
                Debug.WriteLineIf(flagShow2, "scoreheader in parsepbn " & vbCrLf & myPBNscoreHeader)
                Debug.WriteLineIf(flagShow2, "scoretable in parsepbn " & dnu.ToString & vbCrLf & mPBNscrT(dnu - 1))
            End If

            If Not bNoScoreTableBoxes Then
                MsgBox("--->" & myPBNscoreHeader & "<----", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "scoreheader info")
                index = MsgBox("--->" & myPBNscoreTable & "<----", myBTN, "scoretable info")
                If index = MsgBoxResult.Abort Then bNoScoreTableBoxes = True
            End If

            Debug.WriteLineIf(flagShow, "end of parse scoretable")
        End If

        a0 = "before total scoretable"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPtotalScoreTableSB) > 0 Then
            ' The total-score header is the tag constant itself, not text read from the deal.
            myPBNtotalScoreHeader = SPtotalScoreTableSB
            nPBNty.PBNtotalScoreHeader = myPBNtotalScoreHeader
            pos1 = InStr(1, a1, SPtotalScoreTableSB)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "[")
            If pos2 = 0 Then pos2 = Len(a1)   '... end of file
            pos3 = Len(SPtotalScoreTableSB)
            ' The slice runs from one past the character after the constant up to three characters
            ' before the next "[". It is then trimmed and its first character dropped. For a
            ' constant of length L at p and "[" at q, the raw slice covers p + L + 1 through q -
            ' 3.
            tagValue = Mid(a1, pos1 + pos3 + 1, pos2 - pos3 - pos1 - 3).Trim
            tagValue = Mid(tagValue, 2)   '... myData is string without header and without further comment
            If tagValue = EmSt Then

            Else

                myPBNtotalScoreTable = tagValue    '....replaces comment and first sign A if any letter

            End If
            nPBNty.PBNtotalScoreTable = myPBNtotalScoreTable
            If Not bNoTotalScoreBoxes Then
                MsgBox("--->" & myPBNtotalScoreHeader & "<----", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "totalscoreheader info")
                index = MsgBox("--->" & Microsoft.VisualBasic.Left(myPBNtotalScoreTable, 200) & vbCrLf & vbCrLf & Microsoft.VisualBasic.Right(myPBNtotalScoreTable, 200) & "<---", myBTN, "totalscoretable info")
                If index = MsgBoxResult.Abort Then bNoTotalScoreBoxes = True
            End If
        End If

        a0 = "before optimum score"
        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPoptScore) > 0 Then
            pos1 = InStr(1, a1, SPoptScore)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPoptScore)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNoptimumScore = tagValue
            End If
            nPBNty.PBNoptimumScore = myPBNoptimumScore
            ' If an optimum result table follows, mPBNopti(dnu - 1) is overwritten below, so this
            ' section must stay before it.
            mPBNopti(dnu - 1) = myPBNoptimumScore
        End If

        a0 = "before optimum result header"

        Debug.WriteLineIf(flagShow, a0)
        If InStr(1, a1, SPoptResultHeader) > 0 Then
            Dim ma As Integer, ja As Integer
            ' The constant is the fallback header. It is replaced only by a non-empty tag value,
            ' while nPBNty.PBNoptimumResultHeader gets tagValue even when that value is empty.
            myPBNoptimumResultHeader = SPoptResultHeader     ' first standard result header line
            Debug.WriteLineIf(flagShow, "SPoptResultHeader: [OptimumResultTable """)
            pos1 = InStr(1, a1, SPoptResultHeader)
            pos0 = pos1
            pos2 = InStr(pos0 + 1, a1, "]")
            pos3 = Len(SPoptResultHeader)
            tagValue = Mid(a1, pos1 + pos3, pos2 - pos3 - 1 - pos1).Trim
            If tagValue = EmSt Then
            Else
                myPBNoptimumResultHeader = tagValue
            End If
            nPBNty.PBNoptimumResultHeader = tagValue
            Debug.WriteLineIf(flagShow, "header myData: " & tagValue)
            ma = pos2
            ja = InStr(ma + 1, a1, "[")
            If ja = 0 Then ja = Len(a1)
            Debug.WriteLineIf(flagShow, "ma: " & ma.ToString & "  ja: " & ja.ToString)
            ' The table starts 3 characters after the header's "]" and runs up to the character
            ' before the next "[", or to the end of a1. It is then trimmed.
            tagValue = Mid(a1, ma + 3, ja - ma - 3).Trim

            myPBNoptimumResultTable = tagValue
            nPBNty.PBNoptimumResultTable = tagValue
            Debug.WriteLineIf(flagShow, "optimum myData:" & vbCrLf & ">" & tagValue & "<")
            ' This replaces any optimum score stored above for the same deal.
            mPBNopti(dnu - 1) = tagValue
        End If

        ' This block runs after both optimum sections whether or not either tag was present, so it
        ' can show values left from an earlier deal.
        If Not bNoOptimumBoxes Then
            MsgBox(myPBNoptimumScore, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "myPBNoptimumScore info")
            MsgBox(myPBNoptimumResultHeader, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "myPBNoptimumResultHeader info")
            index = MsgBox(myPBNoptimumResultTable, myBTN, "myPBNoptimumResultTable info")
            If index = MsgBoxResult.Abort Then bNoOptimumBoxes = True
        End If

        If Not flagDefect Then

            ' myPBNscoreHeader is shared across calls, so without this marker a deal lacking a
            ' score table would keep the previous deal's header.
            myPBNscoreHeader = "###""]"


        End If

        a0 = "before set PBNclsdata " & nPBNty.PBNdeal
        Debug.WriteLineIf(flagShow, a0)
        ' Called last, after every nPBNty field for this deal has been set above.
        veltazoMain.bOK = mySetPBNclsData(3)
        a0 = "after set PBNclsdata "

        Debug.WriteLineIf(flagShow, a0)
        flagShow = False
        ' True is returned on every normal pass, whether or not any tag was found. The result of
        ' mySetPBNclsData goes to veltazoMain.bOK and does not change this value.
        fParsePBN = True
        Exit Function

L0:

        If Not bParseErrorShown Then
            ' a0 holds the label of the last section started and a1 the full deal text, so the
            ' message shows where the parse stopped.
            MsgBox("error in function fParsePBN" & vbCrLf & "error place: " & a0 & vbCrLf & "deal number: " & CStr(dnu) & vbCrLf & a1, MsgBoxStyle.Critical, "This error message is shown only once, informs VELTAZO ")
            bParseErrorShown = True
        End If
        Exit Function

    End Function

#End Region


End Module
