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

End Module
