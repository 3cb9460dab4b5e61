Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.VBMath
Imports Microsoft.VisualBasic.FileSystem
Imports System.IO

Public Module veltazo_realCommon

    'used reference: none
    '================================
    Public DecDeLim As String = ","
    ''' <summary>
    ''' These two are reset to "." and "," by myChkDelimiter.
    ''' </summary>
    Public PS_Delim As String = "." 'the default
    Public PS_Wrong_Delim As String = ","
    Public wroDelim As String = "."
    Public sPipe As String = "|"
    Public myOK As Integer
    Public myOKb As Boolean
    Public ConnType As String
    Public Declare Function SetWindowPos Lib "user32" _
          (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer,
           ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer,
           ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    ''' <summary>
    ''' The ANSI entry point is declared, so the strings are converted to the current code page
    ''' before the call.
    ''' </summary>
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" ( _
                              ByVal hWnd As Integer, _
                              ByVal lpszOp As String, _
                              ByVal lpszFile As String, _
                              ByVal lpszParams As String, _
                              ByVal lpszDir As String, _
                              ByVal FsShowCmd As Integer) As Integer

    Declare Function GetDesktopWindow Lib "user32" () As Integer
    ''' <summary>
    ''' lpSFlags receives the INTERNET_CONNECTION_* bits tested in IsWebConnected.
    ''' </summary>
    Public Declare Function InternetGetConnectedState Lib "wininet.dll" (ByRef lpSFlags As Integer, ByVal dwReserved As Integer) As Integer
    Private Declare Function InternetOpen Lib "wininet.dll" Alias "InternetOpenA" (ByVal lpszAgent As String, ByVal dwAccessType As Integer, ByVal lpszProxyName As String, ByVal lpszProxyBypass As String, ByVal dwFlags As Integer) As Integer
    Private Declare Function InternetOpenUrl Lib "wininet.dll" Alias "InternetOpenUrlA" (ByVal hInet As Integer, ByVal lpszUrl As String, ByVal lpszHeaders As String, ByVal dwHeadersLength As Integer, ByVal dwFlags As Integer, ByVal dwContext As Integer) As Integer
    Private Declare Function InternetCloseHandle Lib "wininet.dll" (ByVal hInet As Integer) As Integer

    Public sFRMtoTerminate As String
    Public oFRMtoTerminate As Object
    Public fFRMtoTerminate As Form

    ' law of cosines trigonometry use constants
    Public mPiD180 As Double

    'debug This const is for test of timer array
    Public Const bMyTimerArr As Boolean = False 'This currently no Option def.
    Public myTimerArr() As String
    Public sBubbleInfo As String
    Public bGotCommand As Boolean
    Public bGotCommandString As Boolean
    ''' <summary>
    ''' Filled by SplitCommandParameters; index 0 is always empty there.
    ''' </summary>
    Public Params() As String


    ' BOS parameter options have an ID which to my knowledge cannot be found
    ' on the net by regular searches.
    ' So we use it as ID
    Public Const BOSid As String = "zcxmywqq"
    Public Const SW_SHOWNORMAL As Integer = 1
    Public Const SE_ERR_FNF As Integer = 2
    Public Const SE_ERR_PNF As Integer = 3
    Public Const SE_ERR_ACCESSDENIED As Integer = 5
    Public Const SE_ERR_OOM As Integer = 8
    Public Const SE_ERR_DLLNOTFOUND As Integer = 32
    Public Const SE_ERR_SHARE As Integer = 26
    Public Const SE_ERR_ASSOCINCOMPLETE As Integer = 27
    Public Const SE_ERR_DDETIMEOUT As Integer = 28
    Public Const SE_ERR_DDEFAIL As Integer = 29
    Public Const SE_ERR_DDEBUSY As Integer = 30
    Public Const SE_ERR_NOASSOC As Integer = 31
    Public Const ERROR_BAD_FORMAT As Integer = 11


    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOMOVE As Integer = &H2
    Public Const SWP_NOZORDER As Integer = &H4
    Public Const SWP_NOREDRAW As Integer = &H8
    Public Const SWP_NOACTIVATE As Integer = &H10
    Public Const SWP_FRAMECHANGED As Integer = &H20
    'The frame changed: sends WM_NCCALCSIZE

    Public Const SWP_SHOWWINDOW As Integer = &H40
    'Shows the window

    Public Const SWP_HIDEWINDOW As Integer = &H80
    'Hides the window

    Public Const SWP_NOCOPYBITS As Integer = &H100
    'Discards the entire contents of the client area

    Public Const SWP_NOOWNERZORDER As Integer = &H200
    'Don't do owner Z ordering

    Public Const SWP_NOSENDCHANGING As Integer = &H400
    'Don't send WM_WINDOWPOSCHANGING

    Public Const SWP_DRAWFRAME As Integer = &H20

    'same as SWP_FRAMECHANGED

    Public Const SWP_NOREPOSITION As Integer = &H200

    'same as SWP_NOOWNERZORDER
    Public Const SWP_DEFERERASE As Integer = &H2000

    'Prevents generation of WM_SYNCPAINT
    'When this flag is set, the system sends the WM_SYNCPAINT message
    'to the window procedure immediately

    'after moving the child window.

    Public Const SWP_ASYNCWINDOWPOS As Integer = &H4000

    'If the calling thread and the

    'thread that owns the window are attached to different input
    'queues, the system posts the request to the thread that owns

    'the window.

    'This prevents the calling thread from

    'blocking its execution while other threads process the
    'request.


    'Special HWND value for use with SetWindowPos().

    '// Place window at the top of the Z order.
    Public Const HWND_TOP As Integer = 0

    '// Place window at the bottom of the Z order.
    Public Const HWND_BOTTOM As Integer = 1

    '// Place window above all non-topmost windows.
    Public Const HWND_TOPMOST As Integer = -1

    '// Place window above all non-topmost windows.
    Public Const HWND_NOTOPMOST As Integer = -2

    Public Const HWND_MESSAGE As Integer = -3
    ' extra constants for network checking routine
    Public Const INTERNET_CONNECTION_MODEM As Integer = &H1
    Public Const INTERNET_CONNECTION_LAN As Integer = &H2
    Public Const INTERNET_CONNECTION_PROXY As Integer = &H4
    Public Const INTERNET_CONNECTION_MODEM_BUSY As Integer = &H8
    Public Const INTERNET_CONNECTION_RAS As Integer = &H10
    Public Const INTERNET_CONNECTION_OFFLINE As Integer = &H20
    Public Const INTERNET_CONNECTION_CONFIGURED As Integer = &H40
    Public Const INTERNET_OPEN_TYPE_PRECONFIG As Integer = 0
    ''' <summary>
    ''' As an Integer literal this value is negative; only the bit pattern matters when it is Or-ed
    ''' into flags.
    ''' </summary>
    Public Const INTERNET_FLAG_RELOAD As Integer = &H80000000
    Public Const INTERNET_FLAG_KEEP_CONNECTION As Integer = &H400000
    Public Const INTERNET_FLAG_NO_CACHE_WRITE As Integer = &H4000000

    '================================
    Public Function iiCalcGreatestCommonDivisor(ByRef ii As Decimal, ByRef jj As Decimal) As Decimal
        Dim iRemand As Decimal, iAccuLeft As Decimal, iAccuRight As Decimal, iRed As Decimal
        Dim iTemp As Decimal
        On Error GoTo 0
        iAccuRight = jj
        iAccuLeft = ii
        ' The larger value goes to the left accumulator so the remainder step always divides by
        ' the smaller one.
        If iAccuRight > iAccuLeft Then 'swap
            iTemp = iAccuRight
            iAccuRight = iAccuLeft
            iAccuLeft = iTemp
        End If
        ' Equal inputs return at once, which also covers two zeros and gives 0.
        If iAccuLeft = iAccuRight Then
            iiCalcGreatestCommonDivisor = iAccuRight
            Exit Function
        End If
        ' This preset matters when the smaller value divides the larger exactly. For 12 and 6 the
        ' first remainder is 0, the loop is skipped, and 6 is returned.
        iiCalcGreatestCommonDivisor = iAccuRight
        iRemand = iAccuLeft - (iAccuRight * Int(iAccuLeft / iAccuRight))
        ' If only one argument is zero, the remainder step divides by zero. On Error GoTo 0 leaves
        ' no handler here, so the error goes to the caller.
        Do Until iRemand = 0
            iRemand = iAccuLeft - (iAccuRight * Int(iAccuLeft / iAccuRight))
            iiCalcGreatestCommonDivisor = iAccuRight
            iAccuLeft = iAccuRight
            iAccuRight = iRemand
        Loop
    End Function
    '================================


    Public Function SplitCommandParameters(ByRef sCmd As String, ByRef sCH As String) As Boolean
        Dim i, jLok As Integer, k, iMax As Integer
        Dim sSpli() As String, sInp As String
        Static bWarned As Boolean
        'debug if too many parameters then first one too
        If Not bWarned Then
            bWarned = True
            MsgBox("Function " & vbCrLf &
                   "SplitCommandParameters" & vbCrLf &
                   " may not be used with BOS. Use " & vbCrLf &
                   "SplitBOScommandParameters instead" _
                  , vbInformation Or MsgBoxStyle.OkOnly, "VELTAZO's advice")
        End If
        On Error GoTo 0
        SplitCommandParameters = False
        ReDim Params(7)
        sInp = Trim(sCmd)
        ' Repeated separators collapse to one, so runs of separators never make empty parameters.
        Do While InStr(sInp, sCH & sCH) > 0
            sInp = Replace(sInp, sCH & sCH, sCH)
        Loop
        sSpli = Split(sInp, sCH)
        iMax = UBound(sSpli)
        ' At most seven tokens are kept, in Params(1) to Params(7). Params(0) stays empty after
        ' ReDim, and extra tokens are dropped.
        iMax = CInt(IIf(iMax <= UBound(Params) - 1, iMax, UBound(Params) - 1))
        For i = 0 To iMax
            Params(i + 1) = sSpli(i)
        Next i
        For i = 1 + iMax To UBound(Params) - 1
            Params(i + 1) = ""
        Next i
        For i = LBound(Params) To UBound(Params)
            ' A "key=value" token keeps only the text after the first "=", up to 250 characters.
            ' Example: "a=1  b=2" split on " " gives Params(1)="1" and Params(2)="2".
            jLok = InStr(Params(i), "=")
            If jLok > 0 Then
                Params(i) = Mid(Params(i), jLok + 1, 250)
            End If
        Next i
        SplitCommandParameters = True
    End Function

    Public Function addQuotesAtBE(ByRef sIn As String, ByRef bAddQuote As Boolean) As String
        'obviously addquotes are needed for filenames with spaces etc.
        'addquotes generates correct format for the OS used.
        Dim s As String
        Static bWarned As Boolean

        'debug
        If Not bWarned Then
            MsgBox("Do not use this function" & vbCrLf & vbCrLf & "'addQuotesAtBE' in new projects or recompiled " & vbCrLf &
                   "projects. Substitute by 'addquotes'" & vbCrLf & vbCrLf &
                   "Called from:" & vbCrLf & myRoutine, vbCritical Or vbOKOnly, "VELTAZO advice")
            bWarned = True
        End If
        s = sIn
        ' All embedded quotes are removed before any new ones are added, so quotes are never
        ' doubled.
        s = Replace(s, """", "")
        s = Trim(s)
        If bAddQuote Then
            Return """" & s & """"
        Else
            Return s
        End If
    End Function

    Public Function addQuotesIfNeeded(ByRef sIn As String) As String
        'is only needed if Path names have spaces.
        'obviously addquotes are needed for filenames with spaces etc.
        'addquotes generates correct format for the OS used.
        Dim s As String
        Dim bSpace As Object
        Static bWarned As Boolean

        'debug
        If Not bWarned Then
            MsgBox("Do not use this funcction" & vbCrLf & vbCrLf &
                   "'addQuotesIfNeeded' in new projects or recompiled " & vbCrLf &
                   "projects. Substitute by 'addquotes'" & vbCrLf & vbCrLf &
                   "Called from:" & vbCrLf & myRoutine, vbCritical Or vbOKOnly, "VELTAZO advice")
            bWarned = True
        End If
        s = sIn
        ' The space test runs before trimming, so a leading or trailing space alone causes quoting
        ' even though it is trimmed away.
        bSpace = IIf(InStr(s, " ") > 0, True, False)
        s = Replace(s, """", "")
        s = Trim(s)
        If bSpace Then
            Return """" & s & """"
        Else
            Return s
        End If
    End Function


    ' USE WITH CAUTION
    ' TAKE OUT ALL DOUBLE QUOTES
    ' ADD BACK AGAIN ACCORDING TO OS AND OTHER CONDITIONS
    Public Function addQuotes(ByRef sIn As String, ByRef bIfNeededByOS_or_Function As Boolean, ByRef bAlways As Boolean) As String
        'obviously addquotes are needed for filenames with spaces

        Dim aa As String
        Dim ab As String
        Dim myfunction As String = "addQuotes"
        On Error GoTo LocalError

        ab = sIn
        ' Each Replace makes one non-overlapping pass, so repeating it removes up to two spaces on
        ' each side of every quote. The space test below then ignores spaces that only padded the
        ' quotes.
        ab = Replace(ab, " """, """")
        ab = Replace(ab, """ ", """")
        ab = Replace(ab, " """, """")
        ab = Replace(ab, """ ", """")

        Dim bSpace As Boolean = IIf(InStr(ab, " ") > 0, True, False)

        aa = Replace(ab, """", "")
        ab = Trim(aa)
        ' Example: ' "C:\a.pdf" ' with bIfNeededByOS_or_Function True and bAlways False becomes
        ' C:\a.pdf. "C:\My Files\a.pdf" comes back quoted.
        If (bSpace And bIfNeededByOS_or_Function) Or bAlways Then
            addQuotes = """" & ab & """"
        Else
            addQuotes = ab
        End If
        Exit Function

LocalError:
        ' Retry runs the failed line again, Ignore continues after it, and Abort returns with
        ' nothing assigned.
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & ab, myBTN, "VELTAZO informs error in: " & myfunction)
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

    End Function

    Public Function myDelSpaces(ByRef inD As String) As String
        Dim aa As String
        Dim k As Integer
        Dim myfunction As String = "myDelSpaces"
        On Error GoTo LocalError

        aa = Trim(inD)
        ' The null and Chr(160) passes repeat with Trim between them because removing one kind can
        ' expose the other or a space at the edge.
        Do
            If Left(aa, 1) = vbNullChar Then aa = Mid(aa, 2)
            k = Len(aa)
            If Right(aa, 1) = vbNullChar Then aa = Left(aa, k - 1)
            aa = Trim(aa)
        Loop While Left(aa, 1) = vbNullChar Or Right(aa, 1) = vbNullChar

        Do
            If Left(aa, 1) = Chr(160) Then aa = Mid(aa, 2)
            k = Len(aa)
            If Right(aa, 1) = Chr(160) Then aa = Left(aa, k - 1)
            aa = Trim(aa)
        Loop While Left(aa, 1) = Chr(160) Or Right(aa, 1) = Chr(160)

        ' Unlike myDelDouble, every inner space is removed, not only the edges. Example: "  1
        ' 234,5 " becomes "1234,5". Chr(160) is stripped only at the ends.
        Do
            k = InStr(aa, " ")
            If k > 0 Then aa = Left(aa, k - 1) & Mid(aa, k + 1)
        Loop While k > 0

        Do
            k = InStr(aa, vbNullChar)
            If k > 0 Then aa = Left(aa, k - 1) & Mid(aa, k + 1)
        Loop While k > 0

        myDelSpaces = aa
        Exit Function
LocalError:
        myDelSpaces = ""
        '
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myfunction)
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
    End Function

    Public Function myDelDouble(ByRef inD As String) As String
        Dim aa As String
        Dim k As Integer
        Dim myfunction As String = "myDelDouble"
        On Error GoTo LocalError

        aa = Trim(inD)
        Do
            If Left(aa, 1) = vbNullChar Then aa = Mid(aa, 2)
            k = Len(aa)
            If Right(aa, 1) = vbNullChar Then aa = Left(aa, k - 1)
            aa = Trim(aa)
        Loop While Left(aa, 1) = vbNullChar Or Right(aa, 1) = vbNullChar

        Do
            If Left(aa, 1) = Chr(160) Then aa = Mid(aa, 2)
            k = Len(aa)
            If Right(aa, 1) = Chr(160) Then aa = Left(aa, k - 1)
            aa = Trim(aa)
        Loop While Left(aa, 1) = Chr(160) Or Right(aa, 1) = Chr(160)

        Do
            k = InStr(aa, vbNullChar)
            If k > 0 Then aa = Left(aa, k - 1) & Mid(aa, k + 1)
        Loop While k > 0

        ' Strings of two characters or fewer are left unchanged.
        If Len(aa) > 2 Then
            Do
                ' The search starts at position 2, so a leading "\\" pair at position 1 is kept.
                ' Example: "C:\App\\help.chm" becomes "C:\App\help.chm".
                k = InStr(2, aa, "\\")
                If k > 0 Then aa = Left(aa, k - 1) & Mid(aa, k + 1)
            Loop While k > 0
        End If

        myDelDouble = aa
        Exit Function
LocalError:
        myDelDouble = ""
        MsgBox("should not be here")
        '
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myfunction)
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

    End Function

    ' general function to check decimal delimiter
    ' intended for vb6 and vba applications
    ' for other use, change to role of PS_Delim as required
    Public Function myChkDelimiter(Optional ByRef nu As Integer = 0) As Integer
        Dim aa As Double
        Dim bb As String

        ' myRoutine is updated after each step so the error message names the last step reached.
        myRoutine = "myChkDelimiter beginning "
        On Error GoTo LocalError
        ' Returns 1 on success and 0 when no delimiter is found or an error occurs. nu is only
        ' shown in the error message.
        myChkDelimiter = 1
        ' CStr formats with the current culture, so the separator in 5/3 shows the system's
        ' decimal delimiter: "1.66666666666667" sets "." and "1,66666666666667" sets ",".
        aa = 5 / 3
        myRoutine = "myChkDelimiter division ok "
        bb = CStr(aa)
        myRoutine = "myChkDelimiter string ok "
        ' The PS delimiters are reset to fixed values whatever the system uses. Only DecDeLim and
        ' wroDelim follow the culture.
        PS_Delim = "."
        PS_Wrong_Delim = ","
        ' redefine here - but do not redefine PS devices
        ' do not touch PS_Delim
        If InStr(bb, ".") > 0 Then
            DecDeLim = "."
            wroDelim = ","
            myRoutine = "myChkDelimiter did contain '.' "
        Else
            If InStr(bb, ",") > 0 Then
                DecDeLim = ","
                wroDelim = "."
                myRoutine = "myChkDelimiter did contain ',' "
            Else
                MsgBox("Cannot decide on decimal delimiter. ",
                       vbOKOnly Or vbCritical, "Serious error stopping loading")
                myChkDelimiter = 0
            End If
        End If

        myRoutine = "myChkDelimiter did run successfully to end "


        Exit Function
LocalError:
        myChkDelimiter = 0
        '
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & vbCrLf _
                        & "called from " & nu, myBTN, "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

    End Function

    Public Function write_log(ByRef nw As Boolean, ByRef fn As String,
                              ByRef dt As String) As Boolean
        Dim nf As Integer
        write_log = False
        ' fn is ByRef, so the caller's variable receives the possibly quoted name. This line runs
        ' before the error handler is set.
        fn = addQuotes(fn, bIfNeededByOS_or_Function:=bIsOSnt4, bAlways:=False)
        On Error GoTo LocalError
        ' nw True only deletes the old log to start a new one and writes nothing. Otherwise dt is
        ' appended as one line.
        If nw Then
            If File.Exists(fn) Then Kill(fn)
        Else
            If fn <> "" Then
                nf = FreeFile()
                FileOpen(nf, fn, OpenMode.Append)
                PrintLine(nf, dt)
                FileClose(nf)
            End If
        End If
        ' True means success or an empty file name. The error path keeps the False set at the
        ' start.
        Return True

LocalError:
        MsgBox("error in write_log" & vbCrLf & fn)
    End Function

    Public Function myGetUser() As String
        myGetUser = SystemInformation.UserName
    End Function
    ' general function SCANDINAVIAN CHARACTERS
    ' modifies the n/a positions and returns designated characters
    ' function assumes n/a position from winword will appear as asci
    ' representations on ordinary text letters in other languages
    Public Function myChangeScand(ByRef inSTRI As String, ByRef sw As Integer) As String
        Dim l As Integer
        Dim s As String
        s = inSTRI
        Do
            l = InStr(s, Chr(129))
            ' The Mid statement replaces one character in place, so the length never changes. sw=1
            ' gives the accented letter; any other value gives the plain letter.
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "ü", "u"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(130))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "é", "e"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(132))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "ä", "a"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(134))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "å", "a"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(138))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "è", "e"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(142))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "Ä", "A"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(143))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "Å", "A"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(144))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "É", "E"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(148))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "ö", "o"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(153))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "Ö", "O"))
        Loop While l > 0
        Do
            l = InStr(s, Chr(154))
            If l > 0 Then Mid(s, l, 1) = CStr(IIf(sw = 1, "Ü", "U"))
        Loop While l > 0
        myChangeScand = s
    End Function
    'internal function myDbl
    'returns a double from string which contains comma or point as decimal delimiter
    Public Function myDbl(ByRef aa As String) As Double
        Dim bb As String
        Dim l As Integer
        'assuming ',' is the real delimiter
        bb = aa
        ' Only the first wroDelim is replaced. Until myChkDelimiter runs, the defaults turn "."
        ' into ",". Example with DecDeLim ",": "2.5" becomes "2,5" and CDbl gives 2.5.
        l = InStr(bb, wroDelim)
        If l > 0 Then Mid(bb, l, 1) = DecDeLim
        If Len(bb) = 0 Then
            myDbl = 0
        Else
            ' A non-numeric string raises an error from CDbl; there is no local handler.
            myDbl = CDbl(bb)
        End If
    End Function

    ' for PS input '.' is the decimal delimiter
    Public Function myToPoint(ByRef aa As String) As String
        ' no error routine added
        Dim l As Integer
        l = InStr(aa, ",")
        ' aa is ByRef and changed in place, so the caller's string also gets the point. Only the
        ' first comma changes: "3,14" becomes "3.14".
        If l > 0 Then Mid(aa, l, 1) = "."
        myToPoint = aa
    End Function

    Public Function myToPSdelim(ByRef aa As String) As String
        Dim bb As String, l As Integer
        'assuming ',' is the real delimiter
        bb = aa
        l = InStr(bb, PS_Wrong_Delim)
        If l > 0 Then Mid(bb, l, 1) = PS_Delim
        myToPSdelim = bb
    End Function

    ''' <summary>
    ''' Returns the smallest value that is at least 1. If there is none, it returns -99 and shows a
    ''' message.
    ''' </summary>
    Public Function myMinPositiveButNotZero(ByRef arr() As Integer) As Integer
        Dim sbGiven As Boolean
        Dim zmin As Integer
        Dim nBEG As Integer
        Dim nEND As Integer
        Dim i As Integer
        myRoutine = "myminpositivebutnotzero"
        nBEG = LBound(arr)
        nEND = UBound(arr)
        sbGiven = False
        zmin = -99
        If nBEG = nEND Then
            If arr(nBEG) < 1 Then
                sbGiven = True
            Else
                zmin = arr(nBEG)
            End If
        ElseIf (nBEG + 1) = nEND Then
            ' A two-element array is ordered in place by a direct swap instead of a sort.
            If arr(nBEG) > arr(nEND) Then
                Dim ihz As Integer
                ihz = arr(nBEG) : arr(nBEG) = arr(nEND) : arr(nEND) = ihz
            End If
            If arr(nBEG) >= 1 Then
                zmin = arr(nBEG)
            ElseIf arr(nEND) >= 1 Then
                zmin = arr(nEND)
            Else
                sbGiven = True
            End If
        Else
            ' BubbleSort sorts the caller's array in place, so the argument comes back reordered.
            ' Example: {0,5,3,-2} becomes {-2,0,3,5} and 3 is returned.
            BubbleSort(arr)
            sbGiven = True
            For i = nBEG To nEND
                If Not (arr(i) < 1) Then
                    sbGiven = False
                    zmin = arr(i)
                    Exit For
                End If
            Next
        End If
        myMinPositiveButNotZero = zmin
        If sbGiven Then
            MsgBox("At least one value in the input array" & vbCrLf & _
                   "to function myMinPositiveButNotZero" & vbCrLf & _
                   "must be nonzero and positive", _
                   vbOKOnly Or vbCritical, "Advice by VELTAZO")
        End If
    End Function

    ' bubss
    ' note: not last edited
    Sub BubbleSort(ByRef arr As Object, Optional ByRef deScendingIN As Object = Nothing,
                   Optional ByRef numBEGelsIN As Object = Nothing, Optional ByRef numENDelsIN As Object = Nothing,
                   Optional ByRef jSortPlaceIN As Object = Nothing, Optional ByRef arrDimensionIN As Object = Nothing)
        ' if nothing then decending false
        ' implemented arguments
        ' deScending : if descending then true
        ' numBEGels : first array element to be sorted (if onedimens array)
        ' else number BEG of elements in bottum sort dimension
        ' numENDels : last array element to be sorted
        ' jSortPlace : if twodimensional: sorting place in sort dimension
        ' arrDimension : 1 for onedimensional array or determination 1 or 2
        ' dimension of 2dimensional array
        ' note that for twodimension index is 1 then 0 not 0,0
        Dim i As Integer, n As Integer, m As Integer
        Dim j As Integer, k As Integer
        Dim iArrIJ As Object, iArrJI As Object
        Dim jSortPlace As Integer, arrDim As Integer, arrDim2 As Integer
        Dim bigpl As Boolean, deScending As Boolean, firstTime As Boolean
        Dim numBEGels As Integer, numENDels As Integer
        Dim sbh As String, sbi As String
        Dim dim1 As Integer
        Dim sArrType As String

        ' sBubbleInfo lets callers check afterwards whether the sort finished.
        sBubbleInfo = "BS started"
        On Error GoTo LocalError
        If IsNothing(deScendingIN) Then
            deScending = False
        Else
            deScending = CBool(deScendingIN)
        End If
        If IsNothing(arrDimensionIN) Then
            dim1 = 1
        Else
            dim1 = CShort(arrDimensionIN)
        End If
        If dim1 = 1 Then
            If IsNothing(numBEGelsIN) Then
                numBEGels = LBound(arr, 1)
            Else
                numBEGels = CInt(numBEGelsIN)
            End If
            If IsNothing(numENDelsIN) Then
                numENDels = UBound(arr, 1)
            Else
                numENDels = CInt(numENDelsIN)
            End If
            If IsNothing(jSortPlace) Then
                jSortPlace = 1 'ss
            Else
                jSortPlace = 1 'ss
            End If
        ElseIf dim1 = 2 Then
            arrDim2 = 1
            If IsNothing(jSortPlaceIN) Then
                jSortPlace = 1 'ss
            Else
                jSortPlace = CShort(jSortPlaceIN)
            End If
            If IsNothing(numBEGelsIN) Then
                ' The range defaults to the bounds of the second dimension, the one being sorted.
                numBEGels = LBound(arr, dim1)
            Else
                numBEGels = CShort(numBEGelsIN)
            End If
            If IsNothing(numENDelsIN) Then
                numENDels = UBound(arr, dim1)
            Else
                numENDels = CShort(numENDelsIN)
            End If
        Else
            MsgBox("Bubblesort only for max two dimensions", vbCritical Or vbOKOnly, "Exiting")
            Exit Sub
        End If ' implemented arrays 1and two dimension
        m = numBEGels
        k = numENDels
        sArrType = "BeforeDoStart"
        If dim1 = 1 Then
            sArrType = "in onedimensional do loop " & myRoutine
            Do
                ' k holds the position of the last swap. The next pass stops just before it
                ' because everything after that position is already in order. A pass with no swap
                ' leaves k at 0 and ends the loop.
                n = k - 1
                k = 0
                For i = m To n
                    iArrIJ = CInt(arr(i))
                    ' Values are compared as Integer, so every element in the range must convert
                    ' to one. Anything else raises an error and ends in LocalError with
                    ' sBubbleInfo set to "BS error".
                    If (iArrIJ > CInt(arr(i + 1))) Xor deScending Then
                        iArrIJ = CInt(arr(i))
                        arr(i) = arr(i + 1)
                        ' The value goes back through CStr. In a typed array, such as the Integer
                        ' array passed by myMinPositiveButNotZero, late binding converts it back
                        ' to the element type.
                        arr(i + 1) = CStr(iArrIJ)
                        k = i
                    End If
                Next i
            Loop While k <> 0
        Else
            sArrType = "in twodimensional do loop from " & vbCrLf & myRoutine &
                       vbCrLf & "sortdimension :" & CStr(arrDim2) &
                       vbCrLf & "sortplace in sortdimension: " & CStr(jSortPlace) &
                       vbCrLf & "min: " & CStr(m) &
                       vbCrLf & "max: " & CStr(k) & vbCrLf
            sbi = ""
            Do
                n = k - 1
                k = 0
                For i = m To n
                    sbi = "index:" & CStr(i)
                    ' In two dimensions the first index selects the key row (jSortPlace) and the
                    ' second the element. A swap moves every entry of the first dimension so
                    ' records stay together.
                    iArrIJ = CShort(arr(jSortPlace, i))
                    If (iArrIJ > CShort(arr(jSortPlace, i + 1))) Xor deScending Then
                        For j = LBound(arr, arrDim2) To UBound(arr, arrDim2)
                            iArrJI = arr(j, i)
                            arr(j, i) = arr(j, i + 1)
                            arr(j, i + 1) = iArrJI
                        Next j
                        k = i
                    End If
                Next i
            Loop While k <> 0
        End If
        sBubbleInfo = "BS successfull"
        Exit Sub
LocalError:
        sBubbleInfo = "BS error"
        MsgBox("Error in bubble sort" & vbCrLf &
               "deScending: " & CStr(deScending) & vbCrLf &
                "numBEGels: " & CStr(numBEGels) & vbCrLf &
                "numENDels: " & CStr(numENDels) & vbCrLf &
                "jSortColumn: " & CStr(jSortPlace) & vbCrLf &
                "array dimension: " & CStr(dim1) & vbCrLf &
                "ErrorPlace: " & sArrType & vbCrLf &
                sbi,
               vbCritical Or vbOKOnly, "VELTAZO informs")
        Exit Sub
    End Sub

    Public Function InStrRevKGBn(Optional ByRef bP As Integer = 0, Optional ByRef aa As String = "", Optional ByRef bb As String = "") As Integer
        Dim nm As Integer, nn As Integer, no As Integer
        Static bWarned As Boolean
        'debug
        If Not bWarned Then
            MsgBox("you should compile with intinsic function 'InstrRev'")
            bWarned = True
        End If
        InStrRevKGBn = 0
        If aa = "" Then
            'go direct to error
        ElseIf bb = "" Then
            GoTo LocalError
        Else
            ' bP is ByRef, and 0 or a value beyond the length is written back as Len(aa).
            If bP = 0 Or bP > Len(aa) Then bP = Len(aa)
            'note - after deciding on positive count do not count characters backwards
            'rather work with count
            nn = Len(bb)
            ' Returns the 1-based start of the last match that ends at or before bP. Example:
            ' aa="a\b\c", bb="\", bP=0 returns 4. An empty aa or bb returns 0.
            For nm = bP To 1 Step -1
                no = nm - nn + 1
                If no > 0 Then
                    If Mid(aa, no, nn) = bb Then
                        InStrRevKGBn = no
                        Exit Function
                    End If
                End If
            Next nm
        End If
LocalError:
    End Function

    Public Function CenterForm(ByRef frmParent As Form, ByRef frmChild As Form) As Boolean
        ' Centers one here defined form inside another here defined.
        Dim X As Single
        Dim Y As Single
        '
        'calculating position in twips
        X = 15 * frmParent.Left + (15 * frmParent.Width - _
            15 * frmChild.Width) / 2
        '
        ' Ensure that the form does not appear off the screen.
        If X + 15 * frmChild.Width > 15 * Screen.PrimaryScreen.Bounds.Width Then X = CSng(15 * Screen.PrimaryScreen.Bounds.Width - 15 *
                                                                 frmChild.Width)
        '
        '     "claims that window should be in middle
        Y = CSng(15 * frmParent.Top + (15 * frmParent.Height - 15 * frmChild.Height) / 2)
        ' Ensure that the form does not appear off the screen.
        If Y + 15 * frmChild.Height > 15 * Screen.PrimaryScreen.Bounds.Height Then Y = CSng(15 * Screen.PrimaryScreen.Bounds.Height - 15 *
                                                                    frmChild.Height)
        ' social programmering?
        If X < 0 Then X = 0
        ' The edge clamps run before these zero clamps, so a form larger than the screen ends at 0
        ' rather than off the left or top edge.
        If Y < 0 Then Y = 0
        frmChild.SetBounds(CInt(X / 15.0), CInt(Y / 15.0), 0, 0,
                         BoundsSpecified.Location)

        CenterForm = True
    End Function

    Public Function CenterScreen(ByRef frmToCenter As Form) As Boolean
        ' Take the screen dimensions from the Computer object
        Dim X As Integer, Y As Integer
        'calculating position
        X = CInt((My.Computer.Screen.Bounds.Width - frmToCenter.Width) / 2)
        ' Ensure that the form does not appear off the screen.
        If X + frmToCenter.Width > My.Computer.Screen.Bounds.Width Then X = My.Computer.Screen.Bounds.Width - frmToCenter.Width
        Y = CInt((My.Computer.Screen.Bounds.Height - frmToCenter.Height) / 2)
        ' Ensure that the form does not appear off the screen.
        If Y + frmToCenter.Height > My.Computer.Screen.Bounds.Height Then Y = My.Computer.Screen.Bounds.Height - frmToCenter.Height
        ' social programmering?
        If X < 0 Then X = 0
        If Y < 0 Then Y = 0
        frmToCenter.SetBounds(X, Y, 0, 0,
                         BoundsSpecified.Location)

        CenterScreen = True
    End Function


    Public Function RandomCenterScreen(ByRef frmCenter As Form) As Boolean
        Dim X As Single, Y As Single, x2 As Single, y2 As Single
        On Error GoTo 0
        ' Seeds from the system timer so successive calls place the form differently.
        Randomize()
        x2 = CSng(1.0# + (Rnd(3) - 0.5) * 1)
        ' Rnd returns a value in [0,1), so x2 lies in [0.5,1.5). For a 1920-pixel screen and a
        ' 600-pixel form, X runs from 510 up to just under 810 pixels, around the exact centre of
        ' 660.
        X = (15 * Screen.PrimaryScreen.Bounds.Width - x2 * 15.0F * frmCenter.Width) / 2.0F
        If X + 15 * frmCenter.Width > 15 * Screen.PrimaryScreen.Bounds.Width Then X = CSng(15 * Screen.PrimaryScreen.Bounds.Width - 15 * frmCenter.Width)
        y2 = CSng(1.0# + (Rnd(3) - 0.5) * 1)
        Y = (15 * Screen.PrimaryScreen.Bounds.Height - y2 * 15.0F * frmCenter.Height) / 2.0F
        If Y + 15 * frmCenter.Height > 15 * Screen.PrimaryScreen.Bounds.Height Then Y = CSng(15 * Screen.PrimaryScreen.Bounds.Height - 15 * frmCenter.Height)
        If X < 0 Then X = 0
        If Y < 0 Then Y = 0
        frmCenter.SetBounds(CInt(X / 15.0), CInt(Y / 15.0), 0, 0,
                         BoundsSpecified.Location)
        RandomCenterScreen = True
    End Function

    Public Function myGetDataToEnd(ByRef searchedString As String, ByRef searchFor As String,
                                   ByRef endString As String, Optional ByRef bKeepCase As Boolean = False) As String
        'Searches for ' searchFor ' in ' searchedString '.
        'Returns the data after that, up to, but not including ' endString '.
        'If not found returns an empty string.
        'If bKeepCase is not used or set to false everything is converted to lower case for the search
        Dim srcSLen As Integer          'Length of searched string
        Dim srchLen As Integer          'Length of string searched for
        Dim srchLen2 As Integer
        Dim sresLen As Integer
        Dim theSearchString As String  'local variables
        Dim theSearchFor As String
        Dim theEndString As String

        On Error GoTo 0
        myGetDataToEnd = ">>>>>>>>>>>>"

        If IsNothing(bKeepCase) Then bKeepCase = False

        ' Unless bKeepCase is True, the search and the returned text both come from the
        ' lower-cased copy, so the result is lower case.
        If bKeepCase Then
            theSearchString = searchedString
            theSearchFor = searchFor
            theEndString = endString
        Else
            theSearchString = LCase(searchedString)
            theSearchFor = LCase(searchFor)
            theEndString = LCase(endString)
        End If
        'check errors
        myGetDataToEnd = ""
        srcSLen = Len(theSearchString)
        srchLen = Len(theSearchFor)
        sresLen = Len(theEndString)
        ' Any empty input returns the empty string.
        If srcSLen = 0 Then Return myGetDataToEnd             'searched string has no length
        If srchLen = 0 Then Return myGetDataToEnd             'searched for string has no length
        If sresLen = 0 Then Return myGetDataToEnd             'end string has no length
        '
        'we made it this far
        '
        sresLen = 1
        ' sresLen is reused here only as the start position 1 for the search.
        srcSLen = InStr(sresLen, theSearchString, theSearchFor) 'start of searched string
        If srcSLen = 0 Then                                  'searchFor string not found
            Return myGetDataToEnd
        End If
        ' Example: "Name=Bob;Age=3" with "name=" and ";" finds the start at 1 and the end at 9,
        ' and returns "bob".
        sresLen = InStr(srcSLen + 1, theSearchString, theEndString)
        'end of searched string
        If sresLen = 0 Then Return myGetDataToEnd
        '
        'definitely found lets get the string between.
        '
        Return Mid(theSearchString, srcSLen + srchLen, sresLen - srcSLen - srchLen)
    End Function
    Public Sub veltazoSwap(ByRef aa As Integer, ByRef bb As Integer)
        Dim k As Integer
        k = aa
        aa = bb
        bb = k
    End Sub
    'obsolete (code intentionally only moved but not overhauled but only corrected)
    Public Function fLaunchAssociatedFile(ByRef fName As String, ByRef bdbg As Boolean, bExit As Boolean) As Boolean

        Dim ObjProc As Process = Nothing 'object used to run/execute the file
        Try
            'check to see if file exists
            If My.Computer.FileSystem.FileExists(fName) Then
                'attempt to launch the file
                ObjProc = Process.Start(fName)
                ' Dispose releases only the process handle; the launched program keeps running.
                ObjProc.Dispose()
            End If
            Return True
        Catch ex As Exception
            'launching file failed
            'failed most likely because the OS was uanble to associate
            'this action with a program on this machine
            'or the file no longer exists

            Return False
        Finally

        End Try
    End Function

    Public Function fLaunchAssociatedFileX(ByRef fName As String, bdbg As Boolean, bExit As Boolean) As Boolean

        Dim sDirectory As String
        Dim retval As Integer
        ' bExit True returns True without launching anything.
        If bExit Then Return True
        If bdbg Then Debug.WriteLine("fLaunchAssociatedFile " & fName)
        On Error GoTo 0
        ' The working directory is the first three characters of sFilePDF, for example a drive
        ' root like "C:\".
        sDirectory = sFilePDF.Substring(0, 3)
        If bdbg Then Debug.WriteLine("launch " & sDirectory)

        retval = GetDesktopWindow
        If bdbg Then Debug.WriteLine("desktopwindowshandle " & retval.ToString)
        retval = ShellExecute(retval, "Open", fName, "", sDirectory, SW_SHOWNORMAL)
        If bdbg Then Debug.WriteLine("fLaunchAssociatedFilex " & retval & "  " & fName)
        ' Return values below 32 are passed to fLaunchErrorCodes for a message, and the function
        ' returns False.
        If retval < 32 Then
            fLaunchAssociatedFileX = False
            bOK = fLaunchErrorCodes(retval, fName)
        Else
            Return True
        End If

    End Function

    Public Function fLaunchWeb(ByRef fName As String) As Boolean
        Dim retval As Integer
        retval = ShellExecute(GetDesktopWindow, "Open", fName, "", "http://", SW_SHOWNORMAL)
        If retval < 32 Then
            fLaunchWeb = False
            bOK = fLaunchErrorCodes(retval, fName)
        Else
            fLaunchWeb = True
        End If
    End Function
    Public Function fLaunchErrorCodes(ByRef iErr As Integer, ByRef fFileN As String) As Boolean
        Dim sMess As String
        Select Case iErr
            Case SE_ERR_FNF
                '2 File not found
                sMess = "File not found"
            Case SE_ERR_PNF
                '3 Path not found
                sMess = "Path not found"
            Case SE_ERR_ACCESSDENIED
                '5 Access denied
                sMess = "Access denied"
            Case SE_ERR_OOM
                '8 Out of memory
                sMess = "Out of memory"
            Case SE_ERR_DLLNOTFOUND
                '32 DLL not found
                sMess = "DLL not found"
            Case SE_ERR_SHARE
                '26 A sharing violation occurred
                sMess = "A sharing violation occurred"
            Case SE_ERR_ASSOCINCOMPLETE
                '27 Incomplete or invalid file association
                sMess = "Incomplete or invalid file association"
            Case SE_ERR_DDETIMEOUT
                '28 DDE Time out
                sMess = "DDE Time out"
            Case SE_ERR_DDEFAIL
                '29 DDE transaction failed
                sMess = "DDE transaction failed"
            Case SE_ERR_DDEBUSY
                '30 DDE busy
                sMess = "DDE busy"
            Case SE_ERR_NOASSOC
                '31 No association for file extension
                sMess = "No association for file extension"
            Case ERROR_BAD_FORMAT
                '11 EXE file invalid
                sMess = "Invalid EXE file or error in EXE image"
            Case Else
                sMess = "Unknown error"
        End Select
        sMess = "There was an error for file:" & vbCrLf & fFileN & vbCrLf & sMess
        MsgBox(sMess, vbOKOnly, "Error for associated file in HandPrint program")

        ' Always returns True, after showing the message.
        Return True
    End Function
    Public Function IsWebConnected(Optional ByRef internet_connectionMode As String = "") As Boolean
        Dim lAnswer As Integer
        Dim lResult As Boolean
        internet_connectionMode = ""
        ConnType = "Not known type"
        ' The result follows the API's nonzero return. The type goes to the module field ConnType,
        ' and the ByRef argument is only cleared.
        lResult = InternetGetConnectedState(lAnswer, 0) <> 0
        ' Select Case True stops at the first matching bit, so only one type is reported, with LAN
        ' first. Example: flags &H12 give "LAN".
        Select Case True
            Case (lAnswer And INTERNET_CONNECTION_LAN) <> 0
                ConnType = "LAN"
            Case (lAnswer And INTERNET_CONNECTION_MODEM) <> 0
                ConnType = "Modem"
            Case (lAnswer And INTERNET_CONNECTION_PROXY) <> 0
                ConnType = "Proxy"
            Case (lAnswer And INTERNET_CONNECTION_OFFLINE) <> 0
                ConnType = "Offline"
            Case (lAnswer And INTERNET_CONNECTION_CONFIGURED) <> 0
                ConnType = "Configured"
            Case (lAnswer And INTERNET_CONNECTION_RAS) <> 0
                ConnType = "Remote"
        End Select
        Return lResult
    End Function
    Public Function fCheckConnectionWithPing() As Boolean
        Dim hINet As Integer, hContext As Integer
        Dim sBlank As String
        Dim iFlag As Integer

        ' Lets pending UI messages run before the blocking WinINet calls.
        Application.DoEvents()
        hINet = InternetOpen(My.Application.Info.Title, INTERNET_OPEN_TYPE_PRECONFIG, vbNullString, vbNullString, 0)

        If hINet Then
            sBlank = vbNullString
            ' No cache write plus reload forces a real request, so a cached page cannot make the
            ' machine look online.
            iFlag = INTERNET_FLAG_NO_CACHE_WRITE Or _
            INTERNET_FLAG_RELOAD Or _
            INTERNET_FLAG_KEEP_CONNECTION
            hContext = InternetOpenUrl(hINet, "http://www.funet.fi", sBlank, 0, _
                       iFlag, 0)
            If hContext Then Call InternetCloseHandle(hContext)
        End If
        Call InternetCloseHandle(hINet)
        ' True only if the URL handle could be opened; both handles are already closed.
        Return hContext <> 0

    End Function

    ' 2010-07-20
    ' to open help files in HandPrint
    ' /////////////////////////////////////////////////////////////////////////////////////
    Public Function fGetHelp(ByRef sInternetAddress As String, ByRef sLocalFile As String) As Boolean
        Dim sTheWebAddress As String
        Dim s As Boolean
        Dim sfName As String

        fGetHelp = False
        On Error GoTo LocalError

        sTheWebAddress = "www.help-site.example/" & sInternetAddress
        sfName = My.Application.Info.DirectoryPath & "\" & sLocalFile
        ' This collapses the doubled separator that appears when the application directory is a
        ' drive root such as "C:\".
        sfName = myDelDouble(sfName)
        If bWEBavailable Then
            s = fLaunchWeb(sTheWebAddress)
        Else
            MsgBox("Showing local (offline) help." & vbCrLf & "This may be out of date.",
                   vbInformation, "Get internet connection")
            ' Offline, the help file in the application directory is opened instead of the web
            ' page.
            s = fLaunchAssociatedFile(sfName, bdbg:=False, bExit:=False)
        End If
        fGetHelp = s
LocalError:
    End Function
    Public Function IsSystem64Bit() As Boolean
        ' This reports the operating system, not the process, so a 32-bit process on 64-bit
        ' Windows gets True.
        If Environment.Is64BitOperatingSystem Then
            IsSystem64Bit = True
        Else
            IsSystem64Bit = False
        End If
    End Function

End Module
