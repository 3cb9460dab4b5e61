' Turns a range of bridge deals read from a PBN file into printable output, using module-level
' globals to carry state from one step to the next. Main first dimensions fixed-size card arrays,
' the registry settings and the page-size tables. fInitialize then checks for gsdll64.dll, and
' fLoad finds the ini file either from the command line or by asking the user. fLoad calls
' fReadAllIniFiles, whose section readers mostly overwrite the defaults from fSetIniDefaults
' unless an entry reads NoData, and then decodes the page settings into a deals-per-sheet count.
' Main then reads and normalizes the deals, optionally parses the makeable file, sizes the pages,
' writes the printouts and opens the PDF, so each step relies on globals filled by the steps
' before it.
Imports System.IO
Imports System.Globalization


Partial Module veltazoMain

    Public bRealNFT As Boolean

    Public sFilePDF As String = ""


    ' for line data card locations
    Public Const iMFtopBig As Int32 = 9720
    Public Const iMFtopSmall As Int32 = 10320
    Public Const iMFheightSmall As Int32 = 480
    Public Const iMFheightBig As Int32 = 1065
    Public Const iMFprintBig As Int32 = 11720
    Public Const iMFprintSmall As Int32 = 10020

    ''' <summary>
    ''' Shared scratch result that most calls in this module overwrite; only some call sites test
    ''' it, so at any point it holds the outcome of the last call that assigned it.
    ''' </summary>
    Public bOK As Boolean
    ''' <summary>
    ''' First three characters of the ini path, for example "C:\", set in fLoad; fReadAllIniFiles
    ''' prefixes it to the \BOS\Events folder when looking for the hidden-option ini.
    ''' </summary>
    Public sCurrentDrive As String

    Public pdfFaToDesktop As String


    Public bProblemWithGS As Boolean
    Public bMustGetFileNameLater As Boolean

    Public lpKeyBigdealPrim() As String
    Public lpKeyBigdealSupp() As String
    Public bWEBavailable As Boolean

    Public bHGF7, bHGF8 As Boolean

    ''' <summary>
    ''' Cleared in fLoad's no-command-line branch; only when it is True does fReadAllIniFiles
    ''' replace a missing requested ini with the program's own copy from aux_files.
    ''' </summary>
    Public bProgramCommandStringOK As Boolean



    ''' <summary>
    ''' Set by fInitialize from whether mscal.ocx exists in the system folder.
    ''' </summary>
    Public bMScalExists As Boolean


    ''' <summary>
    ''' Cleared at the start of every fLoad call.
    ''' </summary>
    Public bIsStandAlone As Boolean

    Public sMyDateString As String
    Public bDidReadFromProgramFolder As Boolean
    Public bCanLoadLast As Boolean
    Public bReadOfAll_IniOK As Boolean
    Public iMNUswitch As Int32
    Public bCopyToDeskTop As Boolean
    Public bUseInternet As Boolean
    Public iSelectedPerPageIndex As Int32
    Public iMaxPerPageIndexInLoad As Int32
    ''' <summary>
    ''' Deals per A4 sheet for this run: fInitialize sets 16, fDecodePageSettings replaces it from
    ''' the ini, and fDealsPerA4Common divides by it, so it must be nonzero by then.
    ''' </summary>
    Public iMaxDealsOnOneA4Paper As Int32
    ''' <summary>
    ''' Number of deals in the print range, end minus start plus one, set by fDealsPerA4Common and
    ''' used as an index into the per-count tables, so it must lie between 0 and 160.
    ''' </summary>
    Public iDealAmount As Int32
    Public pIndexToPageSize As Int32
    Public bCopyToOtherFormats As Boolean
    ''' <summary>
    ''' Both tables are indexed by deal count from 0 to 160, so a range of more than 160 deals falls
    ''' outside them.
    ''' </summary>
    Public iPagesPerA4(160) As Int32
    Public iDealAmountToPageSizeIndex(160) As Int32
    ''' <summary>
    ''' One letter per page-size index 0 to 17, filled by fSetSizes alongside the width, height and
    ''' capacity tables that share those indexes.
    ''' </summary>
    Public sDefFormat() As Char
    Public bManualSelection As Boolean
    Public bInfoTextOnce As Boolean
    Public bDONotChangeNow As Boolean
    Public iStartView(14) As Int32

    Public iHighestIndexStart As Int32
    ''' <summary>
    ''' Parallel arrays: entry i of the integer array selects the writer in fCopyToFormats, and
    ''' entry i of the string array gives the file extension of that writer's target.
    ''' </summary>
    Public iArrayForOtherFormats() As Int32
    Public sArrayForOtherFormats() As String
    ''' <summary>
    ''' Base file name taken from Params(5) without an extension; fCopyToFormats and fReReadPBN
    ''' build the .pbn and target paths from it.
    ''' </summary>
    Public myFileFP As String
    ''' <summary>
    ''' Records which start path fLoad took: the placeholder until fLoad runs, then the standalone
    ''' or command-line case.
    ''' </summary>
    Public sStartedFrom As String


    ''' <summary>
    ''' Runs the whole job once and ends the process with End, so the statements after the last End
    ''' run only through the error handler's jumps.
    ''' </summary>
    Sub Main()
        Dim i As Int32
        Dim sTemp As String
        Dim iDum As Int32
        Dim bDoNotOperateOnText As Boolean
        Dim bDo As Boolean
        ' Any runtime error in Main jumps to myErrorHandler: Retry reruns the failing line, Ignore
        ' continues after it, and Abort falls through to the end of Main.
        On Error GoTo myErrorHandler

        bDeletePostscript = False
        Dim bdbg As Boolean = False

        veltazo_startup.b64bit = IsSystem64Bit()


        bOK = fFillXchange()
        '
        ReDim mCards(3, 3, 159)
        ' Like mCards above, bounds of 3, 3 and 159 give four by four by 160 entries (indexes 0 to
        ' 3, 0 to 3 and 0 to 159), which matches the 160-deal limit of the per-count tables and
        ' fResetRedimPBNarrays.
        ReDim mCardsTemp(3, 3, 159)
        ReDim mHpoint(3, 159)
        ReDim mHpointTemp(3, 159)
        ReDim mHand(3, 159)
        '
        ReDim mSuitLen(3, 3, 159)
        ReDim mSuitLenSorted(3, 3, 159)
        ReDim mHsingleton(3, 159)
        ReDim mHvoid(3, 159)
        ReDim mHevenDist(3, 159)
        ReDim mH7orMore(3, 159)

        ' Eight slots, 0 to 7; fLoad later stores the dash-free event file name in Params(5).
        ReDim Params(7)
        sScoreHeaderMem = ""
        ' fReadHiddenForStandardUser can only switch these flags on, so they must be reset here,
        ' before fLoad reads the hidden-option ini.
        bSaveOptimumCompare = False
        bSaveOptimumList = False
        bSaveOptimumCheck = False

        bSaveResultsWeb = False
        bSaveCurtain = False
        bSaveFacit = False
        bSaveLin = False
        bMustUsePBN = True
        '
        Dim dq As DateTime = Now
        ' The order matters. fSetSizes allocates iPagesNeeded and iMaxDealCountOnA4, which
        ' fDealsPerA4Common later walks. fInitialize writes the defaults. fLoad then reads the ini
        ' over those defaults.
        bOK = setRegistry()
        Debug.WriteLineIf(bdbg, "after call to setregistry " & bOK.ToString)
        '
        bOK = fSetSizes()
        Debug.WriteLineIf(bdbg, "after call to setsizes " & bOK.ToString)
        ' fInitialize leaves its result False when gsdll64.dll is found neither in the system
        ' folder nor beside the executable, and the run stops here.
        bOK = fInitialize()
        If Not bOK Then Exit Sub
        Debug.WriteLineIf(bdbg, "after call to initialize " & bOK.ToString)
        ' fLoad returns -1 on success, 0 when the user cancels or picks no ini, and 1 after a
        ' runtime error; either failure code ends Main before any deal is read.
        iDum = fLoad(False)
        Debug.WriteLineIf(bdbg, "after call to fload " & bOK.ToString)
        If iDum = 0 Then Exit Sub
        If iDum = 1 Then Exit Sub
        bDoNotShowMsgbox = False
        ' The print range comes from deal entries 3 and 4, which are held as strings; for example,
        ' a start of 1 and an end of 24 give iDealsToPrint = 1 + 24 - 1 = 24.
        iDealsToPrintBeg = sDealInfoArr(3)
        iDealsToPrint = 1 + CInt(sDealInfoArr(4)) - CInt(sDealInfoArr(3))
        iDealsToPrintEnd = sDealInfoArr(4)
        Morder = "main "
        bDoNotOperateOnText = False
        Debug.WriteLineIf(bdbg, "before call to rdPBN in handprintPBN")
        ' If the configured input folder does not exist, Main falls back to header entry 4, which
        ' fLoad fills from the folder of the chosen ini file.
        If Directory.Exists(FileInputPath) = True Then
        Else
            FileInputPath = sTxtHeadArr(4)
        End If

        '
        ' -------------------- file names and file paths ------------------------
        '
        '  FileInputPath  ..duplimate\bos\pbnfromside\data  or  \bos\event\clubs 
        '  myFileFPin     .....   pbnfromside  or clubs 

        iDum = InStrRev(FileInputPath.ToLower, "\data")

        ' InStrRev returns the 1-based position of "\data", so Substring(0, iDum) keeps everything
        ' up to and including the backslash before it. "C:\bos\ev\data" gives 10, and the dump
        ' path "C:\bos\ev\DUMP". Without "\data", iDum is 0 and the path is just "DUMP".
        sFileEventDumpPath = FileInputPath.Substring(0, iDum) + "DUMP"

        ' Header entry 5 holds the event file name without its extension; fLoad has already stored
        ' the same name, minus its dashes, in Params(5).
        myFileFPin = sTxtHeadArr(5)
        '
        Debug.WriteLineIf(bdbg, "Main  Folder for data: " & FileInputPath)
        Debug.WriteLineIf(bdbg, "Main  Folder for dump: " & sFileEventDumpPath)
        Debug.WriteLineIf(bdbg, "Main  File name without extension: " & myFileFPin)

        ' minimum of input PBN file
        bOK = rdPBN(False, True)
        Debug.WriteLineIf(bdbg, "after call to PBN collection, deal count: " & nPBNco.Count.ToString)

        ' With bSubSet True, normalizeAll takes its range from deal entries 1 and 2 rather than
        ' from the count passed in. It returns -1 on success and 0 after an error, which become
        ' True and False in bOK.
        bOK = normalizeAll(iDealsToPrint, True)
        Debug.WriteLineIf(bdbg, "after call to normalize all " & bOK.ToString)
        bOK = dealToMcard(iDealsToPrint, True)

        Debug.WriteLineIf(bdbg, "after call to dealtomcard " & bOK.ToString)
        ' The makeable file is needed only when that layout option reads Yes; if the .kbl file is
        ' missing, fReadMakeable returns False and Main stops.
        If sPrintMakeable = "Yes" Then
            bOK = fReadMakeable(False)
            Debug.WriteLineIf(bdbg, "after freadmakeable " & bOK.ToString)
            If Not bOK Then
                Exit Sub
            End If
        End If

        ' Morder builds up a progress trail, which fInitialize and fLoad add to their error
        ' messages.
        Morder = Morder & vbCrLf & "after freadmakeable " & bOK.ToString

        '
        bOK = fDealsPerA4Common(False)
        Debug.WriteLineIf(bdbg, "after call to fdealspera4common " & bOK.ToString)
        Debug.WriteLineIf(bdbg, "sTxtHeadArr(0): " & sTxtHeadArr(0))
        Debug.WriteLineIf(bdbg, "sTxtHeadArr(1): " & sTxtHeadArr(1))
        Debug.WriteLineIf(bdbg, "sTxtHeadArr(2): " & sTxtHeadArr(2))
        Debug.WriteLineIf(bdbg, "sTxtHeadArr(3): " & sTxtHeadArr(3))
        ' The four header texts go through fChangeScandicUnicodeToAcsii after fDealsPerA4Common
        ' and before fGenerateDealsPrintout, which reads them from sTxtHeadArr.
        sTxtHeadArr(0) = fChangeScandicUnicodeToAcsii(sTxtHeadArr(0))
        sTxtHeadArr(1) = fChangeScandicUnicodeToAcsii(sTxtHeadArr(1))
        sTxtHeadArr(2) = fChangeScandicUnicodeToAcsii(sTxtHeadArr(2))
        sTxtHeadArr(3) = fChangeScandicUnicodeToAcsii(sTxtHeadArr(3))
        ' minimum of postscript file generation
        Debug.WriteLineIf(bdbg, "before call to GenerateDealsPrintout " & bOK.ToString)
        bOK = fGenerateDealsPrintout(True, bDoNotOperateOnText)
        Debug.WriteLineIf(bdbg, "after call to GenerateDealsPrintout " & bOK.ToString)
        bCopyToOtherFormats = False
        If bCopyToOtherFormats Then
            bOK = fArrayOtherFormats()
            For i = LBound(iArrayForOtherFormats) To UBound(iArrayForOtherFormats)
                bReadPBNctf = False
                bClearCollection = False
                bOK = fCopyToFormats(i, bReadPBNctf, bClearCollection)
            Next i
            Debug.WriteLineIf(bdbg, "Should not reach this place")
        End If
        '

        Debug.WriteLineIf(bdbg, "Main function almost ready ")
        bCopyToDeskTop = False
        ' The curtain and facit steps run after the deal printout; a failed facit step ends the
        ' process at once with End, so the PDF is not opened and the temporary PostScript file is
        ' left in place.
        bOK = fGenerateCurtainStart(False)
        Debug.WriteLineIf(bdbg, "after call to fGenerateCurtainstart " & bOK.ToString)
        '
        bOK = fGenerateFacitStart(False)
        Debug.WriteLineIf(bdbg, "after call to fGgenerateFacitstart " & bOK.ToString)
        If Not bOK Then
            End
        End If
        '
        bDo = True
        ' Opens the deals PDF with its associated program; only after that is the temporary
        ' PostScript file deleted, if it exists.
        bOK = fLaunchAssociatedFile(pdfFileDeals, False, False)

        If File.Exists(ps_FileTEMP) Then
            Kill(ps_FileTEMP)
        End If
        Debug.WriteLine("before 'End' in Main() of veltazoMain")
        End
myEnd_Main:
        myRoutine = "fmain_end"
        Exit Sub
myErrorHandler:
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
    End Sub
    ''' <summary>
    ''' Resets module state, records which optional files exist and writes the ini defaults; it
    ''' returns True only after the gsdll64.dll check passes and the end is reached.
    ''' </summary>
    Private Function fInitialize() As Boolean
        Dim iD As Int32
        Dim sSystem As String
        Dim lpFolderPath As String
        Dim x As Long
        Dim sProgramFiles As String
        myRoutine = "start initialize"
        Morder = "Routine fInitialize "
        '
        bBLDdeal = False
        bBLDheader = False
        ' Text for the vulnerability codes 0 to 3.
        myVUstr(0) = "None"
        myVUstr(1) = "NS"
        myVUstr(2) = "EW"
        myVUstr(3) = "All"
        ReDim yLO(9), yHI(9), xRI(9), xLE(9)
        '
        sSystem = GetSystemDir()
        ' bMScalExists records whether mscal.ocx is present in the folder that GetSystemDir
        ' returns.
        lpFolderPath = sSystem & "\mscal.ocx"
        bMScalExists = File.Exists(myDelDouble(lpFolderPath))
        '
        Morder = Morder & "first: " & LBound(iFirstDealOnPage) & " last: " & UBound(iFirstDealOnPage)
        ' Clears the first-deal, last-deal and deal-to-page tables; all three are walked with
        ' iFirstDealOnPage's bounds, so they must have at least its size.
        For iD = LBound(iFirstDealOnPage) To UBound(iFirstDealOnPage)
            iFirstDealOnPage(iD) = 0
            iLastDealOnPage(iD) = 0
            iDealNoToPageNo(iD) = 0
        Next iD
        ' A starting value only; fDecodePageSettings, called from fLoad, replaces it from the ini.
        iMaxDealsOnOneA4Paper = 16
        bManualSelection = False
        bProblemWithGS = False
        bMustGetFileNameLater = False


        bLoadedOK = False
        iHideAdvice = 0
        ' GetOSmajor returns text, so it is compared with "4"; the resulting flag is passed to
        ' addQuotes whenever fReadAllIniFiles builds ini paths.
        bIsOSnt4 = IIf(GetOSmajor() = "4", True, False)
        '

        veltazoREG = New clsRegistryAccess
        ' The registry object exists only around these two calls and is released straight after;
        ' setRegistry has already run once from Main.
        bOK = KillVugraphLinkToPBN()
        bOK = setRegistry()

        veltazoREG = Nothing

        '
        bExitprogram = False
        ' myErrorHandler is armed only after initError, so errors in the steps above propagate to
        ' Main's handler instead of being reported here.
        myOK = initError("B")
        On Error GoTo myErrorHandler

        ' 4 times atan(1) is pi, and mPiD180 is the factor that converts degrees to radians.
        mPI = 4 * Math.Atan(1)
        mPiD180 = mPI / 180
        myOK = myChkDelimiter(0)

        ' Writes the defaults for the header, deal and layout arrays; the ini readers in fLoad
        ' overwrite them entry by entry.
        bOK = fSetIniDefaults(True, True, True)

        bMakeable = True

        bRealNFT = False
        iDebug = -1


        ' The 64-bit library is accepted from either the system folder or the executable's folder;
        ' if both checks fail, the function shows a message and leaves with its default of False.
        Dim sSystem32path As String = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
        Dim sExePath As String = My.Application.Info.DirectoryPath

        Dim myFilePath As String
        Dim sGhostDllInSystem As String
        Dim sGhostDllBesideExe As String
        sGhostDllInSystem = myDelDouble(sSystem32path & "\gsdll64.dll")
        sGhostDllBesideExe = myDelDouble(sExePath & "\gsdll64.dll")
        bGhostFound = False
        If File.Exists(sGhostDllInSystem) Or File.Exists(sGhostDllBesideExe) Then
            bGhostFound = True
        Else
            bGhostFound = False

            MsgBox("system must be 64 bit and have gs64 installed", MsgBoxStyle.Critical, "exiting function in Handpeint.exe")
            Exit Function
        End If

        Morder = Morder & " printform initialize " & Now & vbCrLf

        bHGF7 = False
        bHGF8 = False
        myRoutine = "successfully out of fInitialize"
        fInitialize = True
        Exit Function
' Retry resumes at the failing line and Ignore at the next one; Abort falls through to Exit
' Function with fInitialize still False.
myErrorHandler:
        myRoutine = "fInitialize"
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & Morder, myBTN, "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
        Exit Function
    End Function
    ''' <summary>
    ''' Decides where the ini file comes from, reads all its sections, checks the per-count page
    ''' tables and turns the layout strings into flags, sizes and styles; Main reads the returned
    ''' code.
    ''' </summary>
    Private Function fLoad(ByVal bdbg As Boolean) As Int32
        '
        Dim sIniFile As String
        Dim ffAll As String
        Dim ix As Int32
        Dim ch As Char
        Dim sResponse As String
        Dim bExistsInifile As Boolean = False
        Dim bIniMissing As Boolean = False
        Dim bAllOK As Boolean
        Dim sPath As String
        Dim sTemp As String
        Dim sWarningTxt As String
        Dim iFind As Int32
        Dim bValid As Boolean
        '
        myRoutine = "fLoad"
        bIsStandAlone = False
        bIsNetHandPrint = False
        bIniNotFound = False
        bInfoTextOnce = False
        ' 9999 is only a starting value; the exits below replace it with -1 for success, 0 for a
        ' user exit or 1 for an error.
        fLoad = 9999
        On Error GoTo myErrorHandler
        bMakeable = True
        bOK = putStringsInArray(True)
        Debug.WriteLineIf(bdbg, "after call to putStringsInArray " & bOK.ToString)
        ' The executable's file time is shown as the compile time in the standalone notice.
        Dim ddt As DateTime = FileDateTime(My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe")
        Dim sCompiled As String = "HandPintPBN was compiled " & ddt.ToString("s", CultureInfo.CreateSpecificCulture("en-US"))
        Dim sVersion As String = "The current program version is " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & ", build " & My.Application.Info.Version.Revision

        ' After trimming, a command line shorter than three characters counts as none; otherwise
        ' the whole line is taken as the ini path.
        sPath = Command().Trim()

        Morder = "Function fLoad CommandLine: " & sPath & "<---"
        bGotCommand = IIf(Len(sPath) < 3, False, True)
        sStartedFrom = "nothing yet"

        ' Standalone path: with no command line, the user must confirm. Then the ini beside the
        ' executable is shown for approval, or the user picks another one through
        ' frmForIniSelection.
        If bGotCommand = False And (InStr(UCase(My.Application.Info.AssemblyName), UCase("HandPrintPBN")) > 0) Then


            bProgramCommandStringOK = False

            ix = MsgBox(sCompiled & vbCrLf & sVersion & vbCrLf & vbCrLf & "It is not normally allowed to use this program as a " & vbCrLf & _
                        "standalone application. It should be started from" & vbCrLf & _
                        "'FrontHandPrint', whereof it gets its startup " & vbCrLf & _
                        "parameters." & vbCrLf & vbCrLf & _
                        "Deals should be generated with BigDeal for Windows " & vbCrLf & _
                        "program, that can generate the random hands" & vbCrLf & _
                        "in PBN form for you." & vbCrLf & vbCrLf & _
                        "In emergency you can edit PrintPBNdata.ini" & vbCrLf & _
                        "or open another ini manually, then click on 'OK' to continue." & vbCrLf & _
                        "This will only generate postscript files ", vbOKCancel + vbInformation + vbDefaultButton2, "Do as suggested!")
            ' vbDefaultButton2 makes Cancel the default; Cancel leads to the exit label with
            ' result 0 and bExitprogram set.
            If ix = vbOK Then
                bExistsInifile = False
                sInifileWithfolder = System.Windows.Forms.Application.StartupPath & "\" & "PrintPBNdata.ini"

                ' fIsThisOK shows the file's full text and returns True only when the user answers
                ' Yes.
                If File.Exists(sInifileWithfolder) Then
                    bExistsInifile = fIsThisOK(sInifileWithfolder, True)
                    Debug.WriteLineIf(False, "using inifolder " & sInifileWithfolder)
                End If

                If Not bExistsInifile Then

                    Debug.WriteLine(" cannot find " & sInifileWithfolder)
                    bExitprogram = False
                    bIniMissing = True
                    myRoutine = "fLoad no frontend"
                    ' The loop ends when sInifileWithfolder names an existing file, or is empty
                    ' because the user chose no file.
                    Do
                        frmForIniSelection.Show()
                        sIniFile = sInifileWithfolder
                    Loop Until File.Exists(sIniFile) Or sIniFile = ""
                    frmForIniSelection.Close()

                    If sIniFile <> "" Then bExistsInifile = fIsThisOK(sIniFile, True)

                End If
                ' iFind is the 1-based position of the last backslash, so Substring(0, iFind - 1)
                ' keeps the folder without it; "D:\bos\ev\data\x.ini" gives 15 and
                ' "D:\bos\ev\data".
                If bExistsInifile Then
                    iFind = InStrRev(sIniFile, "\")
                    If iFind > 0 Then
                        FileInputPath = sIniFile.Substring(0, iFind - 1)
                        sTxtHeadArr(4) = FileInputPath
                    End If

                    sStartedFrom = "HandPrintPBN"
                Else
                    MsgBox("No ini-file was selected", MsgBoxStyle.OkOnly, "Cannot continue")
                    bIniMissing = False
                    bExitprogram = True
                    GoTo myEndprgmPS
                End If
            Else
                MsgBox("Cancel was pressed in previous msgbox", MsgBoxStyle.OkOnly, "User selected to exit")
                bIniMissing = False
                bExitprogram = True
                GoTo myEndprgmPS
            End If
        ElseIf bGotCommand = True And (InStr(UCase(My.Application.Info.AssemblyName), UCase("HandPrintPBN")) > 0) Then
            ' When there is a command line, the trimmed line is used as the ini path with no
            ' existence check here; fReadAllIniFiles reports the file if it is missing.
            sInifileWithfolder = sPath.Trim
            sStartedFrom = "FrontHandPrint"
        Else
            MsgBox("SHOULD NOT BE HERE!!!!" + vbCrLf + "My.Application.Info.AssemblyName: " + My.Application.Info.AssemblyName.ToUpper + vbCrLf + _
                    "sHandPrintExe: HandPrintPBN", MsgBoxStyle.Critical, "LOGICAL ERROR")
        End If
        ' Takes the drive part, such as "C:\"; a path shorter than three characters raises an
        ' error, which goes to myErrorHandler.
        sCurrentDrive = sInifileWithfolder.Substring(0, 3)

        Debug.WriteLineIf(bdbg, "sInifileWithfolder: " & sInifileWithfolder)

        ' Fills sTxtHeadArr, sDealInfoArr and sPrintInfoArr from the ini, keeping a default
        ' wherever an entry reads NoData.
        bReadOfAll_IniOK = fReadAllIniFiles(False)
        Debug.WriteLineIf(bdbg, "after call to fReadAllIniFiles: " & bReadOfAll_IniOK.ToString)
        '

        myFileFPin = sTxtHeadArr(5)

        ' Params(5) keeps the event name with every dash removed, so "demo-1" becomes "demo1"; the
        ' name is later copied into the PBN event field.
        Params(5) = myFileFPin
        Params(5) = Replace(Params(5), "-", "")

        Debug.WriteLineIf(bdbg, "Load FileInputPath: " & FileInputPath)
        Debug.WriteLineIf(bdbg, "Load    myFileFPin: " & myFileFPin)
        ' Must follow the ini read, because it unpacks sPrintInfoArr into the layout settings and
        ' sets iMaxDealsOnOneA4Paper, which the division call below receives.
        bOK = fDecodePageSettings()
        Debug.WriteLineIf(bdbg, "after call to fDecodePageSettings " & bOK.ToString)
        '
        bOK = fSetPageDivisionMaxPerPage(iMaxDealsOnOneA4Paper)
        Debug.WriteLineIf(bdbg, "after call to fSetPageDivisionMaxPerPage " & bOK.ToString)
        ' The division routine reads the count ByRef into a local variable only. The loop below
        ' then checks the per-count tables that the division and setup routines filled.
        bAllOK = True
        sTemp = "Error for iMaxAllowedDeals :"
        bValid = True
        ' For each deal count from 1 to 160, the maximum per sheet must be one of the fifteen
        ' allowed layout counts. Each failure clears bAllOK and appends its details to sTemp,
        ' which appears in a summary box after the loop.
        For ix = 1 To 160


            If iMaxPerA4(ix) <> 1 And iMaxPerA4(ix) <> 2 And iMaxPerA4(ix) <> 4 And iMaxPerA4(ix) <> 6 _
           And iMaxPerA4(ix) <> 8 And iMaxPerA4(ix) <> 9 And iMaxPerA4(ix) <> 12 And iMaxPerA4(ix) <> 15 _
           And iMaxPerA4(ix) <> 16 And iMaxPerA4(ix) <> 18 And iMaxPerA4(ix) <> 20 And iMaxPerA4(ix) <> 24 _
           And iMaxPerA4(ix) <> 28 And iMaxPerA4(ix) <> 32 And iMaxPerA4(ix) <> 35 Then
                bAllOK = False
                sTemp = sTemp & ix & vbCrLf & " iMaxPerA4: " & iMaxPerA4(ix) & vbCrLf & " iUsedPerA4: " & _
                                                            iUsedPerA4(ix) & vbCrLf & " iDealAmountToPageSizeIndex: " & _
                                                            iDealAmountToPageSizeIndex(ix) & vbCrLf & " iMaxDealsOnOneA4Paper: " & _
                                                            iMaxDealsOnOneA4Paper & vbCrLf & " FileInputPath: " & FileInputPath & vbCrLf & _
                                                            " myFileFPin: " & myFileFPin & vbCrLf & " sCurrentDrive: " & sCurrentDrive & vbCrLf & _
                                                            " CmdLine :" & sPath
                If bValid Then
                    MsgBox(sTemp,, "in maxalloweddeals")
                    bValid = False
                End If
            Else
                If bValid = True Then
                    bValid = False
                End If
            End If
            ' A used count above the maximum is reported separately, with its own message, for
            ' each deal count where it happens.
            If iUsedPerA4(ix) > iMaxPerA4(ix) Then
                MsgBox("Error:  " & ix & "  " & iMaxPerA4(ix) & "  " & iUsedPerA4(ix),, "Deal constants 2")
            End If
        Next ix
        Morder = "before sdealinfoarr" & vbCrLf
        If bAllOK = False Then
            MsgBox(sTemp, MsgBoxStyle.Exclamation, "Dealconstants ALL")
        End If

        myRoutine = "before sdealinfoarr(6)"
        '
        If Not sDealInfoArr(6) = "NoData" Then
            ' Deal entries 6 and 7 accept Yes or No; NoData leaves the flag at its current value.
            bCopyToDeskTop = IIf(sDealInfoArr(6) = "Yes", True, False)
        End If
        If Not sDealInfoArr(7) = "NoData" Then
            bUseInternet = IIf(sDealInfoArr(7) = "Yes", True, False)
        End If
        myRoutine = "after sdealinfoarr(7)"
        Morder = Morder & "after sdealinfoarr" & vbCrLf

        ' Placeholders only; fDealsPerA4Common later replaces both values from the per-count
        ' tables for the actual deal count.
        usedPrintData.maxPerA4 = 24
        usedPrintData.selPerA4 = 24
        Morder = Morder & "usedPrintData.maxPerA4" & vbCrLf
        '
        stdPrintData.FontTxSz = 0.3
        ' All layout sizes share the unit of Size. The symbol font is 1.375 times the 0.3 text
        ' font, which is 0.4125.
        stdPrintData.FontSySz = 1.375 * stdPrintData.FontTxSz
        stdPrintData.Indent_1 = 0.15
        stdPrintData.Indent_2 = 1.2375
        stdPrintData.Indent_3 = 2.325
        stdPrintData.lW = 0.026
        stdPrintData.Margin = 0.15
        stdPrintData.RowStep = 0.35
        stdPrintData.Size = 4.5
        stdPrintData.StSyToTx = 0.3

        ' Point-count positions sit at half-row offsets. With Margin 0.15 and RowStep 0.35, the
        ' rows fall at 3.475, 3.825 and 4.175, and the columns at 0.325, 0.675 and 1.025.
        stdPrintData.HpointNy = stdPrintData.Margin + 9.5 * stdPrintData.RowStep
        stdPrintData.HpointEWy = stdPrintData.HpointNy + stdPrintData.RowStep
        stdPrintData.HpointSy = stdPrintData.HpointNy + 2 * stdPrintData.RowStep
        stdPrintData.HpointWx = stdPrintData.Indent_1 + 0.5 * stdPrintData.RowStep
        stdPrintData.HpointNSx = stdPrintData.Indent_1 + 1.5 * stdPrintData.RowStep
        stdPrintData.HpointEx = stdPrintData.Indent_1 + 2.5 * stdPrintData.RowStep
        '          Mpoint, data card coordinates with correspondece to normal landscape layout for 'F' type card
        stdPrintData.MpointXbeg = 3.725
        stdPrintData.MpointXstep1 = 0.25
        stdPrintData.MpointXstep2 = 0.325
        stdPrintData.MpointYoffs = 0.05

        ' The O point shares the column of the N/S point count, 0.675.
        stdPrintData.OpointXcent = stdPrintData.HpointNSx
        stdPrintData.OpointYbeg = 1.5
        '
        mPl(0) = "North"
        mPl(1) = "East"
        mPl(2) = "South"
        mPl(3) = "West"
        '        
        iBW = 1
        bRealNFT = False
        Morder = Morder & "after stdprintdata" & vbCrLf
        ' Called with 160, the same deal limit as the per-count tables and the card arrays in
        ' Main.
        bOK = fResetRedimPBNarrays(160, False)


        Morder = Morder & "fLoad before selectfinish " & Now & vbCrLf
        ' mUpperM depends on whether statistics are printed: 28 with them and 27.7 without.
        If sPrintStatistics = "Yes" Then
            mUpperM = 28
        Else
            mUpperM = 27.7
        End If
        ' Suit symbol option: optColor1 gives 1, optColor2 gives 2, and optColor3 or NoData give
        ' -1. Any other value only warns and keeps the 1 set above.
        If sSuitSymbol = "optColor1" Then
            iBW = 1
        ElseIf sSuitSymbol = "optColor2" Then
            iBW = 2
        ElseIf sSuitSymbol = "optColor3" Then
            iBW = -1
        ElseIf sSuitSymbol = "NoData" Then
            iBW = -1
        Else
            MsgBox("Error in suit color selection" + vbCrLf + sSuitSymbol, MsgBoxStyle.OkOnly, "Error in inifile")
        End If
        ' Bold option: 0 bolds nothing, 1 the header, 2 the deal, and 3 or NoData both. Any other
        ' value only warns and keeps the False values from fInitialize.
        If sBoldCardHead = "0" Then
            bBLDdeal = False
            bBLDheader = False
        ElseIf sBoldCardHead = "1" Then
            bBLDheader = True
            bBLDdeal = False
        ElseIf sBoldCardHead = "2" Then
            bBLDdeal = True
            bBLDheader = False
        ElseIf sBoldCardHead = "3" Then
            bBLDheader = True
            bBLDdeal = True
        ElseIf sBoldCardHead = "NoData" Then
            bBLDheader = True
            bBLDdeal = True
        Else
            MsgBox("Error in text bolding selection" + vbCrLf + sBoldCardHead, MsgBoxStyle.OkOnly, "Error in inifile")
        End If


        OldPBNevent = "??????"
        ' The PBN event field takes the dash-free event name from Params(5).
        nPBNty.PBNevent = Params(5)

        myRoutine = "fLoad succcessfully to end"
        Debug.WriteLineIf(bdbg, myRoutine)
        fLoad = -1
        Exit Function
' Reached when the user cancels or picks no ini; bExitprogram is already True, and Main stops on
' the 0.
myEndprgmPS:
        myRoutine = "jumped out of fload via myendprgmPS"
        fLoad = 0
        Exit Function
' The code is set to 1 before asking, so Abort returns 1, while Retry or Ignore can still run on
' and set -1 or 0.
myErrorHandler:
        fLoad = 1
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & Morder, myBTN, "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
        Exit Function
    End Function
    ''' <summary>
    ''' Finds the hidden-option ini and the main ini, copies a default from aux_files when needed,
    ''' then reads the three main sections and the hidden flags. It returns True once it reaches the
    ''' end, even when the main ini is missing and only a message is shown.
    ''' </summary>
    Function fReadAllIniFiles(ByVal bdbg As Boolean) As Boolean

        Dim lpDstr As String
        Dim lpReturnedString As String
        Dim bExistsInifile As Boolean
        Dim lpFileName As String
        Dim lpFile As String
        Dim sTest As String
        Dim iRet As Int32
        Dim sDefault As String
        Dim sBugTxt As String
        Dim bReadAlsoOldIni As Boolean = False
        Dim bReadFromFolder As Boolean = False
        Dim lpFileinAUXFolder As String
        Dim lpFileToCopy As String
        Dim bDidNotExist As Boolean
        '
        fReadAllIniFiles = False
        myRoutine = "fReadAllIniFiles"

        On Error GoTo myErrInc


        iniHiddenForStandardUser = ""
        Debug.WriteLineIf(bdbg, " sbosfolder: \BOS")
        Debug.WriteLineIf(bdbg, " sbospath: " & sBOSpath)

        Debug.WriteLineIf(bdbg, " sEventFolder: \BOS\Events\")
        ' hidden information gives all legal information
        lpFileName = myDelDouble(sCurrentDrive & "\BOS\Events\" & "\HiddenForStandardUser.ini")
        ' The hidden-option file is looked for first under <drive>\BOS\Events. If it is not there,
        ' the copy in the program's aux_files folder is copied to that place, so later runs find
        ' it directly.
        lpFileToCopy = addQuotes(lpFileName, bIsOSnt4, False)
        bExistsInifile = False
        If File.Exists(lpFileToCopy) Then
            bExistsInifile = True
        Else
            lpFileName = myDelDouble(My.Application.Info.DirectoryPath & "\aux_files\HiddenForStandardUser.ini")
            lpFileinAUXFolder = addQuotes(lpFileName, bIsOSnt4, False)
            If File.Exists(lpFileinAUXFolder) Then
                bReadAlsoOldIni = True
                FileCopy(lpFileinAUXFolder, lpFileToCopy)
                bExistsInifile = True
            End If
        End If
        ' iniHiddenForStandardUser stays empty when neither copy exists, and the File.Exists test
        ' further down then skips the hidden flags.
        If bExistsInifile Then
            iniHiddenForStandardUser = lpFileToCopy
        End If

        ' From here on, lpFileinAUXFolder holds the requested ini path and lpFileToCopy holds the
        ' program's own PrintPBNdata.ini in aux_files.
        lpFileinAUXFolder = sInifileWithfolder
        lpFileName = myDelDouble(My.Application.Info.DirectoryPath & "\aux_files\PrintPBNdata.ini")
        lpFileToCopy = addQuotes(lpFileName, bIsOSnt4, False)

        ' Only with bProgramCommandStringOK set is a missing requested ini replaced by the
        ' program's copy; otherwise the later check finds it missing and reports it.
        If bProgramCommandStringOK Then
            If File.Exists(lpFileToCopy) And Not (File.Exists(lpFileinAUXFolder)) Then
                FileCopy(lpFileToCopy, lpFileinAUXFolder)
                bDidReadFromProgramFolder = True
            ElseIf Not File.Exists(lpFileinAUXFolder) Then
                MsgBox("Ini-files were not found in " & vbCrLf & _
                        "BOS\EVENT\eventname\Dump path nor in" & vbCrLf & _
                        "BOS\Other_program\aux_files directory," & vbCrLf & _
                        "that is we searched for:" & vbCrLf & _
                        lpFileinAUXFolder & vbCrLf & lpFileToCopy, MsgBoxStyle.Critical, "ini-file was not found")
                bIniNotFound = True
            Else

            End If
        End If
        lpFile = lpFileinAUXFolder

        ' Order matters: the header reader resizes lpKey and lpStr, and the deal reader then fills
        ' lpKey without resizing, relying on that size.
        If File.Exists(lpFile) Then
            bDidReadFromProgramFolder = False
            bOK = fReadIniHandPrintHeaderData(lpFile)
            sBugTxt = "----------------------headers------------------" & vbCrLf
            ' The three key/value loops only build debug text, with bounds 10, 8 and 11, and that
            ' text is written out only when bdbg is True.
            For iRet = 1 To 10
                sBugTxt = sBugTxt & iRet & " " & lpKeyHandRecordHeader(iRet) & " " & lpDataHandRecordHeader(iRet) & vbCrLf
            Next iRet
            sBugTxt = sBugTxt & vbCrLf & "---------------deals----------------------------" & vbCrLf
            bOK = fReadIniHandPrintAmountData(lpFile)
            For iRet = 1 To 8
                sBugTxt = sBugTxt & iRet & " " & lpKeyHandRecordDeals(iRet) & " " & lpDataHandRecordDeals(iRet) & vbCrLf
            Next
            sBugTxt = sBugTxt & vbCrLf & "----------------layout---------------------------" & vbCrLf
            bOK = fReadIniHandPrintPrintLayOutOptions(lpFile)
            For iRet = 1 To 11
                sBugTxt = sBugTxt & iRet.ToString & " " & lpKeyLayoutRecords(iRet) & " " & lpDataLayoutRecords(iRet) & vbCrLf
            Next
            Debug.WriteLineIf(bdbg, "from inifile" & vbCrLf & sBugTxt)

            If File.Exists(iniHiddenForStandardUser) Then
                bOK = fReadHiddenForStandardUser()

            End If


        Else
            MsgBox("iniHPevent " & lpFile & "file is necessary" & vbCrLf & "but does not exist", MsgBoxStyle.Critical, "why??? ")

        End If

        '         
        fReadAllIniFiles = True
        myRoutine = "successfully out of fReadAllIniFiles"
        Exit Function
' Retry resumes at the failing line and Ignore at the next one; Abort leaves with the result still
' False.
myErrInc:
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)

        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

        Exit Function
    End Function
    ''' <summary>
    ''' Maps an allowed per-sheet count to a layout index from 0 to 14 and calls the matching
    ''' division routine. Counts 35, 32, 28, 24, 16 and 8 have their own routines, and the rest
    ''' share fSetPageDivisionOther. Any other count only warns, and only when bHandPrintDefault is
    ''' set. Reaching the end returns True whatever the called routine returned.
    ''' </summary>
    Public Function fSetPageDivisionMaxPerPage(ByRef iMaxOnA4_spd As Int32) As Boolean
        Dim iMax As Int32
        Dim iIndex As Int32

        On Error GoTo myErrorHandler
        iMax = iMaxOnA4_spd
        fSetPageDivisionMaxPerPage = False
        myRoutine = "start of setpagedivision, where iMaxOnA4_spd=" & iMax

        If iMax = 35 Then
            iIndex = 14
            bOK = fSetPageDivision35(iMax, iIndex)
        ElseIf iMax = 32 Then
            iIndex = 13
            bOK = fSetPageDivision32(iMax, iIndex)
        ElseIf iMax = 28 Then
            iIndex = 12
            bOK = fSetPageDivision28(iMax, iIndex)
        ElseIf iMax = 24 Then
            iIndex = 11
            bOK = fSetPageDivision24(iMax, iIndex)
        ElseIf iMax = 20 Then
            iIndex = 10
            bOK = fSetPageDivisionOther(iMax, iIndex)
        ElseIf iMax = 18 Then
            iIndex = 9
            bOK = fSetPageDivisionOther(iMax, iIndex)
        ElseIf iMax = 16 Then
            iIndex = 8
            bOK = fSetPageDivision16(iMax, iIndex)
        ElseIf iMax = 15 Then
            iIndex = 7
            bOK = fSetPageDivisionOther(iMax, iIndex)
        ElseIf iMax = 12 Then
            iIndex = 6
            bOK = fSetPageDivisionOther(iMax, iIndex)
        ElseIf iMax = 9 Then
            iIndex = 5
            bOK = fSetPageDivisionOther(iMax, iIndex)
        ElseIf iMax = 8 Then
            iIndex = 4
            bOK = fSetPageDivision08(iMax, iIndex)
        ElseIf iMax = 6 Then
            iIndex = 3
            bOK = fSetPageDivisionOther(iMax, iIndex)
        ElseIf iMax = 4 Then
            iIndex = 2
            bOK = fSetPageDivisionOther(iMax, iIndex)
        ElseIf iMax = 2 Then
            iIndex = 1
            bOK = fSetPageDivisionOther(iMax, iIndex)
        ElseIf iMax = 1 Then
            iIndex = 0
            bOK = fSetPageDivisionOther(iMax, iIndex)
        Else
            If bHandPrintDefault Then
                MsgBox("Manualselection input value= " & iMax & vbCrLf & _
                       "This is not allowed, please " & vbCrLf & _
                       "check 'print.ini' file!", MsgBoxStyle.Critical, "fSetPageDivision")
            End If
        End If
        myRoutine = "Successfully out of fsetpagedivision, where iMaxOnA4_spd=" & iMax
        Return True
' Only a runtime error lands here, giving False, and myRoutine keeps the count for later messages.
myErrorHandler:
        myRoutine = "error in fsetpagedivision, where iMaxOnA4_spd=" & iMax

        Return False
    End Function
    ''' <summary>
    ''' Reads the layout section into sPrintInfoArr: key i, counted from 1, fills entry i - 1. An
    ''' entry that reads NoData keeps its default, except entry 0, which takes NoData as its value.
    ''' </summary>
    Public Function fReadIniHandPrintPrintLayOutOptions(ByRef fi As String) As Boolean
        Dim ix As Int32
        Dim iNrOfFields As Int32

        iNrOfFields = 1 + UBound(sPrintInfoArr)
        myRoutine = "fReadIniHandPrintPrintLayOutOptions " & iNrOfFields
        myroutine2 = myRoutine
        On Error GoTo myErrorHandler

        ' Preserve keeps sPrintInfoArr at its current size, because iNrOfFields - 1 is already its
        ' upper bound. The key and value buffers gain one slot, so indexes 1 to iNrOfFields fit.
        ReDim Preserve lpKey(iNrOfFields), lpStr(iNrOfFields), lpDataLayoutRecords(iNrOfFields), sPrintInfoArr(iNrOfFields - 1)
        fReadIniHandPrintPrintLayOutOptions = False
        '
        lpFile = fi
        ' The section name is stored without its brackets in the global seStr; myGetPrivateProfile
        ' uses it together with lpFile and lpKey.
        seStr = "[LayoutTags]"
        seStr = seStr.Replace("[", "")
        seStr = seStr.Replace("]", "")
        If File.Exists(lpFile) Then
            For ix = 1 To iNrOfFields
                lpKey(ix) = lpKeyLayoutRecords(ix)
            Next ix
            myOK = myGetPrivateProfile(iNrOfFields)
            For ix = 1 To iNrOfFields
                ' Values are trimmed before they are compared with NoData, so padded entries still
                ' match.
                lpDataLayoutRecords(ix) = Trim(lpStr(ix))
            Next ix
            For ix = 1 To iNrOfFields
                If lpDataLayoutRecords(ix) <> "NoData" Then
                    sPrintInfoArr(ix - 1) = lpDataLayoutRecords(ix)
                End If
                If lpDataLayoutRecords(1) = "NoData" Then
                    sPrintInfoArr(0) = lpDataLayoutRecords(1)
                End If
            Next ix

        Else
            ' With the file missing, every layout entry keeps its default from fSetIniDefaults.
            MsgBox("INI-file:" & vbCrLf & lpFile & vbCrLf & "was not found!", MsgBoxStyle.Exclamation, "Not Found")
        End If
        myRoutine = "successfully out of fReadIniHandPrintPrintLayOutOptions "
        Exit Function
myErrorHandler:
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & myRoutine, myBTN, "VELTAZO informs error in: " & myroutine2)

        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

        Exit Function
    End Function
    ''' <summary>
    ''' Reads the header section into sTxtHeadArr in the same way, with key i filling entry i - 1
    ''' and NoData keeping the default. It then turns entry 9 into the add-event and add-date flags.
    ''' </summary>
    Public Function fReadIniHandPrintHeaderData(ByRef fi As String) As Boolean
        Dim ix As Int32
        Dim iNrOfFields As Int32
        iNrOfFields = 1 + UBound(sTxtHeadArr)
        myRoutine = "fReadIniHandPrintHeaderData"
        myroutine2 = myRoutine
        ' This is the only section reader that resizes lpKey and lpStr, so it must run before
        ' fReadIniHandPrintAmountData.
        ReDim Preserve lpKey(iNrOfFields), lpStr(iNrOfFields), lpKeyHandRecordHeader(iNrOfFields), lpDataHandRecordHeader(iNrOfFields), lpDataHandRecordHeaderPG(iNrOfFields)
        On Error GoTo myErrorHandler
        '
        fReadIniHandPrintHeaderData = False
        lpFile = fi
        seStr = "[PrintHeaderTags]"

        seStr = seStr.Replace("[", "")
        seStr = seStr.Replace("]", "")
        If File.Exists(lpFile) Then
            ' myroutine2 records how far the reading got, and the error handler shows it as its
            ' message title.
            myroutine2 = myRoutine & " came to -1 "
            For ix = 1 To iNrOfFields
                lpKey(ix) = lpKeyHandRecordHeader(ix)
            Next ix
            myOK = myGetPrivateProfile(iNrOfFields)
            myroutine2 = myRoutine & " came to 0   " & iNrOfFields
            For ix = 1 To iNrOfFields
                lpDataHandRecordHeader(ix) = Trim(lpStr(ix))
            Next ix
            myroutine2 = myRoutine & " came to 1 "
            For ix = 1 To iNrOfFields
                myroutine2 = myRoutine & " came to in   ii=" & ix
                If lpDataHandRecordHeader(ix) <> "NoData" Then
                    sTxtHeadArr(ix - 1) = lpDataHandRecordHeader(ix)
                Else
                    ' A NoData value for entry 7 is forced to "0" instead of keeping its default
                    ' empty string.
                    If ix = 8 Then
                        sTxtHeadArr(7) = "0"
                    End If
                End If
                myroutine2 = myRoutine & " came to out   ii=" & ix
            Next ix
            myroutine2 = myRoutine & " came to 4 " & sTxtHeadArr(9) & "  " & iNrOfFields
            ' 1 sets the event flag, 2 the date flag, 3 both and 0 neither; 1 and 2 leave the
            ' other flag as it was. Any other value only warns.
            If sTxtHeadArr(9) = "1" Then
                bAddEvent = True
            ElseIf sTxtHeadArr(9) = "2" Then
                bAddDate = True
            ElseIf sTxtHeadArr(9) = "3" Then
                bAddEvent = True
                bAddDate = True
            ElseIf sTxtHeadArr(9) = "0" Then
                bAddEvent = False
                bAddDate = False
            Else
                MsgBox("ini error in 'fReadIniHandPrintHeaderData'" & vbCrLf & _
                       sTxtHeadArr(9), MsgBoxStyle.Critical, "routine freadiniheadprintdata")
            End If
        Else
            MsgBox("INI-file:" & vbCrLf & lpFile & vbCrLf & "was not found!", MsgBoxStyle.Exclamation, "Not Found")
        End If
        '
        fReadIniHandPrintHeaderData = True
        myRoutine = "successfully out of freadiniheadprintdata "
        Exit Function
myErrorHandler:
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & myRoutine, myBTN, "VELTAZO informs error in: " & myroutine2)

        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

        Exit Function
    End Function
    ''' <summary>
    ''' Reads the deal-number section, sized from sDealInfoArr, into lpDataHandRecordDeals. It
    ''' writes lpKey without resizing, so it relies on the header reader having run first.
    ''' </summary>
    Public Function fReadIniHandPrintAmountData(ByRef fi As String) As Boolean
        Dim iNrOfFields As Int32
        Dim x As Int32
        ' was PrintPageSizes previously
        iNrOfFields = 1 + UBound(sDealInfoArr)
        myRoutine = "fReadIniHandPrintAmountData"
        On Error GoTo myErrorHandler
        fReadIniHandPrintAmountData = False
        '
        lpFile = fi
        seStr = "[DealNumberTags]"
        seStr = seStr.Replace("[", "")
        seStr = seStr.Replace("]", "")
        ' A missing file is skipped without a message here and the function still returns True,
        ' leaving sDealInfoArr at its defaults.
        If File.Exists(lpFile) Then
            For x = 1 To iNrOfFields
                lpKey(x) = lpKeyHandRecordDeals(x)
            Next x

            myOK = myGetPrivateProfile(iNrOfFields)
            For x = 1 To iNrOfFields
                lpDataHandRecordDeals(x) = Trim(lpStr(x))
            Next x
            ' if first data field is not nodata then all data field essentially have data
            If Not lpDataHandRecordDeals(1) = "NoData" Then
                For x = 1 To iNrOfFields
                    sDealInfoArr(x - 1) = lpDataHandRecordDeals(x)
                Next x
            End If
        End If
        fReadIniHandPrintAmountData = True
        myRoutine = "successfully out of fReadIniHandPrintAmountData"

        Exit Function
myErrorHandler:
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)

        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

        Exit Function
    End Function
    ''' <summary>
    ''' Rotates every deal string in a range so its hands start with North. With bSubSet, the range
    ''' comes from deal entries 1 and 2 as 1-based numbers, so 1 and 24 give indexes 0 to 23;
    ''' otherwise it is 0 to Count - 1. Returns -1 on success and Nothing, which is 0, after an
    ''' error.
    ''' </summary>
    Public Function normalizeAll(ByRef Count As Int32, Optional ByVal bSubSet As Boolean = False) As Int32
        Dim ix As Int32
        Dim iLo As Int32
        Dim iHi As Int32
        Dim bDb As Boolean = False
        '
        On Error GoTo 0
        On Error GoTo eN_all_Error
        '
        Debug.WriteLineIf(bDb, "normalize all sDealInfoArr(1): " & sDealInfoArr(1) & "  sDealInfoArr(2): " & sDealInfoArr(2))
        If bSubSet Then
            iLo = CInt(sDealInfoArr(1)) - 1
            iHi = CInt(sDealInfoArr(2)) - 1
            ' ReDim Preserve keeps the existing strings while shrinking or extending mPBNdeal to
            ' the top index of the range; the other branch keeps one more slot, at index Count.
            ReDim Preserve mPBNdeal(iHi)
        Else
            iLo = 0
            iHi = Count - 1
            ReDim Preserve mPBNdeal(Count)
        End If
        '
        For ix = iLo To iHi
            Debug.WriteLineIf(bDb, "in normalize all before ii: " & ix.ToString & "  " & mPBNdeal(ix))
            ' fNormalizeOneDeal has no handler of its own, so an error in it lands in eN_all_Error
            ' and stops the loop at that deal.
            mPBNdeal(ix) = fNormalizeOneDeal(mPBNdeal(ix))
            Debug.WriteLineIf(bDb, "in normalize all after  ii: " & ix.ToString & "  " & mPBNdeal(ix))
        Next ix
        Debug.WriteLineIf(bDb, "normalize all OK")
        Return -1
eN_all_Error:
        Debug.WriteLineIf(bDb, "error in normalize all, ii: " & ix.ToString)
        Return Nothing
    End Function
    ''' <summary>
    ''' Rewrites a PBN deal string so its hand list starts with North. ix1 is the position of the
    ''' letter before the first colon, and that letter is replaced by N. The four 16-character hands
    ''' after it, each 13 cards plus three dots and separated by single spaces (67 characters in
    ''' all), are then reordered.
    ''' </summary>
    Function fNormalizeOneDeal(ByRef pbn_in As String) As String
        Dim ixl As Int32
        Dim ix As Int32
        Dim iStart As Int32
        Dim ix1 As Int32
        Dim ix2 As Int32
        Dim aHd(3) As String
        Dim Ip As Int32
        Dim testDirection As String
        '
        On Error GoTo 0
        Dim wantDirection As String = "NESW"
        testDirection = pbn_in
        ' find first direction marker and convert to 'N'    [N:...][E:1]
        ix1 = InStr(testDirection, ":") - 1
        ' Ip is 5 minus the letter's place in NESW: N gives 4, E 3, S 2 and W 1. (k + Ip) Mod 4
        ' then picks hands so that North comes first. "E:" lists E S W N and gives Ip = 3, so the
        ' new order is aHd(3) aHd(0) aHd(1) aHd(2), which is N E S W.
        Ip = 5 - (InStr(wantDirection, Mid(testDirection, ix1, 1)))
        Mid(testDirection, ix1, 1) = "N"
        ' evaluate anchor point for each hand
        iStart = ix1 + 2
        ' Each hand starts 17 characters after the previous one: 16 characters plus one space.
        aHd(0) = Mid(testDirection, iStart, 16)
        aHd(1) = Mid(testDirection, 17 + iStart, 16)
        aHd(2) = Mid(testDirection, 34 + iStart, 16)
        aHd(3) = Mid(testDirection, 51 + iStart, 16)
        ' collect in desired order
        Mid(testDirection, iStart, 67) = aHd((0 + Ip) Mod 4) & " " & aHd((1 + Ip) Mod 4) _
                     & " " & aHd((2 + Ip) Mod 4) & " " & aHd((3 + Ip) Mod 4)

        fNormalizeOneDeal = testDirection

    End Function
    ''' <summary>
    ''' Fills the page counts for the print range. For each size index, iPagesNeeded is a ceiling
    ''' division of the deal count by that size's capacity, and jPagesUsed does the same with the
    ''' chosen per-sheet count. For example, 24 deals at 4 per sheet give 1 + 23 \ 4 = 6 pages, and
    ''' zero deals still give 1 page, because -1 \ n is 0.
    ''' </summary>
    Public Function fDealsPerA4Common(ByVal bALL) As Boolean
        Dim sStep As String
        Dim mShowMSG As String
        Dim imtp As Int32

        On Error GoTo myErrorHandler
        sStep = "1"
        If bALL Then
            iDealAmount = 1 + CShort(sDealInfoArr(2)) - CShort(sDealInfoArr(1))
        Else
            iDealAmount = 1 + CShort(sDealInfoArr(4)) - CShort(sDealInfoArr(3))
        End If
        '
        iDealAmount = 1 + CShort(sDealInfoArr(4)) - CShort(sDealInfoArr(3))
        For imtp = 0 To iPagesNeeded.GetUpperBound(0)
            iPagesNeeded(imtp) = 1 + (iDealAmount - 1) \ iMaxDealCountOnA4(imtp)
        Next imtp
        bManualSelection = False
        sStep = "fDealsPerA4Common  " & bHandPrintDefault & "   " & bFrontKGBhandPrint
        ' The deal count indexes the per-count tables, whose bounds are 0 to 160; a larger count
        ' raises an error, the handler below catches it, and the result stays False.
        pIndexToPageSize = iDealAmountToPageSizeIndex(iDealAmount)
        jPagesUsed = 1 + (iDealAmount - 1) \ iMaxDealsOnOneA4Paper
        usedPrintData.selPerA4 = iUsedPerA4(iDealAmount)
        usedPrintData.maxPerA4 = iMaxPerA4(iDealAmount)

        mShowMSG = "pIndexToPageSize: " & pIndexToPageSize & vbCrLf
        mShowMSG = mShowMSG & "JPagesUsed: " & jPagesUsed & vbCrLf
        mShowMSG = mShowMSG & "iUsedPerA4(iDealAmount): " & iUsedPerA4(iDealAmount) & vbCrLf
        mShowMSG = mShowMSG & "iMaxPerA4(iDealAmount): " & iMaxPerA4(iDealAmount) & vbCrLf
        mShowMSG = mShowMSG & "iDealAmount: " & iDealAmount & vbCrLf
        mShowMSG = mShowMSG & "iMaxDealsOnOneA4Paper: " & iMaxDealsOnOneA4Paper
        sStep = "3a"

        myRoutine = "fdealsperA4common succesfull exit from the routine"
        Return True
' Shows the step reached, then leaves with the default result of False.
myErrorHandler:
        MsgBox("some error occured in fDealsperA4Common:" & vbCrLf & sStep, MsgBoxStyle.OkOnly, "error")
    End Function
    ''' <summary>
    ''' Allocates and fills four parallel tables, indexes 0 to 17, giving the width, height, deals
    ''' per sheet and a letter for each page size. Indexes 1 to 15 rise from 1 to 35 deals per
    ''' sheet; 16 and 17 are alternative sizes for 15 and 18 deals, and index 0 repeats the 24-deal
    ''' size of index 12.
    ''' </summary>
    Public Function fSetSizes() As Boolean
        ReDim dXsizeCM(17), dYsizeCM(17), iPagesNeeded(17), iMaxDealCountOnA4(17), sDefFormat(17)


        dXsizeCM(0) = 4.5
        dYsizeCM(0) = 4.5
        iMaxDealCountOnA4(0) = 24
        sDefFormat(0) = "X"c

        dXsizeCM(1) = 18
        dYsizeCM(1) = 18
        iMaxDealCountOnA4(1) = 1
        sDefFormat(1) = "P"c

        dXsizeCM(2) = 18
        dYsizeCM(2) = 13.5
        iMaxDealCountOnA4(2) = 2
        sDefFormat(2) = "P"c

        dXsizeCM(3) = 14
        dYsizeCM(3) = 9
        iMaxDealCountOnA4(3) = 4
        sDefFormat(3) = "L"c

        dXsizeCM(4) = 9
        dYsizeCM(4) = 9
        iMaxDealCountOnA4(4) = 6
        sDefFormat(4) = "X"c

        dXsizeCM(5) = 9.7
        dYsizeCM(5) = 6.8
        iMaxDealCountOnA4(5) = 8
        sDefFormat(5) = "P"c

        dXsizeCM(6) = 9
        dYsizeCM(6) = 6
        iMaxDealCountOnA4(6) = 9
        sDefFormat(6) = "L"c

        dXsizeCM(7) = 7
        dYsizeCM(7) = 6
        iMaxDealCountOnA4(7) = 12
        sDefFormat(7) = "L"c

        dXsizeCM(8) = 6.1
        dYsizeCM(8) = 5.4
        iMaxDealCountOnA4(8) = 15
        sDefFormat(8) = "X"c

        ' Index 16 pairs with index 8: both hold 15 deals per sheet, with a different width and
        ' height.
        dXsizeCM(16) = 5.6
        dYsizeCM(16) = 6
        iMaxDealCountOnA4(16) = 15
        sDefFormat(16) = "X"c

        dXsizeCM(9) = 7
        dYsizeCM(9) = 4.5
        iMaxDealCountOnA4(9) = 16
        sDefFormat(9) = "L"c

        dXsizeCM(10) = 6.5
        dYsizeCM(10) = 4.5
        iMaxDealCountOnA4(10) = 18
        sDefFormat(10) = "X"c

        dXsizeCM(17) = 4.7
        dYsizeCM(17) = 6
        iMaxDealCountOnA4(17) = 18
        sDefFormat(17) = "X"c

        dXsizeCM(11) = 5.6
        dYsizeCM(11) = 4.5
        iMaxDealCountOnA4(11) = 20
        sDefFormat(11) = "L"c

        dXsizeCM(12) = 4.5
        dYsizeCM(12) = 4.5
        iMaxDealCountOnA4(12) = 24
        sDefFormat(12) = "X"c

        dXsizeCM(13) = 4.8
        dYsizeCM(13) = 3.8
        iMaxDealCountOnA4(13) = 28
        sDefFormat(13) = "P"c

        dXsizeCM(14) = 4.8
        dYsizeCM(14) = 3.4
        iMaxDealCountOnA4(14) = 32
        sDefFormat(14) = "P"c

        dXsizeCM(15) = 3.8
        dYsizeCM(15) = 3.8
        iMaxDealCountOnA4(15) = 35
        sDefFormat(15) = "P"c

        fSetSizes = True
    End Function
    ''' <summary>
    ''' Requires &lt;input folder&gt;\&lt;event name&gt;.kbl. Without it, the function shows a
    ''' message and returns False, which ends Main; with it, the function parses the file and
    ''' computes the optimum results.
    ''' </summary>
    Public Function fReadMakeable(ByVal bdbg As Boolean) As Boolean
        Dim ir As Int32
        Dim sMemo As String
        Dim iHandle As Int32

        Dim lpFileName As String = FileInputPath + "\" + myFileFPin + ".kbl"
        ' The path is built from myFileFPin, and any doubled "#1#1" is collapsed to one, so
        ' demo#1#1.kbl becomes demo#1.kbl.
        Dim lpFile As String = myDelDouble(lpFileName)


        '
        lpFile = lpFile.Replace("#1#1", "#1")

        If File.Exists(lpFile) Then
            fReadMakeable = True
        Else
            fReadMakeable = False
            MsgBox("Cannot continue without existing makeable file " & vbCrLf & lpFile, MsgBoxStyle.Critical, "exiting Handprint")
            GoTo mmExitFucn
        End If
        If bdbg Then
            Debug.Print("makeable file: " & lpFile)
        End If
        bOK = myParseMakeable_contractsVELTAZO(lpFile, True, False)
        '
        bOK = fCalcOptimumResultVer2011()
        ' With the hidden SaveOptimumCompare flag on, the two other calculations also run, and a
        ' table of all three results replaces any earlier OptimumCompare.txt in the dump folder.
        If bSaveOptimumCompare Then
            bOK = fCalcOptimumResultVer2010()
            bOK = fCalcOptimumResultVer2011temp()
            sMemo = Params(5) & vbCrLf
            sMemo = sMemo & "deal ver2010   ver2011temp    ver2011" & vbCrLf
            ' Deals 1 to 99 are listed, skipping those marked "not calc."; Right pads the number
            ' to two digits (ir = 4 gives 05) and right-aligns the three results in columns of 6,
            ' 12 and 12 characters.
            For ir = 0 To 98
                If Not sOptimum(ir) = "not calc." Then
                    sMemo = sMemo & Right("00" & (ir + 1), 2) & _
                                    "  " & Right("          " & sOptimumVer2010(ir), 6) & _
                                    Right("                " & sOptimumVer2011Temp(ir), 12) & _
                                    Right("                " & sOptimum(ir), 12) & vbCrLf
                End If
            Next ir
            Dim lpFileNameCompare As String = sFileEventDumpPath & "\OptimumCompare.txt"
            Dim strToFileNameCompare As String = myDelDouble(lpFileNameCompare)

            iHandle = FreeFile()

            If File.Exists(strToFileNameCompare) Then
                Kill(strToFileNameCompare)
            End If
            FileOpen(iHandle, strToFileNameCompare, OpenMode.Output)
            PrintLine(iHandle, sMemo)
            FileClose(iHandle)
        End If
mmExitFucn:
    End Function
    ''' <summary>
    ''' Writes the defaults that the ini readers keep for NoData entries; each flag selects one of
    ''' the three arrays, while the desktop array is always reset.
    ''' </summary>
    Private Function fSetIniDefaults(ByRef bHeader As Boolean, ByRef bDeal As Boolean, ByRef bPrint As Boolean) As Boolean
        Dim interNet As Boolean
        myRoutine = "in to fSetIniDefaults"
        If bHeader Then
            sTxtHeadArr(0) = "text for first row left"
            sTxtHeadArr(1) = "text for first row right"
            sTxtHeadArr(2) = "text for second row left"
            sTxtHeadArr(3) = "text for second row right"

            sTxtHeadArr(4) = "\duplimate\bos\demo\data"

            sTxtHeadArr(5) = "demo#1"
            sTxtHeadArr(6) = ""
            sTxtHeadArr(7) = ""
            sTxtHeadArr(8) = "C:windows\system32\gsdll64.dll"


            ' 3 means both the event and the date are added, as fReadIniHandPrintHeaderData
            ' decodes it.
            sTxtHeadArr(9) = "3"
        End If

        If bDeal Then
            ' Entries 1 and 2 are the range that fDealsPerA4Common uses with bALL and that
            ' normalizeAll uses for a subset; entries 3 and 4 are the range Main prints, here 1 to
            ' 24.
            sDealInfoArr(0) = 160
            sDealInfoArr(1) = "1"
            sDealInfoArr(2) = 160
            sDealInfoArr(3) = "1"

            sDealInfoArr(4) = "24"
            sDealInfoArr(5) = "24"

            sDealInfoArr(6) = "No"
            sDealInfoArr(7) = "No"

        End If

        If bPrint Then
            ' Entries follow fDecodePageSettings: NoData in entry 1 means no user setting, so
            ' entry 7, 35, becomes the per-sheet count, and "3" in entry 8 bolds both the header
            ' and the deal.
            sPrintInfoArr(0) = "No"
            sPrintInfoArr(1) = "NoData"
            sPrintInfoArr(2) = "Yes"
            sPrintInfoArr(3) = "Yes"
            sPrintInfoArr(4) = "Yes"
            sPrintInfoArr(5) = "optColor1"
            sPrintInfoArr(6) = "Yes"
            sPrintInfoArr(7) = "35"
            sPrintInfoArr(8) = "3"
            sPrintInfoArr(9) = "No"
            sPrintInfoArr(10) = "Yes"

        End If
        '
        interNet = True

        sDeskTopInfoArr(0) = "Yes"
        sDeskTopInfoArr(1) = "Yes"
        sDeskTopInfoArr(2) = "Yes"

        sDeskTopInfoArr(3) = "Yes"
        sDeskTopInfoArr(4) = "Yes"

        sDeskTopInfoArr(5) = "NoData"
        sDeskTopInfoArr(6) = "NoData"
        sDeskTopInfoArr(7) = "NoData"

        fSetIniDefaults = True
        myRoutine = "out of fSetIniDefaults"
        Exit Function
    End Function
    ''' <summary>
    ''' Writes the loaded deals to one other format, chosen by an index into the parallel format
    ''' arrays. A .dlm entry returns True at once, an existing .pbn target is kept, and index -1
    ''' creates the target as a copy of the .pbn file. Otherwise the PBN data can be reread first,
    ''' the writer for the format index is called, and the collections can be cleared afterwards.
    ''' </summary>
    Private Function fCopyToFormats(ByRef IndextoArrayForfiles As Int32, ByRef bReadPBNctf As Boolean, ByRef bClearCollection As Boolean) As Boolean
        Dim bDone As Boolean
        Dim iDum As Int32
        Dim strFile1 As String
        Dim iOutFileIndex As Int32
        Dim sExtension As String
        Dim iAOfarray As Int32
        Dim bCheckBoardNumbers As Boolean
        '
        ' when you do manual selection of deals from set of deals, then test data exists only for selected deals
        ' but when you do lin-lines or line changes function RDPBN alters mDealNo(Ncompass) and such vars, based on
        ' testdata lines in pbn-file, therefore functions like myGenerateLinOld will not work!
        '
        MsgBox("not needed function fCopyToFormats" & vbCrLf & "still kept in memory for future",, "Info copytoformats")
        fCopyToFormats = False
        On Error GoTo myErrorHandler
        myRoutine = "start of fCopyToFormats"
        fCopyToFormats = False
        If sArrayForOtherFormats(IndextoArrayForfiles) = ".dlm" Then
            fCopyToFormats = True
            Exit Function
        End If

        bEndPosition = False
        fCopyToFormats = False
        iOutFileIndex = iArrayForOtherFormats(IndextoArrayForfiles)
        myRoutine = "before Params(5) fCopyToFormats "
        myFileFP = Params(5)
        myRoutine = "before FileInputPath fCopyToFormats "
        ' The target path is the input folder plus the base name plus the extension of the chosen
        ' entry.
        myFileOut = myDelDouble(FileInputPath & "\" & myFileFP & sArrayForOtherFormats(IndextoArrayForfiles))
        myRoutine = "myFileOut= " & myFileOut
        If File.Exists(myFileOut) And sArrayForOtherFormats(IndextoArrayForfiles) = ".pbn" Then
            myRoutine = "'file existed' 'no copy done for PBN' in fCopyToFormats"
            fCopyToFormats = True
        Else
            myRoutine = "After file existed in fCopyToFormats"
            If iOutFileIndex = -1 Then
                ' make .lin-file
                strFile1 = myDelDouble(FileInputPath & "\" & myFileFP & ".pbn")
                If File.Exists(strFile1) Then
                    If File.Exists(myFileOut) Then
                        Kill(myFileOut)
                    End If
                    FileCopy(strFile1, myFileOut)
                    myRoutine = "pbn copied and renamed lin in fCopyToFormats"
                    fCopyToFormats = True
                    GoTo myEndofmycopy
                Else
                    MsgBox("Cannot copy to .lin-file type because corresponding .pbn file does not exist", MsgBoxStyle.Critical, "Error continuing with other files")
                    ' A missing .pbn file jumps into the error handler, which shows its Retry,
                    ' Ignore or Abort box.
                    GoTo myErrorHandler
                End If
            End If
            myRoutine = "after file index=-1 fCopyToFormats"
            MyStarted = True
            ' Rereading clears all PBN state before rdPBN, so data from the previous format run
            ' does not carry over, and board numbers are checked again.
            If bReadPBNctf Then
                myOK = myResetAll(False)
                myOK = myZeroPBN()
                myOK = myZeroOldPBN()
                myOK = myZeroPBNty()

                myOK = rdPBN(False, True)

                bCheckBoardNumbers = myCheckPBNboardNumbers()
            End If

            myRoutine = "before long 'if then' in fCopyToFormats, index=" & iOutFileIndex

            If iOutFileIndex = -1 Then
            ElseIf iOutFileIndex = 0 Then
                myOK = svWinDuplimat(True)
            ElseIf iOutFileIndex = 1 Then
                iDum = -1
                myOK = svNewDuplimat(iDum)
            ElseIf iOutFileIndex = 2 Or iOutFileIndex = 3 Then
                myOK = svMicroBridge()
            ElseIf iOutFileIndex = 4 Then
                myOK = svCBF()
            ElseIf iOutFileIndex = 5 Then
                iDum = 1
                myOK = svPBN(iDum)
            ElseIf iOutFileIndex = 6 Or iOutFileIndex = 7 Then
                myOK = svQ_bridge()
            ElseIf iOutFileIndex = 9 Then
                myOK = svOxf_bridge()
            ElseIf iOutFileIndex = 10 Then
                myOK = svMVP_bridge()
            ElseIf iOutFileIndex = 11 Then
                myOK = svMeadow()
            ElseIf iOutFileIndex = 12 Then
                iDum = 0
                myOK = svNewDuplimat(iDum)
            ElseIf iOutFileIndex = 13 Then
                iDum = 1
                myOK = svNewDuplimat(iDum)
            ElseIf iOutFileIndex = 15 Then
                myOK = svBridgeBaronPPL()
            ElseIf iOutFileIndex = 18 Then
                myOK = svCommaSeparated()
            ElseIf iOutFileIndex = 19 Then
                sExtension = "hnd"
                myOK = svBridgeBuffVisualDeal(sExtension)
            ElseIf iOutFileIndex = 20 Then
                sExtension = "hlb"
                myOK = svBridgeBuffVisualDeal(sExtension)
                ' for future programs
            ElseIf iOutFileIndex = 25 Then
                sExtension = "txt"
                myOK = svDeepFinesse(sExtension)
            ElseIf iOutFileIndex = 28 Then
                myOK = svLIN()
            End If
            myRoutine = "after long if then fCopyToFormats"
            If myOK = -1 Then
                MsgBox("Error in conversion to" & vbCrLf & _
                       myFileOut & vbCrLf & _
                       "iOutFileIndex= " & iOutFileIndex, MsgBoxStyle.Critical, "Error for your information")
            End If
            myRoutine = "clear collection fCopyToFormats"
            If bClearCollection Then

                myOK = myResetAll(True)
                myOK = myZeroPBN()
                myOK = myZeroOldPBN()
                myOK = myZeroPBNty()

                bOK = True
                ' fDestroyPBNcollections is called again and again until it returns False, with
                ' DoEvents before and after each call so queued window messages are processed.
                While bOK
                    Application.DoEvents()
                    bOK = fDestroyPBNcollections()
                    Application.DoEvents()
                End While
            End If
            fCopyToFormats = (myOK <> 0)
            myRoutine = "successfully out of fCopyToFormats"
            Debug.Print(myRoutine)
        End If
myEndofmycopy:
        Exit Function
myErrorHandler:
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)

        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

        Exit Function
    End Function
    ''' <summary>
    ''' Shows an info message and returns False at once.
    ''' </summary>
    Public Function fArrayOtherFormats() As Boolean
        '
        '       next generates also lin format file for dealer magic
        '
        MsgBox("not needed function fArrayOtherFormats" & vbCrLf & "still kept in memory for future",, "Info arry other formats")
        fArrayOtherFormats = False
        Exit Function
        '
        If bSaveLin Then
            ReDim iArrayForOtherFormats(6)
        Else
            ReDim iArrayForOtherFormats(5)
        End If
        ReDim sArrayForOtherFormats(UBound(iArrayForOtherFormats))
        '
        myRoutine = "start of fArrayOtherFormats"
        On Error GoTo myErrorHandler
        '
        iArrayForOtherFormats(0) = 0
        iArrayForOtherFormats(1) = 1
        iArrayForOtherFormats(2) = 15
        iArrayForOtherFormats(3) = 18
        iArrayForOtherFormats(4) = 25
        iArrayForOtherFormats(5) = 5


        sArrayForOtherFormats(0) = ".dlm"
        sArrayForOtherFormats(1) = ".dup"
        sArrayForOtherFormats(2) = ".ppl"
        sArrayForOtherFormats(3) = ".csv"
        sArrayForOtherFormats(4) = ".txt"
        sArrayForOtherFormats(5) = ".pbn"

        If bSaveLin Then
            iArrayForOtherFormats(6) = 28
            sArrayForOtherFormats(6) = ".lin"
        End If
        fArrayOtherFormats = True
        myRoutine = "successfully out of fArrayOtherFormats"
        Exit Function
myErrorHandler:
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)

        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

        Exit Function
    End Function
    ''' <summary>
    ''' Shows an info message and returns True.
    ''' </summary>
    Public Function fCopyToDesktop() As Boolean
        '
        MsgBox("not needed function fCopyToDesktop" & vbCrLf & "still kept in memory for future",, "Info copy to desktop")
        Dim bDoNotMoveHTML As Boolean = False

        Return True
    End Function
    ''' <summary>
    ''' Builds a message giving the time between dSt and dEn. OADate values count days, so
    ''' multiplying by 24 * 60 gives minutes: 90 seconds gives 1.5, so iMin = 1 and iSec = 30, which
    ''' reads as one minute and 30 seconds. Under one minute, only the seconds are printed.
    ''' </summary>
    Public Function fCalculateTime(ByRef dEn As DateTime, ByRef dSt As DateTime) As String
        Dim sOut As String = "Time for generation of deal printouts " & vbCrLf & _
                             "and conversion to other file formats" & vbCrLf & _
                             "was "
        Dim dDiffer As Double
        Dim iMin As Int32
        Dim iSec As Int32
        '
        dDiffer = 24 * 60 * (dEn.ToOADate - dSt.ToOADate)
        iMin = CInt(Int(dDiffer))
        ' CShort rounds the leftover fraction to the nearest whole second, with halfway cases
        ' going to the even number.
        iSec = CShort(60 * (dDiffer - iMin))
        If iMin = 0 Then
        ElseIf iMin = 1 Then
            sOut = sOut & "one minute and "
        Else
            sOut = sOut & iMin & " minutes "
        End If
        sOut = sOut & iSec & " seconds."
        fCalculateTime = sOut
    End Function
    ''' <summary>
    ''' Copies the eleven layout entries into named settings and sets the per-sheet count. If the
    ''' user setting contains NoData, the count comes from the max-per-page entry and
    ''' bMakeEvenOnPage is set. Otherwise any L is removed and sets landscape, and the rest becomes
    ''' the count: "L16" gives landscape and 16, with the first page filled and the selection
    ''' locked.
    ''' </summary>
    Public Function fDecodePageSettings() As Boolean
        '
        fDecodePageSettings = False
        On Error GoTo myErrorHandler
        sLandscapeMode = sPrintInfoArr(0)
        sUserSettings = sPrintInfoArr(1)
        sPrintHPpoints = sPrintInfoArr(2)
        sPrintMakeable = sPrintInfoArr(3)
        sPrintStatistics = sPrintInfoArr(4)
        sSuitSymbol = sPrintInfoArr(5)
        sCurtainDoubleSided = sPrintInfoArr(6)
        sMaxPerPage = sPrintInfoArr(7)
        sBoldCardHead = sPrintInfoArr(8)
        sFolderToDesktop = sPrintInfoArr(9)
        sPrintLogo = sPrintInfoArr(10)
        ' uses L prefix in stored settings to denote landscape
        bLandScapeFromINI = False
        bFillFirstPageTotally = False
        bLockToSelection = False
        bMakeEvenOnPage = False
        If InStr(sUserSettings, "NoData") > 0 Then
            bMakeEvenOnPage = True
            ' Assigning the string converts it implicitly, so text that is not a number raises an
            ' error, which the handler below deals with.
            iMaxDealsOnOneA4Paper = sMaxPerPage
        Else
            If InStr(sUserSettings, "L") > 0 Then
                bLandScapeFromINI = True
                sUserSettings = Replace(sUserSettings, "L", "")
            End If
            iMaxDealsOnOneA4Paper = sUserSettings
            bFillFirstPageTotally = True
            bLockToSelection = True

        End If
        fDecodePageSettings = True
        Exit Function
myErrorHandler:
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)

        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

        Exit Function
    End Function
    ''' <summary>
    ''' Shows an info message first. If &lt;input folder&gt;\&lt;event&gt;.pbn exists, it clears all
    ''' PBN state, empties nPBNco, reads the file again and deletes it. svPBN(1) is then called with
    ''' MyStarted set True around the call.
    ''' </summary>
    Public Function fReReadPBN() As Boolean
        '
        MsgBox("not needed function fReReadPBN" & vbCrLf & "still kept in memory for future",, "Info rereadpbn")
        Dim iX As Int32
        fReReadPBN = False
        On Error GoTo myErrorHandler

        myRoutine = "In frereadPBN, called from " & myRoutine
        myFileFP = Params(5)
        Dim lpFileName As String = FileInputPath & "\" & Params(5) & ".pbn"
        Dim strToFileName As String = myDelDouble(lpFileName)
        If File.Exists(strToFileName) Then
            myRoutine = "PBN exists, starting read again"
            myOK = myResetAll(False)
            myOK = myZeroPBN()
            myOK = myZeroOldPBN()
            myOK = myZeroPBNty()


            ' Items are removed from the last index down, because a Collection is 1-based and
            ' removing from the front would shift the indexes of the items left.
            For iX = nPBNco.Count To 1 Step -1
                nPBNco.Remove(iX)
            Next iX

            bOK = rdPBN(False, True)
            myRoutine = "PBN exists, read again is ok"
            If File.Exists(strToFileName) Then
                Kill(strToFileName)
            End If
        End If

        MyStarted = True
        myRoutine = "before call to svPBN in fReReadpbn"
        bOK = svPBN(1)
        MyStarted = False
        myRoutine = "Success fReReadPBN"
        fReReadPBN = True
        Exit Function
myErrorHandler:
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)

        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

        Exit Function
    End Function
    ''' <summary>
    ''' Reads seven Yes/No switches from section HiddenTags of the file that fReadAllIniFiles found.
    ''' Each value defaults to No, is read into a 128-character buffer, trimmed and cut at any ";",
    ''' so "Yes ; note" counts as Yes. Only an exact Yes turns a flag on, and nothing here turns one
    ''' off, so Main's resets decide the rest.
    ''' </summary>
    Function fReadHiddenForStandardUser() As Boolean
        Dim iz As Int32
        Dim lpDefa As String
        Dim lpStr2(7) As String
        Dim lpStr3(7) As String
        Dim lpFile As String
        Dim lpSec As String
        Dim mIl As Int32
        Dim ixC As Int32
        ' lpKeyNameIn is used from index 1, like lpStr2 and lpStr3, so index 0 stays unused.
        ReDim Preserve lpKeyNameIn(7)
        '
        myRoutine = "starting fReadHiddenForStandardUser #1"
        Dim SbList As Boolean = False
        lpFile = iniHiddenForStandardUser
        lpSec = "HiddenTags"
        lpKeyNameIn(1) = "SaveOptimumCompare"
        lpKeyNameIn(2) = "SaveOptimumList"
        lpKeyNameIn(3) = "SaveOptimumCheck"

        lpKeyNameIn(4) = "SaveResultsWeb"
        lpKeyNameIn(5) = "SaveCurtain"
        lpKeyNameIn(6) = "SaveFacit"
        lpKeyNameIn(7) = "SaveLin"
        '
        For iz = 1 To 7
            myRoutine = "index " & iz.ToString
            lpDefa = "No"
            lpStr2(iz) = Space(128)
            mIl = Len(lpStr2(iz))
            ixC = veltazo_iniFiles.GetPrivateProfileString(lpSec, lpKeyNameIn(iz), lpDefa, _
                                           lpStr2(iz), mIl, lpFile)
            lpStr3(iz) = Trim(lpStr2(iz))
            ixC = InStr(lpStr3(iz), ";")
            If ixC > 0 Then
                lpStr3(iz) = Trim(Left(lpStr3(iz), ixC - 1))
            End If

        Next iz
        myRoutine = "starting fReadHiddenForStandardUser #2"
        If lpStr3(1) = "Yes" Then
            bSaveOptimumCompare = True
        End If
        If lpStr3(2) = "Yes" Then
            bSaveOptimumList = True
        End If
        If lpStr3(3) = "Yes" Then
            bSaveOptimumCheck = True
        End If
        If lpStr3(4) = "Yes" Then
            bSaveResultsWeb = True
        End If
        If lpStr3(5) = "Yes" Then
            bSaveCurtain = True
        End If
        If lpStr3(6) = "Yes" Then
            bSaveFacit = True
        End If
        If lpStr3(7) = "Yes" Then
            bSaveLin = True
        End If
        '
        Debug.WriteLineIf(SbList, "bSaveOptimumCompare " & bSaveOptimumCompare & vbCrLf & _
                                  "bSaveOptimumlist    " & bSaveOptimumList & vbCrLf & _
                                  "bSaveOptimumcheck   " & bSaveOptimumCheck & vbCrLf & _
                                  "bSaveResultsWeb     " & bSaveResultsWeb & vbCrLf & _
                                  "bSaveCurtain        " & bSaveCurtain & vbCrLf & _
                                  "bSaveFacit          " & bSaveFacit & vbCrLf & _
                                  "bSaveLin            " & bSaveLin & vbCrLf & " printed & saved")
        Return True
    End Function
    ''' <summary>
    ''' Tries to open the file with no sharing allowed. Any exception gives False, so a missing file
    ''' or a lack of access also reads as not closed.
    ''' </summary>
    Public Function IsFileClosed(ByVal filename As String) As Boolean
        Dim fs As FileStream
        Try
            ' Attempts to open the file with no read sharing.
            fs = File.Open(filename, FileMode.Open, FileAccess.Read, FileShare.None)
            fs.Close()
            IsFileClosed = True ' File is closed, return True
        Catch ex As Exception
            IsFileClosed = False
        End Try
    End Function
    ''' <summary>
    ''' Shows the full text of an ini file under its path and, when bAsk is set, asks whether to use
    ''' it, with No as the default. Without bAsk it only informs and returns False. It has no error
    ''' handler, so a missing or unreadable file raises the error in the caller.
    ''' </summary>
    Public Function fIsThisOK(ByVal sFi As String, ByVal bAsk As Boolean) As Boolean
        Dim iFileMax As Int32
        Dim s As String
        Dim FileNumber As Int32
        Dim iTest As Int32

        fIsThisOK = False
        iFileMax = FileLen(sFi)
        s = Space(iFileMax)
        FileNumber = FreeFile()
        ' Binary mode with a string pre-sized to FileLen spaces makes FileGet fill it with the
        ' whole file content.
        FileOpen(FileNumber, sFi, OpenMode.Binary, OpenAccess.Read)
        FileGet(FileNumber, s)
        FileClose(FileNumber)

        s = sFi & vbCrLf & "===========================================" & vbCrLf & _
                   "===========================================" & vbCrLf & s

        If bAsk Then
            iTest = MsgBox(s, MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Is this ok?")
            ' Any answer other than Yes leaves False.
            If iTest = vbYes Then fIsThisOK = True
        Else
            MsgBox(s, MsgBoxStyle.Information, "Just info about inifile")
        End If
    End Function
End Module
