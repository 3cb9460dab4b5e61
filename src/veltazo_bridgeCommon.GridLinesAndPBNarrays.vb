' Lays out the grid lines that frame the deals on a printed page, and prepares the per-deal PBN
' arrays and score table used when printing. fEndPointsLandscape and fEndPointsPortrait read the
' page's first and last deal numbers and the per-page count from usedPrintData. Starting from the
' margins mLeftM and mUpperM, they write the grid-line end points into the shared arrays xLE, xRI,
' yHI and yLO, and set iCopyRightPlace. fResetRedimPBNarrays sizes and blanks the mPBN arrays to
' mXDeX entries, which fToResultArray needs before it cleans each score line and hands it to
' fParseScores. fMakeNewPBNCollections and fDestroyPBNcollections create and release the shared
' nPBNco and nPBNcls instances.
#Const DEBUG = True
Partial Public Module veltazo_bridgeCommon

    ''' <summary>
    ''' Computes, for landscape page iPindex, where each grid line stops: xRI(i) is the right end of
    ''' horizontal line i and yLO(i) the lower end of vertical line i, with y decreasing down the
    ''' page. Results go only to the shared arrays and iCopyRightPlace; the function value itself is
    ''' not assigned.
    ''' </summary>
    Public Function fEndPointsLandscape(ByRef iPindex As Integer) As Integer

        Dim i, ii As Integer
        Dim myRoutine As String
        myRoutine = veltazo_error.myRoutine
        Dim iMaxPerPage, iPageFinal, iPageMiddle, iPageEnd, iPageCurrent, iSecondCurrent As Integer
        Dim iXMAX, iYMAX, iYmiddle, iYfinal, iYend, iXmiddle, iXfinal As Integer
        veltazo_error.myRoutine = "makeEndPointsLandscape"
        ' With no local handler, any runtime error here goes straight back to the caller.
        On Error GoTo 0

        ii = iPindex + 1
        iSecondCurrent = veltaZo_BOScommand.iLastDealOnPage(ii) - veltaZo_BOScommand.iFirstDealOnPage(ii) + 1
        iMaxPerPage = usedPrintData.maxPerA4
        ' Number of deals on this page, e.g. first deal 7 and last deal 12 gives 6; this is the
        ' count the grid arithmetic below uses.
        iSecondCurrent = veltaZo_BOScommand.iLastDealOnPage(iPindex) - veltaZo_BOScommand.iFirstDealOnPage(iPindex) + 1

        ' Every line starts collapsed onto the top-left margin point. yHI and yLO are walked with
        ' the bound of xRI, so all four arrays must be at least that long.
        For i = 0 To UBound(xRI)
            xLE(i) = mLeftM
            xRI(i) = xLE(i)
            yHI(i) = mUpperM
            yLO(i) = yHI(i)
        Next
        If iMaxPerPage = 1 Then
            bOK = fResetMargins()
            MsgBox("One deal per page is only allowed in portrait format")
            For i = 1 To 2
                xRI(i) = mLeftM + usedPrintData.SizeX
                yLO(i) = mUpperM - usedPrintData.SizeY
            Next
            iCopyRightPlace = 1
            ' As in portrait, there is no grid pair, so the grid arithmetic below is skipped.
            veltazo_error.myRoutine = "successfully out of " & veltazo_error.myRoutine
            Exit Function
        ElseIf iMaxPerPage = 4 Then
            iXMAX = 3 : iYMAX = 3
        ElseIf iMaxPerPage = 6 Then
            iXMAX = 4 : iYMAX = 3
        ElseIf iMaxPerPage = 9 Then
            iXMAX = 4 : iYMAX = 4
        ElseIf iMaxPerPage = 12 Then
            iXMAX = 5 : iYMAX = 4
        ElseIf iMaxPerPage = 15 Then
            iXMAX = 6 : iYMAX = 4
        ElseIf iMaxPerPage = 16 Then
            iXMAX = 5 : iYMAX = 5
        ElseIf iMaxPerPage = 18 Then
            iXMAX = 7 : iYMAX = 4
        ElseIf iMaxPerPage = 20 Then
            iXMAX = 6 : iYMAX = 5
        ElseIf iMaxPerPage = 24 Then
            iXMAX = 7 : iYMAX = 5
        End If

        ' iYfinal is the number of horizontal lines the filled rows need, and iXmiddle the number
        ' of deals in the last row. Example: 6 per page (iXMAX 4) with 5 deals gives iYfinal =
        ' 4\3+2 = 3 and iXmiddle = 1 + 4 Mod 3 = 2. iYmiddle only feeds the trace text.
        iYmiddle = (iSecondCurrent - 1) \ (iYMAX - 1) + 1
        iYfinal = (iSecondCurrent - 1) \ (iXMAX - 1) + 2
        iXmiddle = 1 + (iSecondCurrent - 1) Mod (iXMAX - 1)
        veltazo_error.myRoutine = "makeendpointslandscape 2" & vbCrLf
        ' The grid values are appended to the error breadcrumb so a failure report shows them.
        myRoutine = "isheetmax= " & iMaxPerPage & vbCrLf &
                    "Ymiddle=" & iYmiddle & " Yfinal=" & iYfinal & " Yend=" & iYMAX & vbCrLf & "Xmiddle=" &
                    iXmiddle & " Xfinal=" & iXMAX & "iCurrentOnSheet= " & iSecondCurrent
        If iMaxPerPage = iSecondCurrent Then '//!!!!!!only for testing till sheet max is full difnt follows thereafter
        End If
        veltazo_error.myRoutine += myRoutine
        iCopyRightPlace = iYfinal - 1
        ' When the last row is full, every horizontal line spans all columns. Otherwise the bottom
        ' line spans only that row's deals: in the 5-deal example xRI(1) and xRI(2) reach three
        ' columns and xRI(3) two.
        If (iXmiddle + 1) = iXMAX Then
            For i = 1 To iYfinal
                xRI(i) = mLeftM + (iXMAX - 1) * usedPrintData.SizeX
            Next
        Else
            xRI(1) = mLeftM + (iXMAX - 1) * usedPrintData.SizeX
            For i = 2 To iYfinal - 1
                xRI(i) = mLeftM + (iXMAX - 1) * usedPrintData.SizeX
            Next
            xRI(iYfinal) = mLeftM + iXmiddle * usedPrintData.SizeX
        End If

        ' The leftmost iXmiddle+1 vertical lines run down every filled row and the rest stop one
        ' row higher. In the 5-deal example yLO(1..3) = mUpperM-2*SizeY and yLO(4) =
        ' mUpperM-SizeY.
        If (iXmiddle + 1) = iXMAX Then
            For i = 1 To iXMAX
                yLO(i) = mUpperM - (iYfinal - 1) * usedPrintData.SizeY
            Next
        Else
            For i = 1 To (iXmiddle + 1)
                yLO(i) = mUpperM - (iYfinal - 1) * usedPrintData.SizeY
            Next
            For i = (iXmiddle + 2) To iXMAX
                yLO(i) = mUpperM - (iYfinal - 2) * usedPrintData.SizeY
            Next
        End If
        ' The prefix marks a normal exit in the breadcrumb.
        veltazo_error.myRoutine = "successfully out of " & veltazo_error.myRoutine
    End Function

    ''' <summary>
    ''' Portrait counterpart using the same arithmetic with the portrait grid table; the one-deal
    ''' case is handled inline rather than by an early exit.
    ''' </summary>
    Public Function fEndPointsPortrait(ByRef iPindex As Integer) As Integer
        On Error GoTo 0

        Dim i, ii As Integer
        Dim myRoutine As String
        myRoutine = veltazo_error.myRoutine
        Dim iMaxPerPage, iPageFinal, iPageMiddle, iPageEnd, iPageCurrent, iSecondCurrent As Integer
        Dim iXMAX, iYMAX, iYmiddle, iYfinal, iYend, iXmiddle, iXfinal As Integer

        veltazo_error.myRoutine = "makeEndPointsPortrait"

        ii = iPindex + 1

        iMaxPerPage = usedPrintData.maxPerA4
        iSecondCurrent = veltaZo_BOScommand.iLastDealOnPage(iPindex) - veltaZo_BOScommand.iFirstDealOnPage(iPindex) + 1


        For i = 0 To UBound(xRI)
            xLE(i) = mLeftM
            xRI(i) = xLE(i)
            yHI(i) = mUpperM
            yLO(i) = yHI(i)
        Next
        If iMaxPerPage = 1 Then
            For i = 1 To 2
                xRI(i) = mLeftM + usedPrintData.SizeX
                yLO(i) = mUpperM - usedPrintData.SizeY
            Next
            iCopyRightPlace = 1
        ElseIf iMaxPerPage = 2 Then
            ' Same meaning as the landscape table, e.g. 8 per page gives 3 by 5: two columns in
            ' four rows.
            iXMAX = 2 : iYMAX = 3
        ElseIf iMaxPerPage = 4 Then
            iXMAX = 3 : iYMAX = 3
        ElseIf iMaxPerPage = 6 Then
            iXMAX = 3 : iYMAX = 4
        ElseIf iMaxPerPage = 8 Then
            iXMAX = 3 : iYMAX = 5
        ElseIf iMaxPerPage = 15 Then
            iXMAX = 4 : iYMAX = 6
        ElseIf iMaxPerPage = 18 Then
            iXMAX = 4 : iYMAX = 7
        ElseIf iMaxPerPage = 24 Then
            iXMAX = 5 : iYMAX = 7
        ElseIf iMaxPerPage = 28 Then
            iXMAX = 5 : iYMAX = 8
        ElseIf iMaxPerPage = 32 Then
            iXMAX = 5 : iYMAX = 9
        ElseIf iMaxPerPage = 35 Then
            iXMAX = 6 : iYMAX = 8
        End If

        ' Skipped for one deal because no grid sizes were set. Example: 8 per page with 3 deals
        ' gives iYfinal = 2\2+2 = 3 and iXmiddle = 1 + 2 Mod 2 = 1. So xRI(3) spans one column,
        ' yLO(1) and yLO(2) drop two rows, and yLO(3) drops one.
        If iMaxPerPage <> 1 Then
            iYmiddle = (iSecondCurrent - 1) \ (iYMAX - 1) + 1
            iYfinal = (iSecondCurrent - 1) \ (iXMAX - 1) + 2
            iXmiddle = 1 + (iSecondCurrent - 1) Mod (iXMAX - 1)
            veltazo_error.myRoutine = "makeendpointsportrait 2d" & vbCrLf
            myRoutine = "isheetmax= " & iMaxPerPage & vbCrLf & _
                        "Ymiddle=" & iYmiddle & " Yfinal=" & iYfinal & " Yend=" & iYMAX & vbCrLf & "Xmiddle=" & _
                        iXmiddle & " Xfinal=" & iXMAX & "iCurrentOnSheet= " & iSecondCurrent
            If iMaxPerPage = iSecondCurrent Then    '//!!!!!!only for testing till sheet max is full difnt follows thereafter
            End If
            veltazo_error.myRoutine += myRoutine
            iCopyRightPlace = iYfinal - 1
            If (iXmiddle + 1) = iXMAX Then
                For i = 1 To iYfinal
                    xRI(i) = mLeftM + (iXMAX - 1) * usedPrintData.SizeX
                Next
            Else
                xRI(1) = mLeftM + (iXMAX - 1) * usedPrintData.SizeX
                For i = 2 To iYfinal - 1
                    xRI(i) = mLeftM + (iXMAX - 1) * usedPrintData.SizeX
                Next
                xRI(iYfinal) = mLeftM + iXmiddle * usedPrintData.SizeX
            End If

            If (iXmiddle + 1) = iXMAX Then
                For i = 1 To iXMAX
                    yLO(i) = mUpperM - (iYfinal - 1) * usedPrintData.SizeY
                Next
            Else
                For i = 1 To (iXmiddle + 1)
                    yLO(i) = mUpperM - (iYfinal - 1) * usedPrintData.SizeY
                Next
                For i = (iXmiddle + 2) To iXMAX
                    yLO(i) = mUpperM - (iYfinal - 2) * usedPrintData.SizeY
                Next
            End If
        End If
        veltazo_error.myRoutine = "successfully out of " & veltazo_error.myRoutine
    End Function

    ''' <summary>
    ''' Collapses lines from index 1 upward onto the top-left margin point; index 0 is left as it
    ''' is, and the y arrays use their own bound. Always returns True.
    ''' </summary>
    Private Function fResetMargins() As Boolean
        Dim i As Integer
        For i = 1 To UBound(xRI)
            xRI(i) = mLeftM
            xLE(i) = mLeftM
        Next
        For i = 1 To UBound(yLO)
            yHI(i) = mUpperM
            yLO(i) = mUpperM
        Next
        fResetMargins = True
    End Function

    ''' <summary>
    ''' Drops both shared references, then forces a collection and waits for finalizers so the old
    ''' objects are released before new ones are made. Returns False when it completes.
    ''' </summary>
    Public Function fDestroyPBNcollections() As Boolean
        fDestroyPBNcollections = True
        nPBNcls = Nothing
        nPBNco = Nothing

        System.Diagnostics.Debug.WriteLine("fDestroyPBNcollections before gc.collect")
        System.GC.Collect()
        System.Diagnostics.Debug.WriteLine("fDestroyPBNcollections before gc.WaitForPendingFinalizers")
        System.GC.WaitForPendingFinalizers()
        fDestroyPBNcollections = False
        System.Diagnostics.Debug.WriteLine("out of fdestroycollections")
    End Function


    ''' <summary>
    ''' Creates only the instances that are missing, and an existing one keeps its contents, so call
    ''' fDestroyPBNcollections first to get empty ones. Returns True once both exist, or False if a
    ''' constructor raises and control goes to L0.
    ''' </summary>
    Public Function fMakeNewPBNCollections() As Boolean
        On Error GoTo L0
        'REMARKS: be warned that not existing is not the same as being empty

        fMakeNewPBNCollections = False
        If nPBNco Is Nothing Then
            nPBNco = New PBNco()
        Else
            System.Diagnostics.Debug.WriteLine("collection already exists, should first delete it, may contain data")
        End If
        If nPBNcls Is Nothing Then
            nPBNcls = New PBNcls()
        Else
            System.Diagnostics.Debug.WriteLine("class already exists, should first delete it, may contain data")
        End If
        fMakeNewPBNCollections = True

        System.Diagnostics.Debug.WriteLine("successfully out of fMakeNewPBNCollections")
        Exit Function
L0:
        System.Diagnostics.Debug.WriteLine("error in fMakeNewPBNCollections")
    End Function

    ''' <summary>
    ''' Each value is a distinct power of two, so several can be combined with Or, e.g. missing
    ''' number plus duplicate number is 2 Or 4 = 6; 0 means no error.
    ''' </summary>
    Public Enum PBNerrCodes
        PBN_NOERROR = 0
        PBN_MOREthan99DEALS = 1
        PBN_DEALnumberMISSING = 2
        PBN_DUPLICATEdealNUMBER = 4
        PBN_NOTstartingWITHone = 8
        PBN_dealNUMBERcontainsCHARACTERS = 16
        PBN_dealNUMBERSnotASCENDINGorder = 32
        PBN_SAMEdealMANYtimes = 64
        PBN_CARDSareMISSINGfromDEAL = 128
        PBN_DUPLICATEcardINdeal = 256
        PBN_CARDstringHASwrongLENGTH = 512
        PBN_UNKNOWNcardDESIGNATION = 1024
        PBN_SortSuitedHands = 2048
    End Enum
    ''' <summary>
    ''' Holds one PBN record's tag values. Every field is a string, so numeric tags such as board or
    ''' score must be converted where they are used.
    ''' </summary>
    Public Structure PBNty
        Public PBNkey As String
        Public PBNcount As String
        Public PBNevent As String
        Public PBNsite As String
        Public PBNdate As String
        Public PBNboard As String
        Public PBNwest As String
        Public PBNnorth As String
        Public PBNeast As String
        Public PBNsouth As String
        Public PBNdealer As String
        Public PBNvulnerable As String
        Public PBNgenerator As String
        Public PBNdeal As String
        Public PBNdeclarer As String
        Public PBNcontract As String
        Public PBNresult As String
        Public PBNround As String
        Public PBNroom As String
        Public PBNtable As String
        Public PBNscore As String
        Public PBNscoreMP As String
        Public PBNscoreIMP As String
        Public PBNscoring As String
        Public PBNscoreRubber As String
        Public PBNauction As String
        Public PBNplay As String
        Public PBNscoreHeader As String
        Public PBNscoreTable As String
        Public PBNtotalScoreHeader As String
        Public PBNtotalScoreTable As String
        Public PBNcommentMain As String
        Public PBNoptimumScore As String
        Public PBNoptimumResultHeader As String
        Public PBNoptimumResultTable As String
    End Structure

    ''' <summary>
    ''' Cleans each deal's score-table line and parses it into iResults, one column of 25 rows per
    ''' deal. Relies on mPBNscrT and mPBNscrH holding mXDeX entries, as fResetRedimPBNarrays sets
    ''' up. Returns True at the end, or shows a message and returns False on error.
    ''' </summary>
    Public Function fToResultArray(bAll As Boolean, bdbg As Boolean) As Boolean
        Dim i, iX, iIndex, iEW, iNS, iLen As Integer
        Dim sLine As String
        Dim sBuildResults As String
        Dim n, nIatt As Integer
        Dim bOK As Boolean
        Dim bDebug As Boolean
        bDebug = bdbg
        On Error GoTo L0
        fToResultArray = False
        n = 0
        bOK = False
        ' bIsIMP becomes True if any score line contains a period or comma, and that one flag then
        ' applies to every deal.
        bIsIMP = False
        For iX = 0 To mPBNscrT.GetUpperBound(0)

            sLine = mPBNscrT(iX)
            If InStr(sLine, ".") > 0 Then
                bIsIMP = True
            ElseIf InStr(sLine, ",") > 0 Then
                bIsIMP = True
            End If
            If sLine = "" Then
                ' Only blank lines strictly inside the print range are reported; this scan changes
                ' nothing else.
                If iX > iDealsToPrintBeg And iX < iDealsToPrintEnd Then
                    If bDebug Then _
                    System.Diagnostics.Debug.Print("resultarray was empty, index " & iX.ToString)
                End If
            End If


        Next

        ' Columns 0 to iDealsToPrintEnd-1 are pre-filled with iNotCorrect, so deals that are not
        ' parsed keep that marker. iDealsToPrintEnd must not exceed mXDeX, or the index raises and
        ' control goes to L0.
        ReDim iResults(24, mXDeX - 1)
        For iIndex = 0 To iDealsToPrintEnd - 1
            For iX = 0 To 24
                iResults(iX, iIndex) = iNotCorrect
            Next
        Next
        For iIndex = 0 To mXDeX - 1

            iDealFacit = iIndex
            iX = iDealFacit
            sLine = mPBNscrT(iIndex)
            System.Diagnostics.Debug.WriteLineIf(False,
                "*******************" & vbCrLf & sLine & "<<<<" & vbCrLf & "**********************")
            ' Brackets are removed, then up to two trailing CRLF pairs, e.g. "[x]" & vbCrLf &
            ' vbCrLf becomes "x". The cleaned line is written back so later readers of mPBNscrT
            ' see it.
            sLine = sLine.Replace("[", "") : sLine = sLine.Replace("]", "")

            ' A line shorter than 10 characters counts as having no scores. bOK latches,
            ' so this note is built only once.
            If Len(sLine) < 10 And Not bOK Then
                sBuildResults =
                    "No scores seems to be available" & vbCrLf & "Facit card's backside will not" & vbCrLf &
                    "show any scores."
                If bDebug Then System.Diagnostics.Debug.Print(sBuildResults)
                bOK = True
            End If
            If Right(sLine, 2) = vbCrLf Then
                iLen = Len(sLine)
                sLine = Left(sLine, iLen - 2)
            End If

            If Right(sLine, 2) = vbCrLf Then
                iLen = Len(sLine)
                sLine = Left(sLine, iLen - 2)
            End If
            mPBNscrT(iIndex) = sLine
            ' ArHaI maps each slot to its own deal index.
            ArHaI(iIndex) = iDealFacit
            myPBNscoreHeader = mPBNscrH(iIndex)
            If bDebug Then System.Diagnostics.Debug.Print(
                "before parse scores, deal: " & (1 + iIndex).ToString & vbCrLf & sLine)
            ' This deal's header and cleaned line go to fParseScores. Its result lands in
            ' veltazoMain.bOK and never stops the loop.
            veltazoMain.bOK = fParseScores(myPBNscoreHeader, sLine, iIndex, False)
            If bDebug Then System.Diagnostics.Debug.Print("after parse scores, index: " & iIndex.ToString)
        Next

        bOK = False
        If bDebug Then System.Diagnostics.Debug.Print("fToResultArray successfully to end")
        fToResultArray = True
        Exit Function
L0:
        MsgBox("error in fToResultArray" & vbCrLf & Err.Description, vbCritical, "informs VELTAZO")

    End Function

    ''' <summary>
    ''' Sizes every per-deal PBN string array and bMagicCusedForDeal to mXDeX and blanks them.
    ''' Returns True, or False if a ReDim raises.
    ''' </summary>
    Public Function fResetRedimPBNarrays(iLOdeals As Integer, bdbg As Boolean) As Boolean
        On Error GoTo L0


        fResetRedimPBNarrays = False


        Dim i, j, iLOInumber As Integer
        Dim bDebug As Boolean
        bDebug = bdbg
        If iLOdeals > mXDeX Then
            iLOInumber = 162
        Else
            iLOInumber = (1 + ((iLOdeals - 1) \ 18)) * 18
        End If
        ' The arrays get mXDeX slots whatever iLOdeals is, matching the 0 to mXDeX-1 loop in
        ' fToResultArray.
        iLOInumber = mXDeX
        ' ReDim without Preserve discards the previous contents, and bMagicCusedForDeal entries
        ' start as False.
        ReDim bMagicCusedForDeal(iLOInumber - 1)
        ReDim mPBNauct(iLOInumber - 1) : ReDim mPBNdeal(iLOInumber - 1) : ReDim mPBNplay(iLOInumber - 1)
        ReDim mPBNopti(iLOInumber - 1) : ReDim mPBNmake(iLOInumber - 1) : ReDim mPBNscrT(iLOInumber - 1)
        ReDim mPBNscrH(iLOInumber - 1)
        ' Entries are set to "" rather than left as Nothing so the .Replace calls in
        ' fToResultArray work on every slot.
        For j = 0 To (iLOInumber) - 1
            mPBNauct(j) = ""
            mPBNdeal(j) = ""
            mPBNplay(j) = ""
            mPBNopti(j) = ""
            mPBNmake(j) = ""
            mPBNscrT(j) = ""
            mPBNscrH(j) = ""

        Next
        If bDebug Then
            System.Diagnostics.Debug.Print("out of   fResetRedimPBNarrays, maxindex: " & (iLOInumber).ToString)
        End If
        fResetRedimPBNarrays = True
        Exit Function
L0:
    End Function

End Module
