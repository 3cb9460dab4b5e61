''' <summary>
''' Looks up Windows folder paths and lists files, environment variables and drives, mostly by
''' showing the results in message boxes. The Win32 and shell wrappers pass a string already filled
''' to a fixed size, which the API writes into, and then cut it back to the returned length or to
''' the first null character. The registry path opens a key under HKEY_LOCAL_MACHINE, reads a string
''' value in two calls (size, then data) and closes the key, sharing the handle through the module
''' field hKey. File and drive listings use a late-bound Scripting.FileSystemObject, and
''' ShowFileList leaves its result in the module array sFilesInDir.
''' </summary>
Public Module veltazo_folderNames
    ''' <summary>
    ''' The first eighteen members carry the same numbers as the CSIDL constants of the same names
    ''' further down, so either can be passed where a shell folder id is wanted; the last two match
    ''' none of those constants.
    ''' </summary>
    Public Enum SpecialFolderIDs As Integer
        sfidDESKTOP = 0
        sfidPROGRAMS = 2
        sfidPERSONAL = 5
        sfidFAVORITES = 6
        sfidSTARTUP = 7
        sfidRECENT = 8
        sfidSENDTO = 9
        sfidSTARTMENU = 11
        sfidDESKTOPDIRECTORY = 16
        sfidNETHOOD = 19
        sfidFONTS = 20
        sfidTEMPLATES = 21
        sfidCOMMON_STARTMENU = 22
        sfidCOMMON_PROGRAMS = 23
        sfidCOMMON_STARTUP = 24
        sfidCOMMON_DESKTOPDIRECTORY = 25
        sfidAPPDATA = 26
        sfidPRINTHOOD = 27
        'define special folder
        sfidProgramFiles = &H10000
        sfidCommonFiles = &H10001
    End Enum
    ''' <summary>
    ''' Filled by ShowFileList with names from index 1 upward; index 0 is left empty.
    ''' </summary>
    Public sFilesInDir() As String
    'for locating special folders
    Public Const gstrPROGRAMFILES = "$(ProgramFiles)"

    ' App path storage string in INI:
    Public Const gstrINI_APPDIR = "DefaultDir"

    ' Null value for string building:
    Public Const gstrNULL = ""
    ''' <summary>
    ''' Handle written by RegOpenKey when called from GetProgramDir and passed on to the query and
    ''' close calls; the registry wrappers' own hKey parameters hide this field inside them.
    ''' </summary>
    Public hKey As Integer
    ''' <summary>
    ''' These ANSI path calls write into the string passed ByVal, so the caller must pre-size it;
    ''' the returned count excludes the null, and 0 means failure.
    ''' </summary>
    Public Declare Function GetWindowsDirectory Lib "kernel32" _
        Alias "GetWindowsDirectoryA" _
        (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Public Declare Function GetSystemDirectory Lib "kernel32" _
        Alias "GetSystemDirectoryA" _
        (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' Unlike GetWindowsDirectory and GetSystemDirectory, the length comes before the buffer here
    ''' and in GetCurrentDirectory.
    ''' </summary>
    Public Declare Function GetTempPath Lib "kernel32" _
        Alias "GetTempPathA" _
        (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    Public Declare Function GetCurrentDirectory Lib "kernel32" _
        Alias "GetCurrentDirectoryA" _
        (ByVal nBufferLength As Integer, _
         ByVal lpBuffer As String) As Integer

    Public Declare Function GetTempFileName Lib "kernel32" _
        Alias "GetTempFileNameA" _
        (ByVal lpszPath As String, _
           ByVal lpPrefixString As String, _
           ByVal wUnique As Integer, _
           ByVal lpTempFileName As String) As Integer

    'for registry values
    Public Const ERROR_SUCCESS = 0  ' Registry function successful return.
    Public Const ERROR_MORE_DATA = 234 ' The data buffer is too small; the size is returned.
    Public Const REG_SZ = 1         ' Unicode nul terminated string
    Public Const gintMAX_SIZE = 255
    Public Const MAX_path1 As Integer = 260
    Public Const HKEY_LOCAL_MACHINE = &H80000002

    ' The Windows registry key where application file path is stored:
    Public strPathsKey As String
    Public Const strProgramFilesKey = "ProgramFilesDir"
    ' DLLs for accessing the Registry:
    Public Declare Function OSRegCloseKey _
                    Lib "advapi32" Alias "RegCloseKey" (ByVal hKey As Integer) As Integer
    Public Declare Function OSRegOpenKey _
                    Lib "advapi32" Alias "RegOpenKeyA" _
                    (ByVal hKey As Integer, ByVal lpszSubKey As String, ByRef phkResult As Integer) As Integer
    ''' <summary>
    ''' lpszData is a ByVal String, so a numeric 0 passed for it arrives as a text buffer rather
    ''' than a null pointer; lpcbdata is both the buffer size going in and the size needed coming
    ''' out.
    ''' </summary>
    Public Declare Function OSRegQueryValueEx _
                    Lib "advapi32" Alias "RegQueryValueExA" _
                    (ByVal hKey As Integer, ByVal lpszValueName As String, _
                     ByVal lpszReserved As Integer, _
                     ByRef lpszType As Integer, _
                     ByVal lpszData As String, ByRef lpcbdata As Integer) As Integer
    ''' <summary>
    ''' On success the item list returned in pidl is allocated by the shell and must be released
    ''' with CoTaskMemFree.
    ''' </summary>
    Public Declare Function SHGetSpecialFolderLocation Lib "shell32" _
        (ByVal hwndOwner As Integer, ByVal nFolder As Integer, _
        ByRef pidl As IntPtr) As Integer

    Public Declare Function SHGetPathFromIDList Lib "shell32.dll" _
        (ByVal pidl As IntPtr, ByVal pszPath As String) As Integer

    Public Declare Sub CoTaskMemFree Lib "ole32" _
                                       (ByVal pv As IntPtr)
    'for special folders
    Public Const MAX_PATH = 260
    ' Special Folder Constants
    Public Const CSIDL_DESKTOP = &H0
    Public Const CSIDL_INTERNET = &H1
    Public Const CSIDL_PROGRAMS = &H2
    Public Const CSIDL_CONTROLS = &H3
    Public Const CSIDL_PRINTERS = &H4
    Public Const CSIDL_PERSONAL = &H5
    Public Const CSIDL_FAVORITES = &H6
    Public Const CSIDL_STARTUP = &H7
    Public Const CSIDL_RECENT = &H8
    Public Const CSIDL_SENDTO = &H9
    Public Const CSIDL_BITBUCKET = &HA
    Public Const CSIDL_STARTMENU = &HB
    Public Const CSIDL_DESKTOPDIRECTORY = &H10
    Public Const CSIDL_DRIVES = &H11
    Public Const CSIDL_NETWORK = &H12
    Public Const CSIDL_NETHOOD = &H13
    Public Const CSIDL_FONTS = &H14
    Public Const CSIDL_TEMPLATES = &H15
    Public Const CSIDL_COMMON_STARTMENU = &H16
    Public Const CSIDL_COMMON_PROGRAMS = &H17
    Public Const CSIDL_COMMON_STARTUP = &H18
    Public Const CSIDL_COMMON_DESKTOPDIRECTORY = &H19
    Public Const CSIDL_APPDATA = &H1A
    Public Const CSIDL_PRINTHOOD = &H1B
    Public Const CSIDL_LOCAL_APPDATA = &H1C
    Public Const CSIDL_ALTSTARTUP = &H1D
    Public Const CSIDL_COMMON_ALTSTARTUP = &H1E
    Public Const CSIDL_COMMON_FAVORITES = &H1F
    Public Const CSIDL_INTERNET_CACHE = &H20
    Public Const CSIDL_COOKIES = &H21
    Public Const CSIDL_HISTORY = &H22
    Public Const CSIDL_COMMON_APPDATA = &H23
    Public Const CSIDL_WINDOWS = &H24
    Public Const CSIDL_SYSTEM = &H25
    Public Const CSIDL_PROGRAM_FILES = &H26
    Public Const CSIDL_MYPICTURES = &H27
    Public Const CSIDL_PROFILE = &H28
    Public Const CSIDL_PROGRAM_FILES_COMMON = &H2B
    Public Const CSIDL_COMMON_TEMPLATES = &H2D
    Public Const CSIDL_COMMON_DOCUMENTS = &H2E
    Public Const CSIDL_COMMON_ADMINTOOLS = &H2F
    Public Const CSIDL_ADMINTOOLS = &H30

    ''' <summary>
    ''' Returns the ProgramFilesDir value under SOFTWARE\Microsoft\Windows\CurrentVersion, or ""
    ''' when the key cannot be opened or the value cannot be read as a string.
    ''' </summary>
    Public Function GetProgramDir() As String
        Dim strRet As String = ""

        ' myRoutine is shown as the title of the error box, so it is set before any call that
        ' could fail.
        myRoutine = "GetProgramDir"
        On Error GoTo errHandler
        strPathsKey = RegPathWinCurrentVersion()
        ' The key is closed only in this branch, because only a successful open leaves a valid
        ' handle in hKey.
        If RegOpenKey(HKEY_LOCAL_MACHINE, strPathsKey, hKey) Then
            ' strRet is left at "" when the query fails, so a missing or non-string value also
            ' yields "".
            Dim blnOk As Boolean = RegQueryStringValue(hKey, strProgramFilesKey, strRet)

            ' Close the key, we're done with it.
            blnOk = RegCloseKey(hKey)

            GetProgramDir = strRet
        Else
            GetProgramDir = ""
        End If
        ' Overwritten on the normal exit so a later error box does not name this routine.
        myRoutine = "successfully out of getprogramdeir"

        Exit Function
errHandler:
        ' Retry runs the failing line again, Ignore goes on at the next line, and Abort leaves
        ' the function with whatever return value is already set.
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
    End Function

    ''' <summary>
    ''' The buffer holds 260 spaces; after the call the path ends at the null that GetTempPath
    ''' writes. For "C:\Temp\" the null sits at position 9, so Left keeps 8 characters. The call's
    ''' return value is not used.
    ''' </summary>
    Public Function GetTempDir() As String
        Dim lngLen As Integer, lngX As Integer
        Dim strTmp As String
        strTmp = Space$(MAX_path1)
        lngLen = MAX_path1
        lngX = GetTempPath(lngLen, strTmp)

        ' When no null is present the buffer was not written, and "" is returned.
        If InStr(1, strTmp, vbNullChar) > 0 Then
            GetTempDir = Left$(strTmp, InStr(2, strTmp, vbNullChar) - 1)
        Else
            GetTempDir = ""
        End If
    End Function
    ''' <summary>
    ''' GetCurrentDirectory returns the number of characters written without the null, so Left keeps
    ''' exactly the path; a return of 0 on failure gives "".
    ''' </summary>
    Public Function GetCurrentDir() As String
        ' Returns the active directory.
        Dim lngLen As Integer, strTmp As String

        lngLen = 256
        strTmp = Space$(lngLen)
        lngLen = GetCurrentDirectory(Len(strTmp), strTmp)
        GetCurrentDir = Left$(strTmp, lngLen)
    End Function
    ''' <summary>
    ''' Same pattern as GetCurrentDir, with the buffer passed before its length.
    ''' </summary>
    Public Function GetSystemDir() As String
        ' Returns the Windows system directory.

        Dim lngLen As Integer, strTmp As String
        lngLen = 256
        strTmp = Space$(lngLen)
        lngLen = GetSystemDirectory(strTmp, Len(strTmp))
        GetSystemDir = Left$(strTmp, lngLen)
    End Function
    Function GetWindowsDir() As String
        ' Returns the Windows directory.
        Dim lngLen As Integer
        Dim strTmp As String

        strTmp = Space$(256)
        lngLen = GetWindowsDirectory(strTmp, Len(strTmp))
        GetWindowsDir = Left$(strTmp, lngLen)
    End Function

    Public Function RegPathWinCurrentVersion() As String
        ' Returns the path to the Windows Registry key where general
        ' Windows path information is stored:
        RegPathWinCurrentVersion = "SOFTWARE\Microsoft\Windows\CurrentVersion"
    End Function
    ''' <summary>
    ''' On Error GoTo 0 turns off handling here, so a runtime error goes up to the caller's handler,
    ''' such as the one in GetProgramDir.
    ''' </summary>
    Public Function RegOpenKey(hKey As Integer, lpszSubKey As String, ByRef phkResult As Integer) As Boolean
        ' Open the specified Registry key.  Returns True if successful or
        ' False if not (which means the key doesn't exist or there was an
        ' error).

        Dim lngStatus As Integer

        On Error GoTo 0

        ' Open the Registry key.
        lngStatus = OSRegOpenKey(hKey, lpszSubKey, phkResult)

        ' Determine the return value.
        RegOpenKey = (lngStatus = ERROR_SUCCESS)
    End Function


    ''' <summary>
    ''' Reads in two passes. The first call, with a size of 0, returns only the value's type and the
    ''' byte count it needs. The second call reads into a buffer of that size. For "C:\Program
    ''' Files" the count is 17 (16 characters plus the null), and StripTerminator then cuts the
    ''' result to 16. strData is changed only when the second read succeeds.
    ''' </summary>
    Public Function RegQueryStringValue(hKey As Integer, _
     strValueName As String, ByRef strData As String) As Boolean
        ' Returns a string value from an open Registry key.

        ' Returns True if successful or False otherwise.

        Dim lngStatus As Integer
        Dim lngDwType As Integer
        Dim lngDwData As Integer
        Dim strBuffer As String
        Dim blnRet As Boolean

        blnRet = False
        On Error GoTo 0

        ' Retrieve the key's type and size: the one-character buffer of size 0 is too small.
        lngStatus = OSRegQueryValueEx(hKey, strValueName, _
                                      0, lngDwType, 0, lngDwData)
        ' ERROR_MORE_DATA is the expected answer to the first call, because its buffer is too
        ' small; ERROR_SUCCESS is also accepted.
        If lngStatus = ERROR_SUCCESS Or lngStatus = ERROR_MORE_DATA Then
            ' Only REG_SZ is read; any other type returns False and leaves strData unchanged.
            If lngDwType = REG_SZ Then
                ' Create a buffer
                strBuffer = New String(" "c, lngDwData)
                ' Retrieve the key's value.
                lngStatus = OSRegQueryValueEx(hKey, strValueName, _
                                              0, 0, strBuffer, lngDwData)
                If lngStatus = ERROR_SUCCESS Then
                    blnRet = True
                    strData = StripTerminator(strBuffer)
                End If
            End If
        End If

        'Return the result
        RegQueryStringValue = blnRet
    End Function

    ''' <summary>
    ''' Returns True only when RegCloseKey reports ERROR_SUCCESS; GetProgramDir stores the result
    ''' without checking it.
    ''' </summary>
    Public Function RegCloseKey(hKey As Integer) As Boolean
        ' Close the currently open Registry key.

        Dim lngStatus As Integer
        On Error GoTo 0

        ' Close the Registry key.

        lngStatus = OSRegCloseKey(hKey)

        RegCloseKey = (lngStatus = ERROR_SUCCESS)
    End Function


    ''' <summary>
    ''' Cuts the string at its first null, so "abc" followed by a null and padding gives "abc"; a
    ''' string with no null is returned unchanged.
    ''' </summary>
    Public Function StripTerminator(strString As String) As String
        Dim intZeroPos As Integer
        ' Search the input string for a null character.
        intZeroPos = InStr(strString, vbNullChar)

        If intZeroPos > 0 Then
            StripTerminator = Left$(strString, intZeroPos - 1)
        Else
            StripTerminator = strString
        End If
    End Function
    ''' <summary>
    ''' Takes one of the CSIDL values. A result of 0 from SHGetSpecialFolderLocation means success.
    ''' The path buffer starts as 262 nulls, so the first null after the call marks the end of the
    ''' path. On failure the function returns an error sentence instead of raising, so callers must
    ''' test the text.
    ''' </summary>
    Public Function GetShellFolderPath(CSIDL As Integer) As String
        Dim strPath As String
        Dim lngPidl As IntPtr
        Dim lngRes As Integer
        myRoutine = "GetShellFolderPath start"
        lngRes = SHGetSpecialFolderLocation(0, CSIDL, lngPidl)
        If lngRes = 0 Then
            strPath = New String(Chr(0), 262)
            If SHGetPathFromIDList(lngPidl, strPath) Then
                GetShellFolderPath = Left(strPath, InStr(1, strPath, Chr(0)) - 1)
            Else : GetShellFolderPath = "error in GetShellFolderPath=not found"
            End If
        Else : GetShellFolderPath = "error in GetShellFolderlocation=not found"
        End If

        myRoutine = "GetShellFolderPath end"
        ' The item list is freed, with the shell's allocator, on every path where
        ' SHGetSpecialFolderLocation set it.
        If lngPidl <> IntPtr.Zero Then Call CoTaskMemFree(lngPidl)
    End Function

    ''' <summary>
    ''' Finds the first environment entry whose name starts with nm, ignoring case, and shows its
    ''' index, length and value. The right side of the comparison cuts nm plus "=" back to Len(nm),
    ''' so it tests a prefix only: "path" can match "PATHEXT" if that entry comes first. An empty nm
    ''' matches the first entry. The function returns "" in every case.
    ''' </summary>
    Function getEnvironmentFolder(ByRef nm As String) As String

        Dim strTemp As String, strTemp2 As String
        Dim strMsg As String
        Dim intPos1 As Integer, intLen As Integer
        Dim intCount As Integer, intX As Integer

        strMsg = ""
        getEnvironmentFolder = ""
        strTemp2 = Trim(nm)
        intX = Len(strTemp2)
        intCount = 1
        Do
            ' Environ(n) is 1-based and returns "" past the last entry, which ends the loop.
            strTemp = Environ(intCount)
            If UCase(Left(strTemp, intX)) = Left(UCase(strTemp2) & "=", intX) Then
                intPos1 = InStr(strTemp, "=")
                ' The name is taken from the entry itself so the message shows its real spelling.
                If intPos1 > 0 Then strTemp2 = Left(strTemp, intPos1 - 1)
                intLen = Len(Environ(UCase(strTemp2)))
                strMsg = strTemp2 & " entry = " & intCount & " and length = " & intLen & vbCrLf & vbCrLf & vbCrLf & Environ(UCase(strTemp2))
                Exit Do
            End If
            intCount = intCount + 1
        Loop Until strTemp = ""

        ' intLen stays 0 when nothing matched, so the message says the variable does not exist.
        If intLen > 0 Then
            MsgBox(strMsg)
        Else
            MsgBox("No '" & strTemp2 & "' environment variable exists.")
        End If
    End Function

    ''' <summary>
    ''' The empty entry that stops the loop is still appended, so the list ends with a blank line.
    ''' The function returns "".
    ''' </summary>
    Public Function getEnvironments() As String
        Dim strTemp As String
        Dim strMsg As String
        Dim intCount As Integer
        getEnvironments = ""
        strMsg = ""

        ' Lists at most 30 entries. It stops earlier at the first empty entry.
        For intCount = 1 To 30
            strTemp = Environ(intCount)
            strMsg = strMsg & strTemp & vbCrLf
            If strTemp = "" Then Exit For
        Next
        MsgBox(strMsg)
    End Function
    ''' <summary>
    ''' Lists every file in the folder, then copies those with the given extension into sFilesInDir.
    ''' sFolderSpec and sExtension are ByRef and are rewritten with the normalized path and the
    ''' trimmed extension. The function always returns -1.
    ''' </summary>
    Public Function ShowFileList(ByRef sFolderSpec As String, ByRef sExtension As String) As Integer
        ' lists the files in the given folder
        '       Shows files from the specified extension.
        'the extension can be blank if the files without an extension are wanted
        'if the extension is an asterisk(*) then all files are shown
        sExtension = Trim(sExtension)
        Dim bAllFiles As Boolean
        bAllFiles = IIf(sExtension = "*", True, False)
        Dim FSO As Object
        Dim oFolder As Object
        Dim oFiles As Object
        Dim oFile As Object
        Dim strList() As String
        Dim s1 As String
        Dim i As Integer, j As Integer

        FSO = CreateObject("Scripting.FileSystemObject")
        oFolder = FSO.GetFolder(sFolderSpec)

        ' If folder spec was a path, reset to normalized.
        sFolderSpec = oFolder.Path
        oFiles = oFolder.Files

        ' Each file is written into the last slot and a new empty slot is added, so names start at
        ' index 1. With 3 files the upper bound ends at 4 and is then cut back to 3. With no files
        ' it ends at 0, and the later loops do not run.
        ReDim strList(1)
        s1 = ""
        For Each oFile In oFiles
            strList(UBound(strList)) = oFile.Name
            ReDim Preserve strList(UBound(strList) + 1)
            s1 = s1 & oFile.Name & vbNewLine
        Next
        ReDim Preserve strList(UBound(strList) - 1)
        MsgBox(s1, vbInformation, "In folder: " & sFolderSpec)

        If bAllFiles Then
            ReDim sFilesInDir(UBound(strList))
            For i = 1 To UBound(strList)
                sFilesInDir(i) = strList(i)
            Next
        Else
            'Loop through the files and display the ones of specified extension.
            ReDim sFilesInDir(1)
            For i = 1 To UBound(strList)
                s1 = strList(i)
                ' The extension is everything after the first dot, so "a.tar.gz" matches "tar.gz"
                ' but not "gz"; the comparison ignores case and surrounding spaces.
                j = InStr(s1, ".")
                If j > 0 Then
                    If LCase(sExtension) = Trim(LCase(Mid$(s1, j + 1))) Then
                        sFilesInDir(UBound(sFilesInDir)) = strList(i)
                        ReDim Preserve sFilesInDir(UBound(sFilesInDir) + 1)
                    End If
                Else
                    ' Names with no dot are kept only when an empty extension was asked for.
                    If sExtension = "" Then
                        sFilesInDir(UBound(sFilesInDir)) = strList(i)
                        ReDim Preserve sFilesInDir(UBound(sFilesInDir) + 1)
                    End If
                End If
            Next
            ' The array always ends with one spare slot, so a bound of 2 or more means at least
            ' one match and the spare slot is dropped; otherwise slot 1 holds the marker text.
            j = UBound(sFilesInDir)
            If j >= 2 Then
                ReDim Preserve sFilesInDir(UBound(sFilesInDir) - 1)
            Else
                sFilesInDir(UBound(sFilesInDir)) = "No_files_found"
            End If
        End If
        s1 = ""
        For i = 1 To UBound(sFilesInDir)
            s1 = s1 & sFilesInDir(i) & vbNewLine
        Next
        MsgBox(s1, vbInformation, "Extension: " & sExtension)

        Return -1
    End Function
    ''' <summary>
    ''' Returns the first ready drive whose volume name equals sVol, ignoring case, as the drive
    ''' item converted to text, or "-1" when none matches. bShowType is tested as a Boolean; when it
    ''' is true, the drive type is also shown.
    ''' </summary>
    Public Function getDriveLetterFromVolumeName(ByRef sVol As String, ByRef bShowType As Object) As String

        Dim sTemp As String, sTemp2 As String
        Dim colDrives, d, oDrive As Object, oFSO As Object
        Dim sDttyp As String
        sDttyp = ""
        getDriveLetterFromVolumeName = "-1"
        oFSO = CreateObject("Scripting.FileSystemObject")
        colDrives = oFSO.Drives

        For Each d In colDrives
            oDrive = oFSO.GetDrive(oFSO.GetDriveName(oFSO.GetAbsolutePathName(d)))
            ' Drives that are not ready are skipped, since their volume name cannot be read.
            If oDrive.isready Then
                If UCase(oDrive.VolumeName) = UCase(sVol) Then
                    getDriveLetterFromVolumeName = d
                    If bShowType Then
                        ' DriveType codes 0 to 5 are the FileSystemObject drive types; any other
                        ' code leaves sDttyp empty.
                        Select Case oDrive.DriveType
                            Case 0 : sDttyp = "Unknown"
                            Case 1 : sDttyp = "Removable"
                            Case 2 : sDttyp = "Fixed"
                            Case 3 : sDttyp = "Network"
                            Case 4 : sDttyp = "CD-ROM"
                            Case 5 : sDttyp = "RAM Disk"
                        End Select
                        MsgBox(sDttyp, vbInformation, "Drive Type is:")
                    End If
                    Exit For
                End If
            End If
        Next

    End Function
    ''' <summary>
    ''' Builds a tab-separated table of ready drives, with a type column only when bShowType is
    ''' true. Some type names are padded with spaces so the tabs line up. The "-1" set first is
    ''' always replaced by the finished text.
    ''' </summary>
    Public Function getDriveLettersAndVolumeNames(ByRef bShowType As Object) As String
        Dim sEtr As String, sTemp As String, sTemp2 As String, iBs As Integer
        Dim colDrives, oDrive, d, fso As Object, Msg As String, sDttyp As String
        sDttyp = ""
        getDriveLettersAndVolumeNames = "-1"
        Msg = "Type     " + vbTab + "DR" + vbTab + "Volume" + vbNewLine
        Msg = Msg & "--------------------------------------------" & vbNewLine

        fso = CreateObject("Scripting.FileSystemObject")
        colDrives = fso.Drives
        For Each d In colDrives
            oDrive = fso.GetDrive(fso.GetDriveName(fso.GetAbsolutePathName(d)))
            If oDrive.isready Then
                If bShowType Then
                    Select Case oDrive.DriveType
                        Case 0 : sDttyp = "Unknown"
                        Case 1 : sDttyp = "Removable"
                        Case 2 : sDttyp = "Fixed    "
                        Case 3 : sDttyp = "Network"
                        Case 4 : sDttyp = "CD-ROM "
                        Case 5 : sDttyp = "RAM Disk"
                    End Select
                    Msg = Msg & sDttyp & vbTab
                Else
                End If
                Msg = Msg & d & vbTab & oDrive.VolumeName & vbNewLine
            End If
        Next

        ' Dropping the last two characters removes the final carriage return and line feed,
        ' including the one after the dashes when no drive is ready.
        iBs = Len(Msg)
        getDriveLettersAndVolumeNames = Left(Msg, iBs - 2)
    End Function

End Module
