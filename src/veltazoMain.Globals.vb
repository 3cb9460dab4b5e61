Partial Module veltazoMain

    Public Morder As String

    Public bAddDate As Boolean
    Public bAddEvent As Boolean
    Public bBLDdeal As Boolean
    Public bBLDheader As Boolean
    Public bClearCollection As Boolean
    Public bDeletePostscript As Boolean
    Public bDMPinEvent As Boolean
    Public bDMPinProgram As Boolean
    Public bExitprogram As Boolean
    Public bFrontKGBhandPrint As Boolean
    Public bHandPrintDefault As Boolean
    Public bHandPrintUser As Boolean
    Public bIniNotFound As Boolean
    Public bIsBigDeal As Boolean
    Public bIsPBNnotDLM As Boolean
    Public bLandScapeFromINI As Boolean
    Public bLoadedOK As Boolean
    Public bMakeable As Boolean
    Public bMustUsePBN As Boolean
    Public bReadPBNctf As Boolean
    Public bSaveCurtain As Boolean
    Public bSaveFacit As Boolean
    Public bSaveLin As Boolean
    Public bSaveOptimumCheck As Boolean
    Public bSaveOptimumCompare As Boolean
    Public bSaveOptimumList As Boolean
    Public bSaveResultsWeb As Boolean

    Public iBW As Int32
    Public iCopyRightPlace As Int32
    Public iDebug As Int32
    Public iHideAdvice As Int32
    Public iRefToDefaultSize As Int32
    Public jPagesUsed As Int32

    ' indexed by the deal count 1..160
    Public iMaxPerA4(160) As Int32
    Public iUsedPerA4(160) As Int32
    ' indexed by size index, sized in fSetSizes
    Public iMaxDealCountOnA4() As Int32
    Public iPagesNeeded() As Int32
    Public dXsizeCM() As Double
    Public dYsizeCM() As Double
    Public dScaleFactorX As Double
    Public dScaleFactorY As Double

    Public mPI As Double
    Public mPl(3) As String
    ' the A4 page in cm, portrait
    Public mXmaxA4 As Double = A4WidthPortrait
    Public mYmaxA4 As Double = A4HightPortrait

    Public FileRawPBN As String
    Public FileStdPBN As String
    Public PBNdeToDesktop As String
    Public pdfdeToDesktop As String
    Public pdfFileDeals As String
    Public pdfFileDealsX As String
    Public pdfFileFacit As String
    Public ps_FileFacit As String
    Public iniHiddenForStandardUser As String

    ' key names and values of [PrintHeaderTags], [DealNumberTags] and [LayoutTags], from index 1
    Public lpKeyHandRecordHeader() As String
    Public lpDataHandRecordHeader() As String
    Public lpDataHandRecordHeaderPG() As String
    Public lpKeyHandRecordDeals() As String
    Public lpDataHandRecordDeals() As String
    Public lpKeyLayoutRecords() As String
    Public lpDataLayoutRecords() As String
    Public sTxtHeadArr(9) As String

    Public sLandscapeMode As String
    Public sUserSettings As String
    Public sPrintHPpoints As String
    Public sPrintMakeable As String
    Public sPrintStatistics As String
    Public sSuitSymbol As String
    Public sCurtainDoubleSided As String
    Public sMaxPerPage As String
    Public sBoldCardHead As String
    Public sFolderToDesktop As String
    Public sPrintLogo As String
    Public sBOSpath As String

    ''' <summary>
    ''' Sizes and positions in cm of one deal cell; stdPrintData is the 4.5 cm cell, usedPrintData
    ''' the cell in print.
    ''' </summary>
    Public Structure PrintData
        Public FontTxSz As Double
        Public FontSySz As Double
        Public Indent_1 As Double
        Public Indent_2 As Double
        Public Indent_3 As Double
        Public lW As Double
        Public Margin As Double
        Public RowStep As Double
        Public Size As Double
        Public SizeX As Double
        Public SizeY As Double
        Public StSyToTx As Double
        Public HpointNy As Double
        Public HpointEWy As Double
        Public HpointSy As Double
        Public HpointWx As Double
        Public HpointNSx As Double
        Public HpointEx As Double
        Public MpointXbeg As Double
        Public MpointXstep1 As Double
        Public MpointXstep2 As Double
        Public MpointYoffs As Double
        Public OpointXcent As Double
        Public OpointYbeg As Double
        Public maxPerA4 As Int32
        Public selPerA4 As Int32
    End Structure
    Public stdPrintData As PrintData
    Public usedPrintData As PrintData

    ''' <summary>
    ''' The key names of [PrintHeaderTags], [DealNumberTags] and [LayoutTags], from index 1: key n
    ''' is read into sTxtHeadArr, sDealInfoArr or sPrintInfoArr(n - 1). With bNewTables the tables
    ''' are sized anew first.
    ''' </summary>
    Public Function putStringsInArray(ByVal bNewTables As Boolean) As Boolean
        If bNewTables Then
            ' The header and layout readers size their own value tables; the deals reader does not.
            ReDim lpKeyHandRecordHeader(1 + UBound(sTxtHeadArr))
            ReDim lpKeyHandRecordDeals(1 + UBound(sDealInfoArr)), lpDataHandRecordDeals(1 + UBound(sDealInfoArr))
            ReDim lpKeyLayoutRecords(1 + UBound(sPrintInfoArr))
            ' myGetPrivateProfile's buffers, one for each key of the largest section, [LayoutTags]
            ReDim veltazo_iniFiles.lpReturnedstring(1 + UBound(sPrintInfoArr))
        End If
        lpKeyHandRecordHeader(1) = "FirstRowLeft"
        lpKeyHandRecordHeader(2) = "FirstRowRight"
        lpKeyHandRecordHeader(3) = "SecondRowLeft"
        lpKeyHandRecordHeader(4) = "SecondRowRight"
        lpKeyHandRecordHeader(5) = "DataFolder"
        lpKeyHandRecordHeader(6) = "FileName"
        lpKeyHandRecordHeader(7) = "Reserved7"
        lpKeyHandRecordHeader(8) = "Reserved8"
        lpKeyHandRecordHeader(9) = "GhostscriptDLL"
        lpKeyHandRecordHeader(10) = "AddEventDate"

        lpKeyHandRecordDeals(1) = "DealsInFile"
        lpKeyHandRecordDeals(2) = "FirstDealToRead"
        lpKeyHandRecordDeals(3) = "LastDealToRead"
        lpKeyHandRecordDeals(4) = "FirstDealToPrint"
        lpKeyHandRecordDeals(5) = "LastDealToPrint"
        lpKeyHandRecordDeals(6) = "DealsToPrint"
        lpKeyHandRecordDeals(7) = "CopyToDesktop"
        lpKeyHandRecordDeals(8) = "UseInternet"

        lpKeyLayoutRecords(1) = "LandscapeMode"
        lpKeyLayoutRecords(2) = "UserSettings"
        lpKeyLayoutRecords(3) = "PrintHPpoints"
        lpKeyLayoutRecords(4) = "PrintMakeable"
        lpKeyLayoutRecords(5) = "PrintStatistics"
        lpKeyLayoutRecords(6) = "SuitSymbol"
        lpKeyLayoutRecords(7) = "CurtainDoubleSided"
        lpKeyLayoutRecords(8) = "MaxPerPage"
        lpKeyLayoutRecords(9) = "BoldCardHead"
        lpKeyLayoutRecords(10) = "FolderToDesktop"
        lpKeyLayoutRecords(11) = "PrintLogo"
        putStringsInArray = True
    End Function

    ''' <summary>
    ''' Spreads each normalized deal of mPBNdeal ("N:" and the hands N E S W, each
    ''' "spades.hearts.diamonds.clubs") over mCards(suit, hand, deal), suit 0 = spades, and sums
    ''' each hand's high-card points into mHpoint(hand, deal). The range follows normalizeAll.
    ''' </summary>
    Public Function dealToMcard(ByRef Count As Int32, Optional ByVal bSubSet As Boolean = False) As Boolean
        Dim ix As Int32
        Dim iLo As Int32
        Dim iHi As Int32
        Dim iHand As Int32
        Dim iSuit As Int32
        Dim iCard As Int32
        Dim aHands() As String
        Dim aSuits() As String
        '
        On Error GoTo eDM_Error
        If bSubSet Then
            iLo = CInt(sDealInfoArr(1)) - 1
            iHi = CInt(sDealInfoArr(2)) - 1
        Else
            iLo = 0
            iHi = Count - 1
        End If
        For ix = iLo To iHi
            aHands = Mid(mPBNdeal(ix), 3).Trim.Split(" "c)
            For iHand = 0 To 3
                aSuits = aHands(iHand).Split("."c)
                mHpoint(iHand, ix) = 0
                For iSuit = 0 To 3
                    mCards(iSuit, iHand, ix) = aSuits(iSuit)
                    ' A 4, K 3, Q 2, J 1: InStr gives 1 to 4 for them and 0, so 5 Mod 5, for any other card
                    For iCard = 1 To Len(aSuits(iSuit))
                        mHpoint(iHand, ix) += (5 - InStr("AKQJ", Mid(aSuits(iSuit), iCard, 1))) Mod 5
                    Next iCard
                Next iSuit
            Next iHand
        Next ix
        Return True
eDM_Error:
        Debug.WriteLine("error in dealToMcard, deal index: " & ix.ToString)
        Return False
    End Function

End Module
