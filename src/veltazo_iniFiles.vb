Imports System.Runtime.InteropServices

Public Module veltazo_iniFiles
    ''' <summary>
    ''' GLOBALS.... so use at your own peril.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpAppNm As String, ByVal lpKyNm As String, ByVal lpDflt As String, ByVal lpRtrndStrng As String, ByVal nSz As Integer, ByVal lpFlNme As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileNM As String) As Integer
    Public myCnt As Integer
    Public Const sNoData As String = "NoData"

    ''' <summary>
    ''' lpKey and lpStr are aligned, i.e. in the INI file, 
    ''' [lpKey(1)]=lpStr(1)
    ''' [lpKey(2)]=lpStr(2) 
    '''       ...etc.  
    ''' mCnt is the number of BOTH lpKey and lpStr, 
    ''' where lpKey(0) is empty, and mCnt is ZERO-based. 
    ''' lpDefaultString is used by GetPrivateProfileString only. 
    '''     It is the default string if the specified key in 
    '''     the specified [section] is empty, or contains an error. 
    ''' We'll just use the string "NoData", but set it to 
    '''     whatever you want in your function. 
    ''' lpReturnedstring[i] is also used by GetPrivateProfileString 
    '''     which populates each element with the value corresponding 
    '''     to lpKey(i) 
    ''' All arrays and Strings need to be initialized Of course. 
    ''' 
    ''' secString -- the name of the [section] we use. 
    ''' lpFile()  -- the full pathname of the ini file 
    ''' 
    ''' GetPrivateProfile reads the lpKey() array and populates 
    ''' lpStr(), based on whether each "key" is found in the 
    ''' named file. If not found, "NoData" is substituted. 
    ''' If found, the value is trimmed, and any comment is chopped off, 
    ''' So no blanks or comments are returned in lpStr, which you 
    ''' may need to account for in your code. 
    ''' In my case, if the blank does occur, the program 
    ''' returns the default value, false. 
    ''' 
    ''' This function returns its boolean value 
    ''' as the actual return value of the function, 
    '''     So, you can call the function this way: 
    ''' If myGetPrivateProfile(mCnt) Then... 
    ''' End of that discussion: 
    ''' 
    ''' The named Section in the file is required to be in brackets 
    ''' for it to be read in properly by GetPrivateProfileString, 
    ''' as it returns values contained in the named section. 
    ''' if you wrote a series of keys as the section, then 
    ''' a[myKeyFile] and b[myKeyFile] are different sections, but only 
    ''' [myKeyFile], those that follow, are accessible. 
    ''' 
    ''' seStr is a String, and must be global. 
    ''' </summary>
    Public lpKey() As String
    Public lpDefaultString As String
    Public lpReturnedstring() As String
    Public lpStr() As String
    Public lpFile As String
    Public seStr As String

    Public Function myGetPrivateProfile(ByRef mCount As Integer) As Boolean
        On Error GoTo myErr
        myroutine2 = "start"
        myRoutine = "myGetPrivateProfile"

        ' GetPrivateProfileString takes the bare section name, so brackets are stripped first.
        seStr = seStr.Replace("[", "")
        seStr = seStr.Replace("]", "")
        Dim veltazo96 As Boolean
        Dim i As Integer
        Dim veltazoLen As Integer
        Dim veltazoEchoString As String
        Dim selIndex As Integer
        veltazoEchoString = seStr + ControlChars.CrLf

        ' Only elements 1 to mCount are used, and element 0 is left alone.
        For selIndex = 1 To mCount Step 1
            veltazoEchoString = veltazoEchoString + selIndex.ToString + "   " + lpKey(selIndex) + "<--" + ControlChars.CrLf
        Next selIndex
        veltazoEchoString = veltazoEchoString + "------------------------------"

        ' When the file is missing, every lpStr entry is set to "NoData" and the result is False.
        If IO.File.Exists(lpFile) = True Then
            veltazo96 = True
            For selIndex = 1 To mCount Step 1
                myroutine2 = "veltazo " + mCount.ToString
                lpDefaultString = sNoData
                ' The API writes into this 128-space buffer, and veltazoLen caps how much it may
                ' write, so longer values come back cut short.
                lpReturnedstring(selIndex) = Space(128)
                veltazoLen = Len(lpReturnedstring(selIndex))
                myOK = GetPrivateProfileString(seStr, lpKey(selIndex), lpDefaultString, lpReturnedstring(selIndex), veltazoLen, lpFile)
                lpStr(selIndex) = Trim(myDelDouble(lpReturnedstring(selIndex)))
                ' A ";" starts a comment, so "12 ; note" becomes "12"; a value with no ";" is kept
                ' whole.
                veltazoLen = InStr(lpStr(selIndex), ";")
                If veltazoLen > 0 Then
                    lpStr(selIndex) = Left(lpStr(selIndex), veltazoLen - 1).Trim
                End If
            Next selIndex

            ' A single key still holding "NoData" makes the whole read False, even a key whose
            ' stored value really is the text "NoData".
            For selIndex = 1 To mCount Step 1
                If lpStr(selIndex) = sNoData Then
                    veltazo96 = False
                End If
            Next selIndex
        Else
            veltazo96 = False
            For selIndex = 1 To mCount Step 1
                lpStr(selIndex) = sNoData
            Next selIndex
        End If

        myGetPrivateProfile = IIf(veltazo96, True, False)

        myroutine2 = "exit mygetprivateprofile"
        myRoutine = "successfully out of mygetprivateprofile"
        Exit Function
myErr:
        ' Retry runs the failing line again, Ignore goes on at the next line, and Abort leaves
        ' with the result still False.
        theAns = MsgBox(Err().Description + myErrPr + ControlChars.CrLf + myroutine2, myBTN, "VELTAZO informs error in: " + myRoutine)
        Select Case theAns
            Case = vbAbort
            Case = vbRetry
                Resume
            Case = vbIgnore
                Resume Next
        End Select
        Exit Function
    End Function


    Public Function myWritePrivateProfile(ByRef mCount As Integer) As Boolean
        Dim selIndex As Integer

        ' Like the read, this loop starts at element 1, since lpKey(0) is empty. The API results are
        ' never checked, so the function always returns True.
        For selIndex = 1 To mCount Step 1
            myOK = WritePrivateProfileString(seStr, lpKey(selIndex), lpStr(selIndex), lpFile)
        Next selIndex
        Return True
    End Function

    Public Function makeKEYandSTR(ByRef mCount As Integer) As Boolean
        Dim check As Boolean = False
        On Error GoTo myErr
        myRoutine = "makeKEYandSTR " & mCount

        ' Each array gets elements 0 to mCount, so mCount = 5 gives 6 entries. Existing entries
        ' are kept. All three arrays must be sized here before a read or write.
        ReDim Preserve lpKey(mCount), lpStr(mCount), lpReturnedstring(mCount)
        myRoutine = "successfully out of makekeyandstr"
        check = True
        Return check
myErr:
        theAns = MsgBox(Err().Description + myErrPr, myBTN, "VELTAZO informs error in: " + myRoutine)
        Select Case theAns
            Case = vbAbort
            Case = vbRetry
                Resume
            Case = vbIgnore
                Resume Next
        End Select


        Return check
    End Function
End Module
