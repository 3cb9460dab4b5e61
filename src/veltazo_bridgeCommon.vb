' Holds the program-wide state of the bridge converter as public module members. These include PBN
' tag prefixes and score-table header templates, card, suit and hand orderings, scoring constants,
' per-deal arrays for hand statistics and optimum results, and parallel current and old values of
' PBN fields. A Module's members are shared, so every routine reads and writes the same copies,
' and one deal's values stay until something overwrites them. CalcScore turns a contract,
' vulnerability, doubling and tricks taken into a duplicate score; myWinner picks which of four
' played cards wins a trick by the GetIndex rank order. Option Strict Off lets the Object results
' of IIf flow into Integer variables without explicit conversion.
Option Strict Off
Option Explicit On

Partial Public Module veltazo_bridgeCommon
    Public iInit As Integer
    Public jInit As Integer
    Public Const sQuarter As String = "¼"
    Public Const s3Quarter As String = "¾"
    Public Const sInvQuestion As String = "¿"
    Public bDoNotShowMsgbox As Boolean
    Public bInFacitRoutine As Boolean
    Public bIsNetHandPrint As Boolean
    Public bIsIMP As Boolean
    Public bCalledFromBatchConverter As Boolean
    Public bPrintOptimum As Boolean
    Public bPrintOptimumAvailable As Boolean
    Public bLong As Boolean
    Public bHasError As Boolean
    Public Const iNotCorrect As Integer = 9999
    Public Const sMyYes As String = "Yes"
    Public Const sMyNo As String = "No"
    Public FileCommon As String                      ' ligger i Module1, VB
    Public Const sHandPrintExe As String = "HandPrintPBN"
    Public Const sBigDealExe As String = "BigDeal"
    Public ps_FileDeals As String
    Public pdfFileCurtain As String, ps_FileCurtain As String, ps_FileTEMP As String
    Public sScoreHeaderMem As String
    Public Const rLen As Integer = 5 ' for printing av correct/wrong
    Public Const sLen As Integer = 7 ' for printing av correct/wrong
    Public Const mMargin As Double = 0.7 ' for A4 papper;
    Public Const mLeftOs15 As Double = 0.9 ' for A4 papper;
    Public Const mUpperMpNoinfo As Double = 27.7
    Public Const mUpperMpWithInfo As Double = 28.0
    Public Const iMaxSqCountPlusOne As Integer = 9 ' Instead of 8 with Quarant 1 How much to print at upper half of a page. 
    ''' <summary>
    ''' Arrays declared here with empty parentheses are Nothing until a ReDim gives them bounds, so
    ''' indexing one before that raises an error.
    ''' </summary>
    Public yLO() As Double
    Public yHI() As Double
    Public xRI() As Double
    Public xLE() As Double
    Public mHand(,) As String '1=N... 1=S...
    Public mHpoint(,) As Integer
    Public mHpointTemp(,) As Integer
    Public mHsingleton(,) As Integer
    Public mHvoid(,) As Integer
    Public mHevenDist(,) As Integer
    Public mSuitLen(,,) As Integer
    Public mSuitLenSorted(,,) As Integer
    Public mH7orMore(,) As Integer
    Public tHpointD() As Double
    Public tHpoint() As Integer
    Public tHsingleton() As Integer
    Public tHvoid() As Integer
    Public tHevenDist() As Integer
    Public tH7orMore() As Integer
    Public tDeals As Integer
    Public sInfoRowLandscape_1 As String
    Public sInfoRowLandscape_2 As String
    Public sInfoRowPortrait_1 As String
    Public sInfoRowPortrait_2 As String
    Public sInfoRowStatistics_3 As String
    Public sInfoRowStatistics_4 As String
    Public sInfoRowStatistics_5 As String
    Public totDeals As Integer

    Public Const dHvoid = 0.05106552
    Public Const dHsingleton = 0.3079141
    Public Const dHevenDist = 0.6382631
    Public Const dH7ormore = 0.04032129
    Public Const sNotCalculated As String = "not calc."
    Public FileDLM As String
    Public iHiiri As Integer
    Public iDealsToPrint As Integer
    Public iDealsToPrintBeg As Integer
    Public iDealsToPrintEnd As Integer
    Public bIsHandPrintFromBOS As Boolean
    Public sLogFileN_0 As String                    ' Heading from A0().vb, Setup
    Public sLogFileN_1 As String                    ' Heading from Kasimir.vb, FixVulnerability
    Public sLogFileN_2 As String                    ' Heading from Privilin.vb, Bernasconi
    Public sLogFileN_3 As String                    ' Heading from FindScore.vb, DosDup, FindScoreDosDup
    Public sLogFileN_4 As String                    ' Heading from SPpbn.vb, HandlePoints, DiverseAnsi
    Public sLogFileN_5 As String                    ' Heading from DLL, veltazo_GetDealsPBN_DLL
    Public sLogFileN_6 As String                    ' Heading from veltazo_bridge.vb, modVeltazoOutput, veltazo_OutputHandPrint
    Public sLogFileN_7 As String                    ' Heading from Privilin.vb, FindStartOfNoRows, FindMaxVulnerable, PrintDirekt,BernasconiText, PrintSmart, PrintTheDeal
    Public sLogFileN_8 As String                    ' Heading from FindScore.vb, DosDup, FindScoreDosDup
    Public sCardsInOrder As String
    Public sSortedPBN As String
    Public myBDidentification As String
    Public PBNdonotCheck As Boolean
    Public bWriteUnbracedPBNfile As Boolean
    Public bDosDupDirectOut As Boolean
    Public bDosDupDirectIn As Boolean
    Public bBOS As Boolean
    Public bWinDupRev As Boolean
    Public iWinDupVis As Integer
    Public myFileIn As String
    Public myFileOut As String
    Public myFileFPin As String
    Public myFileFPout As String
    Public myFileFPfacit As String
    Public FileInputPath As String
    Public sFileEventDumpPath As String
    Public binLength As Integer
    Public binString As String
    Public myDeclarer As Integer
    Public InSco As String                  ' used as temporay variable
    Public Team_1 As String
    Public Team_2 As String
    ' used at 4:2, PrepareChoosePage Made 2007-12-08 Done after running with O tag to find its "reader"
    Public OnlyLf As Boolean
    Public NoBracesFound As Boolean
    Public MyStarted As Boolean
    Public chkPrintLog_myValue As Integer
    Public chkEmptySc_myValue As Integer
    Public optKasimir_myValue As Boolean
    Public optPrivilin_myValue As Boolean
    Public optPrivilinTxt_myValue As Boolean
    Public optPrivilinMagic_myValue As Boolean
    Public optGIBoriginal_myValue As Boolean
    Public optDOSpairs_myValue As Boolean
    Public optBBkludge_myValue As Boolean
    Public optOKbridge_myValue As Boolean
    Public optInput_1_myValue As Boolean
    Public optInput_2_myValue As Boolean
    Public optInput_3_myValue As Boolean
    Public MyAllDealco_myCount As Integer ' Used at CalculateGameExpectation

    Public orgFileName As String
    Public outfileP As String
    Public myHdlOutLog As Integer
    Public myFRody As String
    Public myFRodyT As String ' For testing
    Public Const Pipe As String = "|"
    ''' <summary>
    ''' Equals the first upper bound of ArRe, ArSc, ArHaI, ArHa and iSumSC, so a loop from 0 or 1 to
    ''' mXDeX stays inside those arrays.
    ''' </summary>
    Public Const mXDeX As Integer = 160
    Public Const mXRo As Integer = 23

    Public hLen As Integer ' function length
    Public rsLen As Integer ' running string length;
    Public iCountOfResults() As Integer
    Public iResultCount() As Integer
    Public iStartingScore() As Integer

    Public iFirstDealNO As Integer
    Public iLastDealNO As Integer
    Public myMenuPath As String
    Public iScor As Integer
    Public iDeal As Integer
    Public iResu As Integer
    Public cScore As Integer
    Public iDealFacit As Integer
    Public iScorx As Integer
    Public tL1 As Integer, tL2 As Integer
    Public iTeB As Integer
    Public iTeX As Integer
    Public iTeE As Integer
    Public iDeX As Integer
    Public iDeB As Integer
    Public iDeE As Integer
    Public sDeX As String
    Public myMinDeal As Integer 'Minimum number of deals ever can be played!
    Public myMaxDeal As Integer 'Maximum number of deals could be played ...
    Public myMinResult As Integer
    Public myMaxResult As Integer
    Public myMinScore As Integer
    Public myMaxScore As Integer
    Public iMaxScoreAmount As Integer
    Public myFoFile1R As String
    Public myFoDeal1R As Integer
    Public myFoFile2R As String
    Public myFoDeal2R As Integer

    Public mCards(,,) As String  ' 1..4, 1..4, 1..deals;
    Public mCardsTemp(,,) As String  ' 1..4, 1..4, 1..deals;

    Public FirstDupDeal As Integer
    Public LastDupDeal As Integer
    Public PBNdealNumbers() As Integer

    ''' <summary>
    ''' Suit order spades, hearts, diamonds, clubs; InStr on this string maps a suit letter to 1 to
    ''' 4 and gives 0 for any other character.
    ''' </summary>
    Public Const mySuits As String = "SHDC"
    ''' <summary>
    ''' Hand order north, east, south, west; InStr gives 1 to 4 for a hand letter and 0 otherwise.
    ''' </summary>
    Public Const myHands As String = "NESW"
    Public Const myContract As String = "NSHDC" ' N = No trump;
    Public Const BerIndex As String = "AKQJT98765432x"  ' "Tys-5" Bernasconis index for correct card
    ''' <summary>
    ''' Same ranks with the ace first and the rest from two upwards, x last, so InStr gives 1 for an
    ''' ace and 13 for a king.
    ''' </summary>
    Public Const BerIndexRev As String = "A23456789TJQKx"
    ''' <summary>
    ''' Rank letters plus the space that separates hands and the dot that separates suits inside a
    ''' PBN Deal value.
    ''' </summary>
    Public Const AllowedCharactersInDeal As String = "AKQJT98765432 ."
    ''' <summary>
    ''' Rank lookup used by myWinner: InStr gives 2 for a two up to 14 for an ace, 1 for x and 0 for
    ''' any unlisted character, so a larger index is a higher card.
    ''' </summary>
    Public Const GetIndex As String = "x23456789TJQKA"
    Public Const sMakeAbleVELTAZO As String = ".kbl"
    Public Const sJannerstenDLM As String = ".dlm"
    Public Const sStandardPBN As String = ".pbn"
    Public Const sModifiedPBN As String = "_mod.pbn"
    Public Const myBoard As String = "SWNE?"

    Public myHDLin As Integer ' Number of records stored in myHandData();
    Public FoundDeal As Boolean 
    Public bEndPosition As Boolean
    Public bRuterTotalST As Boolean

    Public myPBNoneDeal() As String ' All info in one pbn record
    Public CompetitionCount As Integer


    Public mPBNdeal() As String
    Public mPBNplay() As String
    Public mPBNauct() As String
    Public mPBNmake() As String
    Public mPBNopti() As String

    Public mPBNscrT() As String
    Public mPBNscrH() As String
        ''' <summary>
        ''' The SP_ arrays further down are declared 0 To 33, so every tag index up to this count
        ''' fits.
        ''' </summary>
        Public Const iMaxScoreTag As Integer = 33 'Number of tags that is strored in "VELTAZO_PBNscore.lib"
    Public ScoreAr() As String
    ''' <summary>
    ''' Each SP prefix is the exact text that opens a PBN tag line: bracket, tag name, space and
    ''' opening quote; the tag value follows directly after it.
    ''' </summary>
    Public Const SPevent As String = "[Event """
    Public Const SPSite As String = "[Site """
    Public Const SPdate As String = "[Date """
    Public Const SPboard As String = "[Board """
    Public Const SPwest As String = "[West """
    Public Const SPnorth As String = "[North """
    Public Const SPeast As String = "[East """
    Public Const SPsouth As String = "[South """
    Public Const SPdealer As String = "[Dealer """
    Public Const SPvuln As String = "[Vulnerable """
    Public Const SPdeal As String = "[Deal """
    Public Const SPscoring As String = "[Scoring """
    Public Const SPdecl As String = "[Declarer """
    Public Const SPcontr As String = "[Contract """
    Public Const SPresult As String = "[Result """
    Public Const SProom As String = "[Room """
    Public Const SPauction As String = "[Auction """
    Public Const SPnote As String = "[Note """
    Public Const SPplay As String = "[Play """
    Public Const SPround As String = "[Round """
    Public Const SPgen As String = "[Generator """
    Public Const SPtable As String = "[Table """
    Public Const SPscore As String = "[Score """  'Only for BBO
    Public Const SPoptScore As String = "[OptimumScore """
    Public Const SPoptResultHeader As String = "[OptimumResultTable """

    ''' <summary>
    ''' TAG names are the bare column names that appear inside the ScoreTable and TotalScoreTable
    ''' header constants below, without bracket or quotes.
    ''' </summary>
    Public Const TAGtable As String = "Table"
    Public Const TAGscRa As String = "Rank"
    Public Const TAGidNS As String = "PairId_NS"
    Public Const TAGidEW As String = "PairId_EW"
    Public Const TAGnaNS As String = "Names_NS"
    Public Const TAGnaEW As String = "Names_EW"
    Public Const TAGscCo As String = "Contract"
    Public Const TAGscDe As String = "Declarer"
    Public Const TAGscRe As String = "Result"
    Public Const TAGlead As String = "Lead"
    Public Const TAGscNS As String = "Score_NS"
    Public Const TAGscEW As String = "Score_EW"
    Public Const TAGimpNS As String = "IMP_NS"
    Public Const TAGimpEW As String = "IMP_EW"
    Public Const TAGmpNS As String = "MP_NS"
    Public Const TAGmpEW As String = "MP_EW"
    Public Const TAGpeNS As String = "Percentage_NS"
    Public Const TAGpeEW As String = "Percentage_EW"
    Public Const TAGscMu As String = "Multiplicity"
    Public Const TAGidN As String = "PlayerId_North"
    Public Const TAGidS As String = "PlayerId_South"
    Public Const TAGidE As String = "PlayerId_East"
    Public Const TAGidW As String = "PlayerId_West"
    Public Const TAGmpN As String = "MP_North"
    Public Const TAGmpS As String = "MP_South"
    Public Const TAGmpE As String = "MP_East"
    Public Const TAGmpW As String = "MP_West"
    Public Const TAGpeN As String = "Percentage_North"
    Public Const TAGpeS As String = "Percentage_South"
    Public Const TAGpeE As String = "Percentage_East"
    Public Const TAGpeW As String = "Percentage_West"
    Public Const TAGbutl As String = "ButlerDatum"
    Public Const TAGroun As String = "Round"

    Public Const SPscoreIMP As String = "[ScoreIMP """
    Public Const SPscoreMP As String = "[ScoreMP """
    Public Const SPhomeT As String = "[HomeTeam """
    Public Const SPvisitT As String = "[VisitTeam """
    ''' <summary>
    ''' Unlike the other prefixes this one also holds the start of the value, NS and a space, so it
    ''' matches only OptimumScore lines whose value begins with NS.
    ''' </summary>
    Public Const SPOptimumNS As String = "[OptimumScore ""NS "
    Public Const sPrivilin As String = "www.bridgehands.example"

    Public Const SPscoreTable As String = "[ScoreTable """  ' Generalfall
    ''' <summary>
    ''' Ready-made header lines: columns are separated by semicolons, each a TAG name optionally
    ''' followed by a backslash, a width and R or L for alignment. The three Ruter variants differ
    ''' only in the widths of the score, MP and percentage columns.
    ''' </summary>
    Public Const SPscoreTableRuter6 As String = "[ScoreTable ""PairId_NS\2R;PairId_EW\2R;Score_NS\6R;Score_EW\5R;MP_NS\2R;MP_EW\2R;Percentage_NS\2R;Percentage_EW\2R""]"
    Public Const SPscoreTableRuter2 As String = "[ScoreTable ""PairId_NS\2R;PairId_EW\2R;Score_NS\4R;Score_EW\4R;MP_NS\4R;MP_EW\4R;Percentage_NS\2R;Percentage_EW\2R""]"
    Public Const SPscoreTableRuter3 As String = "[ScoreTable ""PairId_NS\2R;PairId_EW\2R;Score_NS\4R;Score_EW\4R;MP_NS\4R;MP_EW\4R;Percentage_NS\3R;Percentage_EW\3R""]"
    Public Const SPscoreTableSB As String = "[ScoreTable ""PairId_NS\2R;PairId_EW\3R;Score_NS\5R;Score_EW\5R;MP_NS\3R;MP_EW\3R""]"
    Public Const SPscoreTableSBimp As String = "[ScoreTable ""PairId_NS\2R;PairId_EW\2R;Score_NS\4R;Score_EW\4R;IMP_NS\5R;IMP_EW\5R""]"
    Public Const SPscoreTableMP As String = "[ScoreTable ""Contract;Declarer;Result;Score_NS;Score_EW;MP_NS;Multiplicity""]"
    Public Const SPtotalScoreTableMP As String = "[TotalScoreTable ""## +Rank;-TotalMP""]"
    Public Const SPscoreTableIMP As String = "[ScoreTable ""Contract;Declarer;Result;Score_NS;Score_EW;IMP_NS;Multiplicity""]"
    Public Const SPtotalScoreTableIMP As String = "[TotalScoreTable ""## +Rank;-TotalIMP""]"
    Public Const SPscoreTableFI As String = "[ScoreTable ""## +Score_NS;-Score_EW;MP_NS;MP_EW;Multiplicity""]"
    Public Const SPmakeableTable As String = "[OptimumResultTable ""Declarer;Denomination\2R;Result\2R""]"
    Public Const SPscoreTableRpt As String = "[ScoreTable ""###""]"
    Public Const SPtotalScoreTableMPka As String = "[TotalScoreTable ""## -Rank;TotalMP""]"
    Public Const SPtotalScoreTableRuter As String = "[TotalScoreTable ""Rank\2R;PairId\2R;TotalScoreMP\5R;TotalPercentage\4R;Names\19L;NrBoards\2R;Clubs\17L;MemberID1\4R""]"
    Public Const SPtotalScoreTableSB As String = "[TotalScoreTable ""Rank\2R;RankTie\1L;PairId\2R;Names\44L;TotalScoreMP\4R;TotalPercentage\5R""]"
    Public Const SPtotalScoreTableMPbr As String = "[TotalScoreTable ""## -Rank;TotalMP;Multiplicity""]"
    Public Const sNoScores As String = "% No scores are available"
    Public CompetitionName As String
    Public Const dupIndex As String = "xKQJT98765432A"
    Public myDealer As Integer
    Public myVuln As Integer
    Public iDLMduplicates As Integer = 1
    Public Const SPbr1 As String = ""
    Public Const SPbraB As String = "["
    Public Const SPbraE As String = "]"
    Public Const SPcontrol As String = "{control "
    Public Const baDLL As String = "BatchConverterDLL.dll"
    Public myFileTypeOut As Integer
    Public MyFileTypeIn As Integer
    Public myConversionSEQ As String = " "
    Public aResult() As String
    Public aPlayer() As String
    Public aContract() As String
    Public aDeclarer() As String
    Public myPBNcontrol As String
    Public myPBNevent As String
    Public myPBNsite As String
    Public myPBNdate As String
    Public myPBNround As String
    Public myPBNdeclarer As String
    Public myPBNdealer As String
    Public myPBNcontract As String
    Public MyPBNvulnerable As String
    Public myPBNgenerator As String
    Public myPBNboard As String
    Public myPBNresult As String
    Public myPBNscoring As String
    Public myPBNscore As String
    Public myPBNsouth As String
    Public myPBNwest As String
    Public myPBNnorth As String
    Public myPBNeast As String
    Public myPBNdeal As String
    Public myPBNauction As String
    Public myPBNplay As String
    Public myPBNboardN As String
    Public myPBNroom As String
    Public myPBNtable As String
    Public myPBNpercent As String
    Public myPBNscoreIMP As String
    Public myPBNscoreMP As String
    Public myPBNscoreRubber As String
    Public myPBNscoreHeader As String
    Public myPBNscoreTable As String ' Including everything from [ScoreTable ... till ...]
    Public myPBNtotalScoreHeader As String ' [TotalScoreTable
    '*****************************************************************************************************************
    Public myPBNtotalScoreTable As String
    '*****************************************************************************************************************
    Public myPBNcommentMain As String ' Enables access to the information between the tags "CommentMain" 
    'and "/CommentMain" 
    Public myPBNoptimumScore As String
    Public myPBNoptimumResultHeader As String
    Public myPBNoptimumResultTable As String
    Public MyPBNhandSeed As String
    Public MyPBNnote() As String 'Look upp all information between [Note " ..... using a vector
    ''' <summary>
    ''' The OldPBN fields pair with most myPBN fields of the same suffix, giving a second copy of
    ''' each value.
    ''' </summary>
    Public OldPBNevent As String
    Public OldPBNsite As String
    Public OldPBNdate As String
    Public OldPBNround As String
    Public OldPBNdeclarer As String
    Public OldPBNcontract As String
    Public OldPBNresult As String
    Public OldPBNscoring As String
    Public OldPBNscore As String
    Public OldPBNsouth As String
    Public OldPBNwest As String
    Public OldPBNnorth As String
    Public OldPBNeast As String
    Public OldPBNdeal As String
    Public OldPBNdealer As String
    Public OldPBNvulnerable As String
    Public OldPBNauction As String
    Public OldPBNplay As String
    Public OldPBNboardN As String
    Public OldPBNroom As String
    Public OldPBNtable As String
    Public OldPBNpercent As String
    Public OldPBNscoreIMP As String
    Public OldPBNscoreMP As String
    Public OldPBNscoreRubber As String
    Public OldPBNhandSeed As String
    Public OldPBNscoreHeader As String
    Public OldPBNscoreTable As String
    Public OldPBNtotalScoreHeader As String
    Public OldPBNtotalScoreTable As String
    Public OldPBNoptimumScore As String
    Public OldPBNoptimumResultHeader As String
    Public OldPBNoptimumResultTable As String
    Public oldPBNcommentMain As String ' Enables access to the information between the tags "CommentMain" 'and "/CommentMain" 
    Public ScoreTotalDataC As String ' Here Janersten is giving a complete Total Score Table in ONE string like this fo the WBF-PBN;
    ' Hi       |Di     |Ta  |Sc  |Wi  |%  |Gi
    Public ScoreDealDataC() As String 'Here Janersten is giving a complete Deal Data in ONE string like this for the WBF-PBN;
    Public nPBNco As New PBNco
    Public nPBNty As PBNty
    Public nPBNcls As New PBNcls
    ''' <summary>
    ''' iResults, iResultAmount, iArAllTe and sMakeableData are declared with a last upper bound of
    ''' 0, so they hold a single slot in that dimension until a ReDim resizes them.
    ''' </summary>
    Public iResults(0, 0) As Integer
    Public sXchange(2, 3) As String
    Public sHeaderInfoArr(7) As String
    Public sDealInfoArr(7) As String
    Public sPrintInfoArr(10) As String
    Public sDeskTopInfoArr(7) As String
    Public totHpointD(3) As Double
    Public totHpoint(3) As Integer
    Public totHsingleton(3) As Integer
    Public totHvoid(3) As Integer
    Public totHevenDist(3) As Integer
    Public totH7orMore(3) As Integer
    ''' <summary>
    ''' Per-deal results, scores and hands: first index 0 to 160, matching mXDeX; second index 0 to
    ''' 24.
    ''' </summary>
    Public ArRe(160, 24) As String
    Public ArSc(160, 24) As String
    Public ArHaI(160) As Integer
    Public ArHa(160, 24) As String
    Public iSumSC(160) As Integer
    Public iResultAmount(0) As Integer
    ''' <summary>
    ''' oldBernasconi, Bernasconi and DosDup start as runs of spaces rather than empty strings; a
    ''' Mid statement never lengthens a string, so it can only write into positions that already
    ''' exist.
    ''' </summary>
    Public oldBernasconi As String = "                                                    "
    Public Bernasconi As String = "                                                    "
    Public MyCrdN(3, 3) As String
    Public sMakeHand(3, 13) As Object
    Public DosDup As String = "                                                                              "
    Public myVUstr(3) As String
    Public myCompass(3) As String
    Public bMagicCusedForDeal(5) As Boolean
    Public iArAllTe(3, 0) As Integer
    Public sMakeableData(5, 4, 0) As String
    ''' <summary>
    ''' The optimum and makeable arrays are 0 To 159, 160 entries per deal, one index fewer than the
    ''' Ar arrays above.
    ''' </summary>
    Public sMakeable(3, 4, 159) As String
    Public bMakeableDataExists(159) As Boolean
    Public sOptimumVer2010(159) As String
    Public sOptimumVer2011Temp(159) As String
    Public sOptimum(159) As String
    Public sOptimumOriginal(159) As String
    ''' <summary>
    ''' Paired NS and EW figures: a maximum and a best score per deal, each with its tricks and
    ''' suit, plus an _orig copy of each maximum.
    ''' </summary>
    Public iAmaxSCns(159) As Integer
    Public iAmaxSCns_orig(159) As Integer
    Public iAmaxSCnsTricks(159) As Integer
    Public iAmaxSCnsSuit(159) As Integer
    Public iAbestSCns(159) As Integer
    Public iAbestSCnsTricks(159) As Integer
    Public iAbestSCnsSuit(159) As Integer
    Public iAmaxSCew(159) As Integer
    Public iAmaxSCew_orig(159) As Integer
    Public iAmaxSCewTricks(159) As Integer
    Public iAmaxSCewSuit(159) As Integer
    Public iAbestSCew(159) As Integer
    Public iAbestSCewTricks(159) As Integer
    Public iAbestSCewSuit(159) As Integer
    Public SPsc_taB(33) As Boolean
    Public SP_IndexFromStandardToFound(33) As Integer
    Public SP_IndexFromFoundToStandard(33) As Integer
    Public SP_ScoreCharLength(33) As Integer
    Public SP_FoundScoreHeaders(33) As String
    Public SP_StandardScore(33) As String
    Public SP_StandardScoreHeaderTag(33) As String
    Public myPBNmessage(2, 6) As String
    Public EmSt As String = "#"

    'Constants
    'Alla deklarationer i Module1, vb
    Public Const NContractHome As Integer = 50
    Public Const DContractHome As Integer = 50
    ''' <summary>
    ''' Slam bonuses, N for non-vulnerable and V for vulnerable, which CalcScore adds only when
    ''' level 6 or 7 is declared and made.
    ''' </summary>
    Public Const MSlamBonusN As Integer = 500
    Public Const MSlamBonusV As Integer = 750
    Public Const GSlamBonusN As Integer = 1000
    Public Const GSlamBonusV As Integer = 1500
    ''' <summary>
    ''' CalcScore grants a game bonus once the contracted trick score, after any doubling, reaches
    ''' GameLimit.
    ''' </summary>
    Public Const GameBonusN As Integer = 300
    Public Const GameBonusV As Integer = 500
    Public Const GameLimit As Integer = 100
    ''' <summary>
    ''' Per-trick values: MajorT for spades, hearts and notrump, MinorT for any other letter; NTaddT
    ''' is the one-time notrump extra, so 3N scores 3*30+10 = 100.
    ''' </summary>
    Public Const MajorT As Integer = 30
    Public Const MinorT As Integer = 20
    Public Const NTaddT As Integer = 10

    ''' <summary>
    ''' Returns the duplicate score from declarer's side: positive when mPlayed reaches 6 +
    ''' mDeclared, negative otherwise, and 0 when mDeclared is 0. Only the first letter of mSuit
    ''' counts, uppercased. All parameters are ByRef but none is assigned here, so the callers'
    ''' variables stay unchanged.
    ''' </summary>
    Public Function CalcScore(ByRef mSuit As String, ByRef mVuln As Boolean, ByRef mDeclared As Integer, _
                              ByRef mPlayed As Integer, ByRef mDoubled As Boolean, ByRef mReDoubled As Boolean) As Integer
        ' myRoutine is updated at each stage so the error dialog title names the branch that was
        ' running.
        veltazo_error.myRoutine = "CalcScore start"
        ' The combination of mSuit = "%", mDeclared = 0, mPlayed = 13 results in a strange record
        On Error GoTo PassUpError ' Changed from Resume Next 2004-11-17
        Dim mScore As Integer
        Dim mTrickValue As Integer
        Dim mNotTricksPoints As Integer
        Dim MyNTadd As Integer
        Dim mUp As Integer
        Dim mUp50 As Integer
        Dim mPlayedUnder As Integer
        Dim myGameBonus As Integer
        Dim myPlayedOverSpecial As Integer
        Dim mySlamAdd As Integer
        Dim myActualGame As Integer
        Dim mC As String
        Dim MD As String

        mC = UCase(Left(mSuit, 1))

        If mDeclared = 0 Then
            mScore = 0
        Else

            ' Made when tricks taken reach the book of six plus the level; for example 4 declared
            ' needs 10 tricks.
            If mPlayed >= 6 + mDeclared Then

                ' Contract is made

                veltazo_error.myRoutine = "CalcScore contract made"
                ' Overtricks beyond the contract; 4S with 11 tricks gives 1.
                myPlayedOverSpecial = mPlayed - 6 - mDeclared '================================================================== 2017-05-06
                mTrickValue = IIf(mC = "S" Or mC = "H" Or mC = "N", MajorT, MinorT)
                MyNTadd = IIf(mC = "N", NTaddT, 0)

                If mDeclared = 7 Then
                    mySlamAdd = IIf(mVuln, GSlamBonusV, GSlamBonusN)
                ElseIf mDeclared = 6 Then
                    mySlamAdd = IIf(mVuln, MSlamBonusV, MSlamBonusN)
                Else
                    mySlamAdd = 0
                End If

                ' Contracted trick score, used only to decide game: 4S gives 120, 3N 100, 2H 60.
                ' Doubling or redoubling multiplies it before the test, so 2H doubled reaches 120
                ' and earns the game bonus.
                myActualGame = mDeclared * mTrickValue + MyNTadd

                ' Doubled is tested first, so if both flags are true the contract is scored as
                ' doubled only.
                If mDoubled = True Then
                    myActualGame = 2 * myActualGame
                ElseIf mReDoubled = True Then
                    myActualGame = 4 * myActualGame
                End If

                ' The non-vulnerable game bonus is set first and replaced by the vulnerable one
                ' when mVuln is set.
                myGameBonus = IIf((myActualGame >= GameLimit) = True, GameBonusN, 0)

                If mVuln = True Then
                    myGameBonus = IIf((myActualGame >= GameLimit) = True, GameBonusV, 0)
                End If

                ' Doubled overtricks are worth 100 each non-vulnerable and 200 vulnerable; the
                ' redoubled branch doubles this again.
                mUp = myPlayedOverSpecial * IIf(mVuln = True, 200, 100)

                ' Undoubled: mUp is cleared because all tricks above six, overtricks included, are
                ' counted at trick value in mNotTricksPoints, and mUp50 is the 50 part-score bonus
                ' when no game. Worked example: 4S with 11 tricks non-vulnerable gives 5*30 = 150
                ' plus 300 game, 450.
                If (mDoubled = True Or mReDoubled = True) = False Then
                    mUp = 0
                    mNotTricksPoints = (mPlayed - 6) * mTrickValue + MyNTadd
                    mUp50 = IIf((myActualGame >= GameLimit) = True, 0, 50)
                ElseIf mDoubled = True Then 
                    ' Doubled: mUp50 joins the 50 for the double with the 50 part-score bonus when
                    ' no game. Worked example: 3N doubled vulnerable with 10 tricks gives 200 + 50
                    ' + 200 + 500 = 950.
                    mUp50 = IIf((myActualGame >= GameLimit) = True, 50, 100)
                    mNotTricksPoints = (mTrickValue * mDeclared + MyNTadd) * 2
                ElseIf mReDoubled = True Then
                    ' Redoubled: 100 for the redouble plus 50 part-score when no game, and the
                    ' overtrick value in mUp doubles.
                    mUp50 = IIf((myActualGame >= GameLimit) = True, 100, 150) 'Only no vulnerability!
                    mNotTricksPoints = (mTrickValue * mDeclared + MyNTadd) * 4
                    mUp = mUp * 2
                End If

                mScore = mNotTricksPoints + mUp50 + mUp + myGameBonus + mySlamAdd

            Else

                ' Contract is defeated

                veltazo_error.myRoutine = "CalcScore contract down"
                ' Undertricks; 4S with 8 tricks gives 2.
                mPlayedUnder = -mPlayed + 6 + mDeclared '================================================2017-05-06

                ' Undoubled penalties are 50 a trick, or 100 vulnerable, so 2 down vulnerable is
                ' -200.
                If (mDoubled = True Or mReDoubled = True) = False Then
                    mScore = -IIf(mVuln = True, 100, 50) * mPlayedUnder
                Else
                    If mVuln = True Then
                        ' Vulnerable doubled: 1 down is 200, 2 down 500, 3 down 800.
                        mUp = mPlayedUnder * 300 - 100
                    Else
                        ' Non-vulnerable doubled penalties are 100, then 300, then 300 more per
                        ' trick, so 3 down is 500 and 4 down 800.
                        If mPlayedUnder = 1 Then
                            mUp = 100
                        ElseIf mPlayedUnder = 2 Then
                            mUp = 300
                        Else
                            mUp = mPlayedUnder * 300 - 400
                        End If
                    End If
                    ' Redoubled penalties are twice the doubled ones; 2 down non-vulnerable
                    ' redoubled is -600.
                    If mReDoubled = True Then
                        mUp = mUp * 2
                    End If
                    mScore = -mUp
                End If
            End If
        End If
        veltazo_error.myRoutine = "CalcScore successfull end"
        CalcScore = mScore
        '***************************************************************************
        Exit Function
' Shows the error with all inputs using the veltazo_error.myBTN buttons. Retry reruns the failing
' statement and Ignore continues with the next one. Any other answer falls out of the function
' with CalcScore never assigned, so it returns 0.
PassUpError: ' "Use this one when the error can"t be resolved at this level
        MD = "mSuit: " & mSuit & vbNewLine & _
                "mVuln: " & mVuln & vbNewLine & _
                "mDeclared: " & mDeclared & vbNewLine & _
                "mPlayed: " & mPlayed & vbNewLine & _
                "mDoubled: " & mDoubled & vbNewLine & _
                "mReDoubled: " & mReDoubled
        veltazo_error.theAns = MsgBox(Err.Description & veltazo_error.myErrPr & vbNewLine & MD, veltazo_error.myBTN, "VELTAZO informs error in: " & veltazo_error.myRoutine)
        '***************************************************************************
        Select Case veltazo_error.theAns
            Case vbAbort
                'Abort
            Case vbRetry
                Resume
                'Retry
            Case vbIgnore
                Resume Next
                'Ignore
        End Select
    End Function

    ''' <summary>
    ''' Returns 1 to 4 for the card in iCard(1) to iCard(4) that wins the trick, or 0 when no card
    ''' has a strictly highest rank. Card 1 sets the suit to follow, and the first letter of pPsuitI
    ''' acts as trump unless it is N. Each card is a suit letter followed by a rank letter; iCard
    ''' must have indices 1 to 4.
    ''' </summary>
    Public Function myWinner(ByRef pPsuitI As String, ByRef iCard() As String) As Integer
        Dim myc1(4) As Char, myWin(4) As Integer
        Dim myCf As String
        Dim myCe As String
        Dim j As Integer

        myCf = Left(pPsuitI, 1)
        For j = 1 To 4

            ' Cards shorter than two characters get suit Z and rank 0, so they can never win; only
            ' the second character is read as the rank.
            If Len(iCard(j)) > 1 Then
                myc1(j) = CChar(Left(iCard(j), 1))
                myCe = Mid(iCard(j), 2, 1)
                myWin(j) = InStr(GetIndex, myCe) ' Find x for playerx plays
            Else
                myc1(j) = "Z"
                myWin(j) = 0
            End If
        Next j

        ' Trump case: card 1 is not a trump but another card is, so only trumps keep their rank.
        ' Worked example: trump H with SA, S2, H3, SK gives ranks 0, 0, 3, 0 and returns 3.
        If myCf <> "N" And myc1(1) <> myCf And (myc1(2) = myCf Or myc1(3) = myCf Or myc1(4) = myCf) Then
            myWin(1) = 0

            If myc1(2) <> myCf Then myWin(2) = 0
            If myc1(3) <> myCf Then myWin(3) = 0
            If myc1(4) <> myCf Then myWin(4) = 0
        Else
            ' Otherwise, which covers notrump, a trump in card 1 and a trick with no trumps, only
            ' cards in card 1's suit keep their rank.
            If myc1(2) <> myc1(1) Then myWin(2) = 0
            If myc1(3) <> myc1(1) Then myWin(3) = 0
            If myc1(4) <> myc1(1) Then myWin(4) = 0
        End If
        ' Each test needs a strict maximum, so a tie such as four empty cards all at rank 0 leaves
        ' the result at 0.
        myWinner = 0
        If myWin(1) > myWin(2) And myWin(1) > myWin(3) And myWin(1) > myWin(4) Then
            myWinner = 1
        ElseIf myWin(2) > myWin(1) And myWin(2) > myWin(3) And myWin(2) > myWin(4) Then
            myWinner = 2
        ElseIf myWin(3) > myWin(1) And myWin(3) > myWin(2) And myWin(3) > myWin(4) Then
            myWinner = 3
        ElseIf myWin(4) > myWin(1) And myWin(4) > myWin(2) And myWin(4) > myWin(3) Then
            myWinner = 4
        End If

    End Function
End Module
