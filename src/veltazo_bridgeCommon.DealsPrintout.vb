' Writes a PostScript file of bridge deals, laid out as a grid of cells on each page, converts it
' to PDF, and then records each board's dealer, vulnerability and hands as PBN data. Control runs
' in a fixed order: page counts and optional statistics are prepared, the cells-per-sheet setting
' picks the grid, scale and orientation, margins are derived, and each page is written in layers.
' The layers are grid lines, suit symbols, cards, optional honour points and makeable data, logos,
' headings and footer rows, ending with showpage. Nearly all inputs and outputs are module-level
' state, such as mCards, sMakeableData, usedPrintData and the file paths. The text record nTy is
' reused for every write, so each layer resets the fields it depends on.
#Region "Option Statements"

Option Explicit On
Option Strict On

#End Region

Imports System.IO

Partial Public Module veltazo_bridgeCommon


    ''' <summary>
    ''' Returns the PDF conversion result. It stays False if the PostScript file is missing after
    ''' writing or if an error ends the run through the handler. bdbg turns on the Debug trace and
    ''' the msg markers written into the PostScript.
    ''' </summary>
    Public Function fGenerateDealsPrintout(ByVal bALL As Boolean, ByVal bdbg As Boolean) As Boolean
        Dim k As Integer, m As Integer, n As Integer
        Dim i As Integer, iHandNo As Integer, l As Integer
        Dim iIndexC As Integer
        Dim iFArrayIx As Integer
        Dim nX As Integer, nY As Integer, iAindexX As Integer
        Dim iFHandNo As Integer
        Dim bOPTPortraitUser As Boolean
        Dim bVuln As Boolean
        Dim nTy As New TextModel
        Dim mBOk As Boolean
        Dim sImageCode As String = ""
        Dim sHeaderText As String
        Dim sExecStr1 As String, sExecStr2 As String, sExecStr3 As String, sExecStr4 As String, sExecStr5 As String
        Dim sOut As String, ext_dbg_str2 As String, sExtDbgStr1 As String
        Dim sNone As String = ""
        Dim iIndex As Integer
        Dim i1 As Integer
        Dim i0 As Integer
        Dim iCell As Integer
        Dim myShow As Boolean

        ' Errors before the next On Error go to EndErr, which sits at the same spot as ErrHandler,
        ' so both lead to the same message box.
        On Error GoTo EndErr
        ' Prefixes the caller's name to build a call trail for debug output. A plain name replaces
        ' it further down.
        myRoutine = "called from " & myRoutine & "now in fgeneratedealsprintout"
        myShow = bdbg
        Debug.WriteLineIf(myShow, myRoutine)
        ' Stays False unless the run reaches the end, so every early exit reports failure.
        fGenerateDealsPrintout = False
        '
        bOK = fCalculateDealsOnPage("DEALS")
        '
        'read band prepare data for printout in sMakeableData()
        'first test if all data is the same, in practice at least bidding must be both
        '
        On Error GoTo ErrHandler
        sExecStr3 = ""
        ' Builds a debug-only listing of bMakeableDataExists, four entries per text line. Each
        ' pass reads indices i to i + 3, so the array length must be a multiple of four, or the
        ' last pass goes out of range and reaches ErrHandler.
        For i = 0 To bMakeableDataExists.GetUpperBound(0) Step 4
            sExecStr3 = sExecStr3 & i.ToString & " " & bMakeableDataExists(i).ToString & (1 + i).ToString & " " & bMakeableDataExists(1 + i).ToString & (2 + i).ToString & " " & bMakeableDataExists(2 + i).ToString & (3 + i).ToString & " " & bMakeableDataExists(3 + i).ToString & vbCrLf
        Next
        sExecStr2 = "before makeable real begin"
        sExecStr5 = "before makeable start as such"
        Debug.WriteLineIf(myShow, sExecStr5)
        Debug.WriteLineIf(myShow, "sPrintInfoArr(4): " & sPrintInfoArr(4) & "sMyYes:Yes")
        ' When the info option is on, deal statistics and info strings are built for the range
        ' sDealInfoArr(3) to sDealInfoArr(4). CInt raises an error on a non-numeric entry. The
        ' same flag later decides whether the info rows at the page foot are printed.
        If sPrintInfoArr(4) = sMyYes Then
            Debug.WriteLineIf(myShow, "before CountDealInfo from " & sDealInfoArr(3) & " to " & sDealInfoArr(4))
            bOK = CountDealInfo(CInt(sDealInfoArr(3)), CInt(sDealInfoArr(4)), myShow)
            Debug.WriteLineIf(myShow, "after call to countdealinfo" & bOK.ToString)
            bOK = makeInfoStrings(CInt(sDealInfoArr(3)), CInt(sDealInfoArr(4)), myShow)
            Debug.WriteLineIf(myShow, "after call to makeInfoStrings " & bOK.ToString)
        End If
        bDMPinProgram = False
        bDMPinEvent = False
        myRoutine = "fGenerateDealsPrintout"
        On Error GoTo ErrHandler
        sExecStr1 = "before mysetfiles"
        Debug.WriteLineIf(myShow, sExecStr1)
        ' maxPerA4 is copied before fSetFiles and picks the grid below. Paging itself steps by
        ' selPerA4.
        usedPrintData.maxPerA4 = iMaxDealsOnOneA4Paper
        ' Set before fSetFiles. The orientation choices guarded by it below apply only while it is
        ' still True.
        bHandPrintDefault = True
        myOK = fSetFiles()
        ' Maps cells per sheet to columns nX, rows nY and a size-table index iAindexX; for example
        ' 6 gives a 2 by 3 grid at index 4. For 15 and 18 the INI landscape flag picks a separate
        ' size entry as well as the orientation, while 24 uses entry 12 for both. Any unlisted
        ' value leaves nX, nY and iAindexX at 0 and the orientation False, so the scale ratios
        ' become 1 and no cells are drawn.
        If usedPrintData.maxPerA4 = 1 Then
            nX = 1
            nY = 1
            iAindexX = 1
            If bHandPrintDefault Then
                bOPTPortraitUser = True
            End If
        ElseIf usedPrintData.maxPerA4 = 2 Then
            nX = 1
            nY = 2
            iAindexX = 2
            If bHandPrintDefault Then
                bOPTPortraitUser = True
            End If
        ElseIf usedPrintData.maxPerA4 = 4 Then
            nX = 2
            nY = 2
            iAindexX = 3
            If bHandPrintDefault Then
                bOPTPortraitUser = False
            End If
        ElseIf usedPrintData.maxPerA4 = 6 Then
            nX = 2
            nY = 3
            iAindexX = 4
            If bHandPrintDefault Then
                bOPTPortraitUser = Not bLandScapeFromINI
            End If
        ElseIf usedPrintData.maxPerA4 = 8 Then
            nX = 2
            nY = 4
            iAindexX = 5
            If bHandPrintDefault Then
                bOPTPortraitUser = True
            End If
        ElseIf usedPrintData.maxPerA4 = 9 Then
            nX = 3
            nY = 3
            iAindexX = 6
            If bHandPrintDefault Then
                bOPTPortraitUser = False
            End If
        ElseIf usedPrintData.maxPerA4 = 12 Then
            nX = 3
            nY = 4
            iAindexX = 7
            If bHandPrintDefault Then
                bOPTPortraitUser = False
            End If
        ElseIf usedPrintData.maxPerA4 = 15 Then
            nX = 3
            nY = 5
            If Not bLandScapeFromINI Then
                iAindexX = 8
                bOPTPortraitUser = True
            Else
                iAindexX = 16
                bOPTPortraitUser = False
            End If
        ElseIf usedPrintData.maxPerA4 = 16 Then
            nX = 4
            nY = 4
            iAindexX = 9
            If bHandPrintDefault Then
                bOPTPortraitUser = False
            End If
        ElseIf usedPrintData.maxPerA4 = 18 Then
            nX = 3
            nY = 6
            If Not bLandScapeFromINI Then
                iAindexX = 10
                bOPTPortraitUser = True
            Else
                iAindexX = 17
                bOPTPortraitUser = False
            End If
        ElseIf usedPrintData.maxPerA4 = 20 Then
            nX = 4
            nY = 5
            iAindexX = 11
            If bHandPrintDefault Then
                bOPTPortraitUser = False
            End If
        ElseIf usedPrintData.maxPerA4 = 24 Then
            nX = 4
            nY = 6
            If Not bLandScapeFromINI Then
                iAindexX = 12
                bOPTPortraitUser = True
            Else
                iAindexX = 12
                bOPTPortraitUser = False
            End If
        ElseIf usedPrintData.maxPerA4 = 28 Then
            nX = 4
            nY = 7
            iAindexX = 13
            If bHandPrintDefault Then
                bOPTPortraitUser = True
            End If
        ElseIf usedPrintData.maxPerA4 = 32 Then
            nX = 4
            nY = 8
            iAindexX = 14
            If bHandPrintDefault Then
                bOPTPortraitUser = True
            End If
        ElseIf usedPrintData.maxPerA4 = 35 Then
            nX = 5
            nY = 7
            iAindexX = 15
            If bHandPrintDefault Then
                bOPTPortraitUser = True
            End If
        End If
        Debug.WriteLineIf(myShow, "after all data to variables")
        '
        ext_dbg_str2 = "usedPrintData.maxPerA4= " & usedPrintData.maxPerA4 & vbCrLf
        ext_dbg_str2 = ext_dbg_str2 & "usedPrintData.selPerA4= " & usedPrintData.selPerA4 & vbCrLf
        ext_dbg_str2 = ext_dbg_str2 & "idealstoprint= " & iDealsToPrint & vbCrLf
        ext_dbg_str2 = ext_dbg_str2 & "nX= " & nX & vbCrLf
        ext_dbg_str2 = ext_dbg_str2 & "nY= " & nY & vbCrLf
        ext_dbg_str2 = ext_dbg_str2 & "iAindexX= " & iAindexX & vbCrLf
        ext_dbg_str2 = ext_dbg_str2 & "bOPTPortraitUser= " & bOPTPortraitUser & vbCrLf
        ext_dbg_str2 = ext_dbg_str2 & "JPagesUsed= " & jPagesUsed & vbCrLf
        ext_dbg_str2 = ext_dbg_str2 & "iRefToDefaultSize= " & iRefToDefaultSize & vbCrLf
        ' Scale factors are ratios of the chosen cell size to entry 0 of the size tables, so entry
        ' 0 is the reference. A cell 9 wide against a reference 18 wide gives 0.5. The factors go
        ' to stdScale and later set the outline width of the black-and-white symbols.
        dScaleFactorX = dXsizeCM(iAindexX) / dXsizeCM(0)
        dScaleFactorY = dYsizeCM(iAindexX) / dYsizeCM(0)
        myRoutine = "fgeneratedealsprintout"
        bOK = stdScale(dScaleFactorX, dScaleFactorY, False)
        myRoutine = "fgeneratedeaslprintout"
        sExecStr1 = "before makeendpoints"
        Debug.WriteLineIf(myShow, sExecStr1)
        Debug.WriteLineIf(myShow, "init???")

        '
        'in -_conf.txt you give available papper size
        'in best points this research will be changed to :
        'a4hight and a4width
        'now the amount of cols and rows per page in any orientation will be found
        'if portrait
        '
        bPortrait = bOPTPortraitUser
        ' In portrait, mLeftM centres the grid across the page width: width 21 with two cells of 9
        ' gives (21 - 18) / 2 = 1.5. mUpperM is the y of the grid's top edge measured up from the
        ' bottom, one unit of margin plus nY cell heights, so 3 rows of 8 give 25.
        If bOPTPortraitUser Then
            mLeftM = (a4widthportrait - nX * dXsizeCM(iAindexX)) / 2
            mUpperM = 1 + nY * dYsizeCM(iAindexX)
            ' Called with page 0 before the loop, and again for each page inside it.
            myOK = fEndPointsPortrait(0)
            a4hight = a4hightportrait
        Else
            ' Landscape transposes the grid by swapping nX and nY, centres it across the portrait
            ' height and uses a bottom margin of 1.5. VB names are not case sensitive, so a4hight
            ' here is the A4hight used for all text positions.
            veltazoSwap(nX, nY)
            mLeftM = (a4hightportrait - nX * dXsizeCM(iAindexX)) / 2
            mUpperM = (3 / 2) + nY * dYsizeCM(iAindexX)
            myOK = fEndPointsLandscape(0)
            a4hight = a4widthportrait

        End If
        sExtDbgStr1 = ""
        sExtDbgStr1 = sExtDbgStr1 & "A4widthportrait= " & a4widthportrait & vbCrLf
        sExtDbgStr1 = sExtDbgStr1 & "a4hightportrait= " & a4hightportrait & vbCrLf
        sExtDbgStr1 = sExtDbgStr1 & "mLeftM= " & mLeftM & vbCrLf
        sExtDbgStr1 = sExtDbgStr1 & "mUpperM= " & mUpperM & vbCrLf
        sExtDbgStr1 = sExtDbgStr1 & "nX= " & nX & vbCrLf
        sExtDbgStr1 = sExtDbgStr1 & "dXsizeCM(iAindex)= " & dXsizeCM(iAindexX) & vbCrLf
        sExtDbgStr1 = sExtDbgStr1 & "nY= " & nY & vbCrLf
        sExtDbgStr1 = sExtDbgStr1 & "dYsizeCM(iAindex)= " & dYsizeCM(iAindexX) & vbCrLf
        '
        myRoutine = "fgeneratedealsprintout 1"
        Debug.WriteLineIf(myShow, myRoutine)
        ' This is forced on, so a logo is always looked for. If none is found, sImageCode stays
        ' empty and the pages get no image.
        bJPG = True
        If bJPG Then
            bHasJPG = fGetLogoFile(False)
        Else
            bHasJPG = False
        End If
        myRoutine = "fgeneratedealsprintout 2"
        Debug.WriteLineIf(myShow, myRoutine)
        ' The logo's PostScript is read once here and emitted at the top of every page.
        If bHasJPG Then
            bOK = fChangeLogoSize(False)
            sExecStr4 = "after fchangelogosize"
            sImageCode = fReadImageCode(False)
        End If
        '
        sExecStr4 = "after fReadImageCode"
        Debug.WriteLineIf(myShow, "ok to here" & sExecStr2)
        '
        Debug.WriteLineIf(myShow, "leftmargin: " & mLeftM & " upper margin: " & mUpperM)
        Debug.WriteLineIf(myShow, "before real start of ps-code")
        '
        If bDeletePostscript Then
            ' The old PostScript file is removed only when PostScript is not kept. The old PDF is
            ' always removed, so a failed conversion cannot leave a stale PDF at that path.
            If File.Exists(ps_FileDeals) Then Kill(ps_FileDeals)
        End If

        If File.Exists(pdfFileDeals) Then Kill(pdfFileDeals)
        '
        sExecStr4 = "KGBkill(pdfFileDeals)"
        ' FreeFile returns an unused file number. OpenMode.Output creates the file or truncates an
        ' existing one.
        myHdl = FreeFile()
        sExecStr4 = "before Open ps_FileDeals FILE= " & ps_FileDeals
        Debug.WriteLineIf(myShow, sExecStr4)
        FileOpen(myHdl, ps_FileDeals, OpenMode.Output)
        ' The header text carries the generation time from Now.
        sHeaderText = "Deal print program,"
        sHeaderText = sHeaderText & "Programmed by RalneTra,"
        sHeaderText = sHeaderText & Now() & ","
        sHeaderText = sHeaderText & "Possible to use free of charge in public domain"
        'ok first print out header data to notepad file
        '
        myOK = myHeader(myHdl, False, sHeaderText)
        myRoutine = "fGenerateDealsPrintout2"
        Debug.WriteLineIf(myShow, myRoutine)
        '
        Debug.WriteLineIf(myShow, "before loop " & CStr(iDealsToPrint) & "  " & CStr(usedPrintData.selPerA4) & "  " & CStr(iFHandNo))

        ' One pass per page. jPagesUsed, iFirstDealOnPage and iLastDealOnPage are read here but
        ' never assigned in this function, which is why fCalculateDealsOnPage is called at the
        ' start.
        For i1 = 0 To jPagesUsed - 1
            'NewPage within the loop
            bVuln = True
            ' With debugging on, a msg line is written into the PostScript at the start and end of
            ' each page as a marker.
            If myShow Then
                sOut = "(Starting " & i1 & " processing) msg "
                myOK = MyPrintOut(sOut, myHdl)
            End If
            '
            If bOPTPortraitUser Then
                ' Recomputes the grid end points for this page. The xLE, xRI, yHI and yLO arrays
                ' used by the line loops below are read but not assigned here.
                myOK = fEndPointsPortrait(i1)
            Else
                myOK = fEndPointsLandscape(i1)
            End If

            '
            mypageN = i1 + 1
            ' DSC page comment carrying the 1-based page number twice: page index 0 gives %%Page:
            ' 1 1. mypageN also picks the PBN auction and play texts further down.
            sOut = "%%Page: " & mypageN & " " & mypageN
            myOK = MyPrintOut(sOut, myHdl)
            '
            'maybe a picure of the club or organization
            '
            If sImageCode <> "" Then
                myOK = MyPrintOut(sImageCode, myHdl)
            End If

            'ok and now the lines
            '
            '
            myRoutine = "fGenerateDealsPrintout3"
            Debug.WriteLineIf(myShow, myRoutine)
            ' Grid line width. lnP keeps it for both line loops.
            lnP.LW = 0.97
            For i = 1 To UBound(xLE)
                lnP.newPath = True
                lnP.x1 = xLE(i)
                lnP.x2R = xRI(i) - xLE(i)
                lnP.y1 = mUpperM - (i - 1) * usedPrintData.SizeY
                lnP.y2R = 0
                lnP.iHdl = myHdl
                If lnP.x2R <> 0 Then
                    sOut = "newpath " & myLine(lnP) & " stroke"
                    myOK = MyPrintOut(sOut, myHdl)
                End If
                myRoutine = "fGenerateDealsPrintout4"
                Debug.WriteLineIf(myShow, myRoutine)
            Next
            ' Vertical line i sits (i - 1) cell widths right of mLeftM and runs from yHI(i) by
            ' yLO(i) - yHI(i). Zero-length lines are skipped.
            For i = 1 To UBound(yHI)
                lnP.newPath = True
                lnP.x1 = mLeftM + (i - 1) * usedPrintData.SizeX
                lnP.x2R = 0
                lnP.y1 = yHI(i)
                lnP.y2R = yLO(i) - yHI(i)
                If lnP.y2R <> 0 Then
                    sOut = "newpath " & myLine(lnP) & " stroke"
                    myOK = MyPrintOut(sOut, myHdl)
                End If
                myRoutine = "fGenerateDealsPrintout5"
                Debug.WriteLineIf(myShow, myRoutine)
            Next

            ' nTy is shared by every later write, so its fields are set here for the symbol layer
            ' and changed again by each following layer.
            nTy.iExpand = 0
            nTy.iEqualLength = 0
            nTy.Type = 3
            nTy.Size = usedPrintData.FontSySz
            nTy.LW = usedPrintData.LW
            nTy.rot = 0
            nTy.center = False
            nTy.iHdl = myHdl
            sExecStr5 = "before symbols"
            Debug.WriteLineIf(myShow, sExecStr5)
            '
            For i = 0 To nX - 1
                For k = 0 To nY - 1
                    iCell = 1 + k * nX + i
                    If iCell <= 1 + iLastDealOnPage(i1) - iFirstDealOnPage(i1) Then
                        iIndexC = iCell - 1 + i1 * usedPrintData.selPerA4
                        '
                        '
                        For l = 0 To 3 '0,1,2,3 giving CDsH
                            ' Slots past iDealsToPrint stay empty even when the grid has room.
                            If iIndexC <= iDealsToPrint Then
                                ' In colour modes, fPrintInColor sets the colour for suit l before
                                ' its symbols. The matching call with -1 after them ends that
                                ' colour.
                                If iBW <> -1 Then
                                    sOut = fPrintInColor(l, iBW)
                                    myOK = MyPrintOut(sOut, myHdl)
                                End If
                                ' The symbol text is a PostScript backslash escape: l 0, 1 and 2
                                ' give 252, 251 and 250, and l 3 gives 247. IIf evaluates both
                                ' branches, which does no harm with constants.
                                nTy.mTxt = "\" & CStr(IIf(l = 3, 247, 252 - l))
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.Indent_2
                                ' Text y counts down from the page top. A4hight - mUpperM is the
                                ' grid's top edge, then come k cell heights, l + 1 row steps and
                                ' the cell margin. Rows 1 to 4 hold the top hand, 5 to 8 the side
                                ' hands and 9 to 12 the bottom hand, one row per suit.
                                nTy.mYY = A4hight - mUpperM + (k * usedPrintData.SizeY + (l + 1) * usedPrintData.RowStep + usedPrintData.Margin)
                                ' In black and white (iBW = -1), suits 1 and 2 are drawn as
                                ' outlines with a width scaled by dScaleFactorY. Every other case
                                ' writes a filled glyph with a near-zero line width.
                                If iBW = -1 And (l = 1 Or l = 2) Then
                                    nTy.LW = 0.02 * dScaleFactorY
                                    myOK = CInt(myWriteOutline(nTy, myHdl))
                                Else
                                    nTy.LW = 0.0001
                                    myOK = myWrite(nTy, False)
                                End If
                                ' The same symbol again at row l + 9 for the bottom hand, still at
                                ' Indent_2.
                                nTy.mYY = A4hight - mUpperM + (k * usedPrintData.SizeY + (l + 9) * usedPrintData.RowStep + usedPrintData.Margin)
                                If iBW = -1 And (l = 1 Or l = 2) Then
                                    nTy.LW = 0.02 * dScaleFactorY
                                    myOK = CInt(myWriteOutline(nTy, myHdl))
                                Else
                                    nTy.LW = 0.0001
                                    myOK = myWrite(nTy, False)
                                End If
                                ' The side hands share rows l + 5, first at Indent_1 and then at
                                ' Indent_3.
                                nTy.mYY = A4hight - mUpperM + (k * usedPrintData.SizeY + (l + 5) * usedPrintData.RowStep + usedPrintData.Margin)
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.Indent_1
                                If iBW = -1 And (l = 1 Or l = 2) Then
                                    nTy.LW = 0.02 * dScaleFactorY
                                    myOK = CInt(myWriteOutline(nTy, myHdl))
                                Else
                                    nTy.LW = 0.0001
                                    myOK = myWrite(nTy, False)
                                End If
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.Indent_3
                                If iBW = -1 And (l = 1 Or l = 2) Then
                                    nTy.LW = 0.02 * dScaleFactorY
                                    myOK = CInt(myWriteOutline(nTy, myHdl))
                                Else
                                    nTy.LW = 0.0001
                                    myOK = myWrite(nTy, False)
                                End If
                                ' Restores the line width so the later text layers do not inherit
                                ' the outline width.
                                nTy.LW = 0.0001
                                If iBW <> -1 Then
                                    sOut = fPrintInColor(-1, iBW)
                                    myOK = MyPrintOut(sOut, myHdl)
                                End If
                            End If
                        Next
                    End If
                Next
            Next

            'OK NEXT TEXT FORM COMES CARDS
            sExecStr5 = "before cardsprint"
            Debug.WriteLineIf(myShow, sExecStr5)


            myRoutine = "fGenerateDealsPrintout6"
            ' Card layer: plain text type at the text size, bold when bBLDdeal is set.
            nTy.Type = 2
            nTy.Size = usedPrintData.FontTxSz
            nTy.rot = 0
            nTy.center = False
            nTy.bolD = bBLDdeal
            Debug.WriteLineIf(myShow, "iFirstdealOnPage(jPageIndex): " & CStr(iFirstDealOnPage(i1)) & "  iLastDealOnPage(jPageIndex): " & CStr(iLastDealOnPage(i1)))
            Debug.WriteLineIf(myShow, "cardsindex0: " & mCards.GetUpperBound(0).ToString)
            Debug.WriteLineIf(myShow, "cardsindex1: " & mCards.GetUpperBound(1).ToString)
            Debug.WriteLineIf(myShow, "cardsindex2: " & mCards.GetUpperBound(2).ToString)
            For k = 0 To nY - 1
                For i = 0 To nX - 1
                    iFArrayIx = k * nX + i + 1
                    ' Same row-major cell test and slot formula as the symbol layer. The two must
                    ' match so the cards land beside their symbols.
                    If iFArrayIx <= 1 + iLastDealOnPage(i1) - iFirstDealOnPage(i1) Then
                        iIndexC = iFArrayIx - 1 + i1 * usedPrintData.selPerA4
                        '
                        For l = 0 To 3 ' CDsH
                            If iIndexC <= iDealsToPrint Then

                                ' & binds looser than +, so the deal number is added first: slot 8
                                ' with iDealsToPrintBeg 1 prints # 9. The number is rewritten at
                                ' the same spot for each of the four suits.
                                nTy.mTxt = "# " & iIndexC + iDealsToPrintBeg
                                Debug.WriteLineIf(myShow, "deal number to print: " & nTy.mTxt)
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.Indent_1
                                nTy.mYY = A4hight - mUpperM + (k * usedPrintData.SizeY + usedPrintData.RowStep + usedPrintData.Margin)
                                myOK = myWrite(nTy, False)
                                Debug.WriteLineIf(myShow, "after deal : " & k.ToString & " " & i.ToString & "  " & l.ToString)
                                Debug.WriteLineIf(myShow, "index to mcards : " & (iIndexC + iDealsToPrintBeg - 1).ToString)
                                ' mCards is indexed by suit, hand and deal number minus 1, so the
                                ' deal printed as # 9 reads entry 8. Hand 0 goes at the top
                                ' (Indent_2), hand 1 at the right (Indent_3), hand 2 at the bottom
                                ' (Indent_2) and hand 3 at the left (Indent_1), each shifted
                                ' StSyToTx past its symbol.
                                nTy.mTxt = mCards(l, 0, iIndexC + iDealsToPrintBeg - 1)
                                Debug.WriteLineIf(myShow, "cards : " & nTy.mTxt)
                                ' An empty or blank suit is shown as a dash.
                                If nTy.mTxt.Trim = "" Then nTy.mTxt = "-"
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.Indent_2 + usedPrintData.StSyToTx
                                nTy.mYY = A4hight - mUpperM + (k * usedPrintData.SizeY + (l + 1) * usedPrintData.RowStep + usedPrintData.Margin)
                                myOK = myWrite(nTy, False)
                                nTy.mTxt = mCards(l, 1, iIndexC + iDealsToPrintBeg - 1)
                                If nTy.mTxt.Trim = "" Then nTy.mTxt = "-"
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.Indent_3 + usedPrintData.StSyToTx
                                nTy.mYY = A4hight - mUpperM + (k * usedPrintData.SizeY + (5 + l) * usedPrintData.RowStep + usedPrintData.Margin)
                                myOK = myWrite(nTy, False)
                                nTy.mTxt = mCards(l, 2, iIndexC + iDealsToPrintBeg - 1)
                                If nTy.mTxt.Trim = "" Then nTy.mTxt = "-"
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.Indent_2 + usedPrintData.StSyToTx
                                nTy.mYY = A4hight - mUpperM + (k * usedPrintData.SizeY + (9 + l) * usedPrintData.RowStep + usedPrintData.Margin)
                                myOK = myWrite(nTy, False)
                                nTy.mTxt = mCards(l, 3, iIndexC + iDealsToPrintBeg - 1)
                                If nTy.mTxt.Trim = "" Then nTy.mTxt = "-"
                                nTy.mYY = A4hight - mUpperM + (k * usedPrintData.SizeY + (5 + l) * usedPrintData.RowStep + usedPrintData.Margin)
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.Indent_1 + usedPrintData.StSyToTx
                                myOK = myWrite(nTy, False)
                                ' Dealer and vulnerability for the deal number, printed as
                                ' dealer/vulnerability on row 2 at the cell's left.
                                nTy.mTxt = dealNo2Dealer(iIndexC + iDealsToPrintBeg) & "/" & dealNo2Vuln(iIndexC + iDealsToPrintBeg)
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.Indent_1
                                nTy.mYY = A4hight - mUpperM + (k * usedPrintData.SizeY + 2 * usedPrintData.RowStep + usedPrintData.Margin)
                                myOK = myWrite(nTy, False)
                                '
                            End If
                        Next
                    End If
                Next
            Next

            nTy.bolD = False
            sExecStr5 = "before honor points"
            myRoutine = "fGenerateDealsPrintout7"
            Debug.WriteLineIf(myShow, myRoutine)
            mBOk = False
            ' Honour points are printed only when sPrintInfoArr(2) holds the yes value.
            If sPrintInfoArr(2) = sMyYes Then
                mBOk = True
            End If
            If mBOk Then
                nTy.Type = 2
                nTy.Size = usedPrintData.FontTxSz
                nTy.rot = 0
                ' Text is centred. mHpoint is indexed by hand, then deal number minus 1. Hands 0
                ' and 2 share the HpointNSx column at their own heights, and hands 1 and 3 share
                ' the HpointEWy row.
                nTy.center = True
                nTy.bolD = False
                For k = 0 To nY - 1
                    For i = 0 To nX - 1
                        iCell = 1 + k * nX + i
                        If iCell <= 1 + iLastDealOnPage(i1) - iFirstDealOnPage(i1) Then
                            '
                            '
                            iIndexC = iCell - 1 + i1 * usedPrintData.selPerA4
                            '
                            '
                            For l = 0 To 3 '0,1,2,3 giving CDsH

                                If iIndexC <= iDealsToPrint Then
                                    nTy.mTxt = CStr(mHpoint(0, iIndexC + iDealsToPrintBeg - 1))
                                    nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.HpointNSx
                                    nTy.mYY = A4hight - mUpperM + k * usedPrintData.SizeY + usedPrintData.HpointNy
                                    myOK = myWrite(nTy, False)
                                    nTy.mTxt = CStr(mHpoint(1, iIndexC + iDealsToPrintBeg - 1))
                                    nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.HpointEx
                                    nTy.mYY = A4hight - mUpperM + k * usedPrintData.SizeY + usedPrintData.HpointEWy
                                    myOK = myWrite(nTy, False)
                                    nTy.mTxt = CStr(mHpoint(2, iIndexC + iDealsToPrintBeg - 1))
                                    nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.HpointNSx
                                    nTy.mYY = A4hight - mUpperM + k * usedPrintData.SizeY + usedPrintData.HpointSy
                                    myOK = myWrite(nTy, False)
                                    nTy.mTxt = CStr(mHpoint(3, iIndexC + iDealsToPrintBeg - 1))
                                    nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.HpointWx
                                    nTy.mYY = A4hight - mUpperM + k * usedPrintData.SizeY + usedPrintData.HpointEWy
                                    myOK = myWrite(nTy, False)
                                End If
                            Next
                        End If
                    Next
                Next
            End If
            sExecStr5 = "before makeable test"
            sExecStr3 = "before makeable sprintinfoarr "
            Debug.WriteLineIf(myShow, sExecStr3 & sPrintInfoArr(3) & "  " & bMakeable.ToString)
            ' Makeable data needs both bMakeable and the option in sPrintInfoArr(3). A cell is
            ' filled only if bMakeableDataExists is set for its deal.
            If bMakeable And sPrintInfoArr(3) = sMyYes Then
                myRoutine = "fGenerateDealsPrintout7mRowIndex"
                sExecStr5 = "after first if makeable"
                nTy.Type = 2
                ' Three quarters of the card text size.
                nTy.Size = usedPrintData.FontTxSz * 3 / 4
                nTy.rot = 0
                nTy.center = True
                For k = 0 To nY - 1
                    For i = 0 To nX - 1
                        iCell = 1 + k * nX + i
                        If iCell <= 1 + iLastDealOnPage(i1) - iFirstDealOnPage(i1) Then
                            '
                            '
                            iIndexC = iCell - 1 + i1 * usedPrintData.selPerA4
                            '
                            '
                            sExecStr5 = "before test makeabledataexists"
                            ' bMakeableDataExists, sMakeableData, sOptimum and the iAmaxSC arrays
                            ' are indexed by deal number minus 1, the same as mCards.
                            If iIndexC <= iDealsToPrint And bMakeableDataExists(iIndexC - 1 + iDealsToPrintBeg) Then
                                '** bmakeabledataexists means that the band gave some data to crunch
                                sExecStr5 = "after test makeabledataexists"
                                nTy.center = True
                                ' Top block: rows l = 0 to 5 spaced 3/5 of a row step apart, and
                                ' columns m = 0 to 2 at MpointXbeg plus the step offsets. / is
                                ' floating division in VB, so the row factor (l - 1) * 0.6 + 1
                                ' gives 0.4 for l 0, 1 for l 1 and 3.4 for l 5. Empty entries are
                                ' not written.
                                For l = 0 To 5
                                    For m = 0 To 2
                                        n = m

                                        nTy.mTxt = sMakeableData(l, m, iIndexC - 1 + iDealsToPrintBeg)
                                        nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.MpointXbeg
                                        If n = 1 Then
                                            nTy.mXX = nTy.mXX + usedPrintData.MpointXstep1
                                        ElseIf n = 2 Then
                                            nTy.mXX = nTy.mXX + usedPrintData.MpointXstep1 + usedPrintData.MpointXstep2
                                        End If
                                        nTy.mYY = A4hight - mUpperM + k * usedPrintData.SizeY + ((l - 1) * 3 / 5 + 1) * usedPrintData.RowStep + usedPrintData.Margin - usedPrintData.MpointYoffs
                                        If nTy.mTxt <> "" Then
                                            myOK = myWrite(nTy, False)
                                        End If
                                    Next
                                Next
                                '
                                'add c of a-b-c for north and south players(l=a with value 1 to 5)
                                '
                                For l = 0 To 5
                                    ' The bottom block uses the same rows shifted down by 8
                                    ' (factor + 9 instead of + 1). It takes m 0, 3 and 4 and
                                    ' places them in columns 0, 1 and 2 through n = m - 2 for 3
                                    ' and 4.
                                    For m = 0 To 4
                                        If m = 0 Or m = 3 Or m = 4 Then
                                            If m = 3 Or m = 4 Then
                                                n = m - 2
                                            Else
                                                n = m
                                            End If
                                            nTy.mTxt = sMakeableData(l, m, iIndexC - 1 + iDealsToPrintBeg)
                                            nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.MpointXbeg
                                            If n = 1 Then
                                                nTy.mXX = nTy.mXX + usedPrintData.MpointXstep1
                                            ElseIf n = 2 Then
                                                nTy.mXX = nTy.mXX + usedPrintData.MpointXstep1 + usedPrintData.MpointXstep2
                                            End If
                                            nTy.mYY = A4hight - mUpperM + k * usedPrintData.SizeY + ((l - 1) * 3 / 5 + 9) * usedPrintData.RowStep + usedPrintData.Margin - usedPrintData.MpointYoffs
                                            If nTy.mTxt <> "" Then
                                                myOK = myWrite(nTy, False)
                                            End If
                                        End If
                                    Next
                                Next

                                'add optimal results /suit à la bridge plan
                                For l = 4 To 5
                                    ' The optimum sits at OpointXcent: the label on row factor 4 *
                                    ' 0.6 + 1 = 3.4 and the value on 5 * 0.6 + 1 = 4. Both are
                                    ' written only when sOptimum is neither sNotCalculated nor ?.
                                    nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.OpointXcent
                                    nTy.mYY = A4hight - mUpperM + k * usedPrintData.SizeY + ((l * 3 / 5) + 1) * usedPrintData.RowStep + usedPrintData.Margin - usedPrintData.MpointYoffs
                                    sExecStr3 = sOptimum(iIndexC - 1 + iDealsToPrintBeg).Trim
                                    If sExecStr3 <> sNotCalculated Then
                                        If sExecStr3 <> "?" Then

                                            If l = 4 Then
                                                nTy.mTxt = "Opt. res." 'optimum result"
                                            Else
                                                nTy.mTxt = sExecStr3 'optimal points as suit
                                            End If
                                            If nTy.mTxt <> "" Then myOK = myWrite(nTy, False)
                                        End If
                                    End If
                                Next
                                '
                                ' add a number of complete makeable tricks for NS and EW
                                '
                                l = 6
                                ' The l = 6 row, factor 4 at the top and 12 at the bottom, holds
                                ' the NS and EW totals right-aligned at the third column. A ?
                                ' optimum forces 0, and 0 is never printed.
                                nTy.center = False
                                nTy.mXX = mLeftM + i * usedPrintData.SizeX + usedPrintData.MpointXbeg
                                nTy.mXX = nTy.mXX + usedPrintData.MpointXstep1 + usedPrintData.MpointXstep2
                                nTy.mYY = A4hight - mUpperM + k * usedPrintData.SizeY + ((l - 1) * 3 / 5 + 1) * usedPrintData.RowStep + usedPrintData.Margin - usedPrintData.MpointYoffs
                                If sOptimum(iIndexC - 1 + iDealsToPrintBeg).Trim = "?" Then
                                    nTy.mTxt = "0"
                                Else
                                    nTy.mTxt = CStr(iAmaxSCns(iIndexC - 1 + iDealsToPrintBeg)).Trim
                                End If
                                If nTy.mTxt <> "0" Then
                                    myOK = myWriteR(nTy, 0) 'to right
                                End If
                                nTy.mYY = A4hight - mUpperM + k * usedPrintData.SizeY + ((l - 1) * 3 / 5 + 9) * usedPrintData.RowStep + usedPrintData.Margin - usedPrintData.MpointYoffs
                                If sOptimum(iIndexC - 1 + iDealsToPrintBeg).Trim = "?" Then
                                    nTy.mTxt = "0"
                                Else
                                    nTy.mTxt = CStr(iAmaxSCew(iIndexC - 1 + iDealsToPrintBeg)).Trim
                                End If
                                If nTy.mTxt <> "0" Then
                                    myOK = myWriteR(nTy, 0) 'to right
                                End If
                            End If
                        End If
                    Next
                Next
            End If
            sExecStr5 = "before kgbtrianglelogo"
            myRoutine = "fGenerateDealsPrintout8"
            Debug.WriteLineIf(myShow, myRoutine & "    " & sExecStr5)

            ' Small logo per filled cell. Its y counts up from the bottom as mUpperM minus the
            ' cell offset past 12 row steps, and its x is 0.14 right of the cell's left edge.
            nTy.Type = 2
            'seven pairs of glasses or line data
            nTy.Size = 0.1
            nTy.rot = 0
            nTy.center = False
            For k = 0 To nY - 1
                For i = 0 To nX - 1
                    iCell = 1 + k * nX + i
                    If iCell <= 1 + iLastDealOnPage(i1) - iFirstDealOnPage(i1) Then
                        '
                        '
                        iIndexC = iCell - 1 + i1 * usedPrintData.selPerA4
                        '
                        '
                        If iIndexC <= iDealsToPrint Then
                            nTy.mYY = mUpperM - (k * usedPrintData.SizeY + 12 * usedPrintData.RowStep + usedPrintData.Margin)
                            nTy.mXX = mLeftM + (i + 0) * usedPrintData.SizeX + 0.14
                            myOK = KGBlogoToLineCenter(nTy.mXX, nTy.mYY, 0.16, 0.015, myHdl)
                        End If
                    End If
                Next
            Next
            '
            Debug.WriteLineIf(myShow, "*********** before all headertest ")
            ' Headings are written on every page above the grid. sTxtHeadArr(0) and (2) sit on the
            ' left at mLeftM, and (1) and (3) are right-aligned at xRI(1), the right end of the
            ' grid's top line. Each text passes through cvAsciiToPsNotation before writing.
            nTy.Size = 0.45
            nTy.mXX = mLeftM
            nTy.mYY = 0.8

            nTy.bolD = bBLDheader
            nTy.mTxt = cvAsciiToPsNotation(sTxtHeadArr(0))
            Debug.WriteLineIf(myShow, "arr0: " & nTy.mTxt & "<--->" & sTxtHeadArr(0))
            myOK = myWrite(nTy, False)
            nTy.mXX = xRI(1)
            If bAddEvent Then
                ' The event name comes from Params(5), with its first letter raised to upper case.
                sExecStr5 = sTxtHeadArr(1) & " " & UCase(Left(Params(5), 1)) & Mid(Params(5), 2) 'added name of event
                nTy.mTxt = cvAsciiToPsNotation(sExecStr5)
            Else
                nTy.mTxt = cvAsciiToPsNotation(sTxtHeadArr(1))
            End If
            Debug.WriteLineIf(myShow, "arr1: " & nTy.mTxt & "<--->" & sTxtHeadArr(1))
            myOK = myWriteR(nTy, 0)
            '
            nTy.Size = 0.35
            nTy.mXX = mLeftM
            nTy.mYY = 1.3

            nTy.mTxt = cvAsciiToPsNotation(sTxtHeadArr(2))
            Debug.WriteLineIf(myShow, "arr2: " & nTy.mTxt & "<--->" & sTxtHeadArr(2))
            myOK = myWrite(nTy, False)
            nTy.mXX = xRI(1)

            If bAddDate Then
                ' The date is appended as year-month-day with zero padding: month 7 gives
                ' Right("0" & "7", 2) = 07, and month 12 gives Right("012", 2) = 12.
                sExecStr5 = sTxtHeadArr(3) & " " & Year(Now) & "-" & Right("0" & CStr(Month(Now)), 2) & "-" & Right("0" & CStr(Now.Day), 2)
                nTy.mTxt = cvAsciiToPsNotation(sExecStr5)
            Else
                nTy.mTxt = cvAsciiToPsNotation(sTxtHeadArr(3))
            End If
            Debug.WriteLineIf(myShow, "arr3: " & nTy.mTxt & "<--->" & sTxtHeadArr(3))
            myOK = myWriteR(nTy, 0)
            nTy.bolD = False
            nTy.Size = 0.1
            nTy.center = False
            nTy.rot = 90
            nTy.mTxt = "\343"
            nTy.Type = 3
            nTy.bolD = True
            nTy.mXX = mLeftM - 0.2
            nTy.mYY = A4hight - mUpperM + iCopyRightPlace * usedPrintData.SizeY
            sExecStr1 = "before real textcopyight"
            myOK = myWrite(nTy, False)
            ' The version is shown as major.minor.revision from the application's assembly info.
            sOut = "    RalneTra " & "  " & FileCommon & " Generated by HandPrint version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision
            nTy.mTxt = cvAsciiToPsNotation(sOut)
            nTy.Type = 2
            nTy.bolD = False
            myOK = myWrite(nTy, False)
            sExecStr2 = "before deal & play"
            Debug.WriteLineIf(myShow, sExecStr2)
            If bIsPBNnotDLM Then
                If mPBNauct(mypageN) <> "" Or mPBNplay(mypageN) <> "" Then
                    nTy.mYY = nTy.mYY + 1
                    nTy.rot = 0
                    nTy.Size = mMargin
                    nTy.Type = 4
                    nTy.mXX = mLeftM
                    nTy.iEqualLength = 6
                    nTy.mTxt = cvAsciiToPsNotation(mPBNauct(mypageN))
                    myOK = myWrite(nTy, False)
                    nTy.mXX = mLeftM + 1 / 2 * usedPrintData.SizeX + 2.8
                    nTy.iEqualLength = 4
                    nTy.iExpand = 0
                    nTy.mTxt = cvAsciiToPsNotation(mPBNplay(mypageN))
                    myOK = myWrite(nTy, False)
                End If
            End If
            '
            nTy.iExpand = 0
            nTy.iEqualLength = 0
            sExecStr2 = "after deal & play"
            Debug.WriteLineIf(myShow, sExecStr2)
            nTy.bolD = True
            nTy.Size = 0.32445
            'end of additional data
            'allways cards##################################################################
            nTy.Type = 4
            mBOk = False
            If sPrintInfoArr(4) = sMyYes Then
                mBOk = True
            End If
            ' Info rows at the page foot. a4hightportrait and a4widthportrait here match A4hight
            ' for each orientation, and the second row sits 0.35 or 0.4 lower.
            If mBOk Then
                If bOPTPortraitUser Then
                    nTy.rot = 0
                    nTy.mXX = mLeftM
                    nTy.mYY = a4hightportrait - mUpperM + iCopyRightPlace * usedPrintData.SizeY + 0.35
                    nTy.mTxt = sInfoRowPortrait_1
                    myOK = myWrite(nTy, False)
                    nTy.mYY = nTy.mYY + 0.35
                    nTy.mTxt = sInfoRowPortrait_2
                    myOK = myWrite(nTy, False)
                Else
                    nTy.rot = 0
                    nTy.mXX = mLeftM
                    nTy.mYY = (a4widthportrait - mUpperM) + iCopyRightPlace * usedPrintData.SizeY + 0.35

                    nTy.mTxt = sInfoRowLandscape_1
                    myOK = myWrite(nTy, False)
                    nTy.mYY = nTy.mYY + 0.4
                    nTy.mTxt = sInfoRowLandscape_2
                    myOK = myWrite(nTy, False)
                End If
            End If
            sExecStr2 = "before eject page"
            '
            If myShow Then
                sOut = "(After all page data) msg "
                myOK = MyPrintOut(sOut, myHdl)
            End If
            '
            sOut = "showpage "
            myOK = MyPrintOut(sOut, myHdl)
            '
        Next
        '
        myOK = myFooter(myHdl, False)
        FileClose(myHdl)
        '
        sExecStr2 = "after loop"
        Debug.WriteLineIf(myShow, sExecStr2)
        Debug.WriteLineIf(myShow, "arr0: " & sTxtHeadArr(0))
        Debug.WriteLineIf(myShow, "arr1: " & sTxtHeadArr(1))
        Debug.WriteLineIf(myShow, "arr2: " & sTxtHeadArr(2))
        Debug.WriteLineIf(myShow, "arr3: " & sTxtHeadArr(3))
        Debug.WriteLineIf(myShow, ps_FileDeals & "   " & pdfFileDeals)
        ' If the PostScript file is absent, a message is shown and the function exits with False.
        If Not File.Exists(ps_FileDeals) Then
            MsgBox("No file to convert, name should be" & vbCrLf &
                   ps_FileDeals,
                   MsgBoxStyle.Critical, "Exiting")
            Exit Function
        End If
        Debug.WriteLineIf(myShow, "before real conversion, bPDFconversion: " & True.ToString)
        ' Converts PostScript to the PDF path. The PostScript and logo PostScript files are
        ' removed only on success and only when PostScript is not kept.
        bOK = fRunGS64(ps_FileDeals, pdfFileDeals)
        ' Kept for the result, since bOK is reused below.
        mBOk = bOK
        Debug.WriteLineIf(myShow, "after call to fRunGS64 '" & ps_FileDeals & "' " & bOK.ToString)
        Debug.WriteLineIf(myShow, "after call to fRunGS64 '" & pdfFileDeals & "' ")
        If bOK Then
            If bDeletePostscript Then
                If File.Exists(ps_FileDeals) Then Kill(ps_FileDeals)
                If File.Exists(sLogoFilePS) Then Kill(sLogoFilePS)
            End If
        End If

        ' Writes PBN records for boards 1 to 160, whatever the number of deals printed. Each deal
        ' string starts N: and lists hands 0 to 3, with suits joined by dots and hands by spaces;
        ' Trim drops the final space, so suits AK, Q, empty, J give AK.Q..J. nPBNty is cleared
        ' before the first record and after mySetPBNclsData(0) stores each one.
        myOK = myZeroPBNty()
        For i0 = 0 To 159
            'nPBNty ~nResults nBoXlayOut is output to PBN-file
            nPBNty.PBNdealer = dealNo2Dealer(1 + i0)
            nPBNty.PBNvulnerable = dealNo2Vuln(1 + i0)
            sOut = "N:"
            For iHandNo = 0 To 3
                For iIndex = 0 To 3
                    sOut = sOut & mCards(iIndex, iHandNo, i0)
                    If iIndex <> 3 Then sOut = sOut & "."
                    If iIndex = 3 Then sOut = sOut & " "
                Next
            Next
            nPBNty.PBNdeal = sOut.Trim
            nPBNty.PBNboard = CStr(1 + i0)
            bOK = mySetPBNclsData(0)
            myOK = myZeroPBNty()
        Next
        myFileOut = sNone
        If File.Exists(sNone) Then Kill(sNone)
        ' bPrintOptimum takes the value of bMakeable at the end of a run.
        bPrintOptimum = bMakeable
        myRoutine = "successfully out of fGenerateDealsPrintout"
        Debug.WriteLineIf(myShow, myRoutine)
        ' Returns the conversion result saved in mBOk.
        fGenerateDealsPrintout = mBOk
        Exit Function

ErrHandler:
EndErr:
        ' Shows the error text followed by myErrPr. Abort leaves with the current result, Retry
        ' repeats the failing statement and Ignore resumes after it. Any other answer falls
        ' through to End Function, which returns False unless the result was already set.
        theAns = CInt(MsgBox(Err.Description & myErrPr, vbOKOnly))
        Select Case theAns
            Case vbAbort
                Exit Function
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
    End Function

End Module
