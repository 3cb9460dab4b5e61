''' <summary>
''' Wraps the ANSI registry functions of advapi32 so that callers can address keys with one path
''' string such as HKCU\Software\X, and can create, test, enumerate and delete keys and read and
''' write string, DWORD and binary values. Each public call first passes the path through GetKeys,
''' which stores the root handle in hKey and the subkey in sKey; the opened key handle goes into
''' mainKey, so every call overwrites these shared fields. The write methods check KeyExists first
''' and, when CreateKeyIfDoesntExists is True (the constructor sets it), create the missing key
''' before writing. Binary data travels as space-separated hex text, converted by StrToBin and
''' BinToStr. ExportToReg and ImportFromReg build on these methods to write and replay REGEDIT4 text
''' files, and the export recurses through subkeys.
''' </summary>
Class clsRegistryAccess

    ''' <summary>
    ''' Predefined root key handles of the Win32 registry, passed as the hKey argument of the API
    ''' calls; GetKeys maps path prefixes onto them.
    ''' </summary>
    Public Enum rcMainKey
        HKEY_CLASSES_ROOT = -2147483648
        HKEY_CURRENT_USER = -2147483647
        HKEY_LOCAL_MACHINE = -2147483646
        HKEY_USERS = -2147483645
        HKEY_PERFORMANCE_DATA = -2147483644
        HKEY_CURRENT_CONFIG = -2147483643
        HKEY_DYN_DATA = -2147483642
    End Enum

    'registry value types
    Public Enum rcRegType
        REG_NONE = 0
        REG_SZ = 1
        REG_EXPAND_SZ = 2
        REG_BINARY = 3
        REG_DWORD = 4
        ''' <summary>
        ''' Shares the value 4 with REG_DWORD, so a comparison against either name matches the same
        ''' values.
        ''' </summary>
        REG_DWORD_LITTLE_ENDIAN = 4
        REG_DWORD_BIG_ENDIAN = 5
        REG_LINK = 6
        REG_MULTI_SZ = 7
        REG_RESOURCE_LIST = 8
        REG_FULL_RESOURCE_DESCRIPTOR = 9
        REG_RESOURCE_REQUIREMENTS_LIST = 10
    End Enum

    ''' <summary>
    ''' Win32 result codes of the registry functions; ERROR_NO_MORE_ITEMS ends the enumeration loops
    ''' and ERROR_MORE_DATA counts as found in ValueExists.
    ''' </summary>
    Private Const ERROR_SUCCESS As Integer = 0
    Private Const ERROR_BADDB As Integer = 1009
    Private Const ERROR_BADKEY As Integer = 1010
    Private Const ERROR_CANTOPEN As Integer = 1011
    Private Const ERROR_CANTREAD As Integer = 1012
    Private Const ERROR_CANTWRITE As Integer = 1013
    Private Const ERROR_OUTOFMEMORY As Integer = 14
    Private Const ERROR_INVALID_PARAMETER As Integer = 87
    Private Const ERROR_ACCESS_DENIED As Integer = 5
    Private Const ERROR_NO_MORE_ITEMS As Integer = 259
    Private Const ERROR_MORE_DATA As Integer = 234

    Private Const KEY_QUERY_VALUE As Integer = &H1
    Private Const KEY_SET_VALUE As Integer = &H2
    Private Const KEY_CREATE_SUB_KEY As Integer = &H4
    Private Const KEY_ENUMERATE_SUB_KEYS As Integer = &H8
    Private Const KEY_NOTIFY As Integer = &H10
    Private Const KEY_CREATE_LINK As Integer = &H20
    Private Const READ_CONTROL As Integer = &H20000
    Private Const WRITE_DAC As Integer = &H40000
    Private Const WRITE_OWNER As Integer = &H80000
    Private Const SYNCHRONIZE As Integer = &H100000

    Private Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Private Const STANDARD_RIGHTS_READ As Integer = &H20000
    Private Const STANDARD_RIGHTS_WRITE As Integer = &H20000
    Private Const STANDARD_RIGHTS_EXECUTE As Integer = &H20000
    Private Const STANDARD_RIGHTS_ALL As Integer = &H1F0000

    ''' <summary>
    ''' Access masks for RegOpenKeyEx: KeyExists and KillKey open with KEY_ALL_ACCESS, the read
    ''' methods use KEY_READ and the write methods use KEY_WRITE.
    ''' </summary>
    Private Const KEY_READ As Integer = &H20019
    Private Const KEY_WRITE As Integer = &H20006
    Private Const KEY_EXECUTE As Integer = &H20019
    Private Const KEY_ALL_ACCESS As Integer = &HF003F

    '--------------------------------------------------------
    ' Win32 Declarations (these are kept private)

    Private Declare Function RegOpenKey Lib "advapi32.dll" _
                      Alias "RegOpenKeyA" _
               (ByVal hKey As Integer, ByVal lpSubKey As String, _
                ByRef phkResult As Integer) As Integer

    ''' <summary>
    ''' The A entry points take ANSI strings, which is how Declare marshals String by default;
    ''' handles are passed as 32-bit Integer values throughout.
    ''' </summary>
    Private Declare Function RegOpenKeyEx Lib "advapi32.dll" _
                      Alias "RegOpenKeyExA" _
               (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, _
                ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer

    Private Declare Function RegCloseKey Lib "advapi32.dll" _
               (ByVal hKey As Integer) As Integer

    Private Declare Function RegCreateKey Lib "advapi32.dll" _
                      Alias "RegCreateKeyA" _
               (ByVal hKey As Integer, ByVal lpSubKey As String, _
                ByRef phkResult As Integer) As Integer

    Private Declare Function RegDeleteKey Lib "advapi32.dll" _
                      Alias "RegDeleteKeyA" _
               (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer

    ''' <summary>
    ''' lpcbName goes in as the buffer size and comes back as the length of the name written, which
    ''' EnumKeys uses to cut the space-padded buffer.
    ''' </summary>
    Private Declare Function RegEnumKeyEx Lib "advapi32.dll" _
                      Alias "RegEnumKeyExA" _
               (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpName As String, _
                ByRef lpcbName As Integer, ByVal lpReserved As Integer, ByVal lpClass As String, _
                ByRef lpcbClass As Integer, ByRef lpftLastWriteTime As Long) As Integer

    ''' <summary>
    ''' In EnumValues the variable lBufLen is bound to lpcbValueName and lNameLen to lpcbData, so
    ''' each variable holds the opposite length to the one its name suggests.
    ''' </summary>
    Private Declare Function RegEnumValue Lib "advapi32.dll" _
                      Alias "RegEnumValueA" _
               (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As String, _
                ByRef lpcbValueName As Integer, ByVal lpReserved As Integer, ByRef lpType As Integer, _
                ByVal lpData As String, ByRef lpcbData As Integer) As Integer

    Private Declare Function RegQueryValueEx Lib "advapi32.dll" _
                      Alias "RegQueryValueExA" _
               (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, _
                ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer


    ''' <summary>
    ''' Same entry point as RegQueryValueEx, but lpData is a ByRef Integer, so a DWORD's four bytes
    ''' land directly in the caller's variable.
    ''' </summary>
    Private Declare Function RegQueryValueExA Lib "advapi32.dll" _
                      Alias "RegQueryValueExA" _
               (ByVal hKey As Integer, ByVal lpValueName As String, _
                ByVal lpReserved As Integer, ByRef lpType As Integer, _
                ByRef lpData As Integer, ByRef lpcbData As Integer) As Integer

    Private Declare Function RegSetValueEx Lib "advapi32.dll" _
                      Alias "RegSetValueExA" _
               (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, _
                ByVal dwType As Integer, ByVal lpData As String, ByVal cbData As Integer) As Integer

    ''' <summary>
    ''' The three RegSetValueExA declarations differ only in lpData: a String for text, a ByRef
    ''' Integer for a DWORD, and a ByRef Byte through which WriteBinary passes ARR_DATI(1) together
    ''' with a byte count.
    ''' </summary>
    Private Declare Function RegSetValueExA Lib "advapi32.dll" _
                       Alias "RegSetValueExA" _
                (ByVal hKey As Integer, ByVal lpValueName As String, _
                 ByVal Reserved As Integer, ByVal dwType As Integer, _
                 ByRef lpData As Integer, ByVal cbData As Integer) As Integer

    Private Declare Function RegSetValueExB Lib "advapi32.dll" _
                       Alias "RegSetValueExA" _
                (ByVal hKey As Integer, ByVal lpValueName As String, _
                 ByVal Reserved As Integer, ByVal dwType As Integer, _
                 ByRef lpData As Byte, ByVal cbData As Integer) As Integer


    Private Declare Function RegDeleteValue Lib "advapi32.dll" _
                      Alias "RegDeleteValueA" _
               (ByVal hKey As Integer, ByVal lpValueName As String) As Integer

    '--------------------------------------------------------
    ' improved class for Registry
    Private hKey As Integer
    ''' <summary>
    ''' Handle of the key opened by the most recent call; the methods close it themselves, and
    ''' several then return its value as a nonzero success marker.
    ''' </summary>
    Private mainKey As Integer
    ''' <summary>
    ''' Subkey part of the last path split by GetKeys, meaning the text after the first backslash.
    ''' </summary>
    Private sKey As String
    Private lBufferSize As Integer
    Private lDataSize As Integer
    Private ByteArray() As Byte
    ''' <summary>
    ''' Backs CreateKeyIfDoesntExists; the constructor sets it to True, and ImportFromReg forces it
    ''' to True while it runs.
    ''' </summary>
    Private createNoExists As Boolean
    ''' <summary>
    ''' Scratch slot for return values; ValueExists and addShell read it back after assigning it.
    ''' </summary>
    Private lRet As Integer

    ''' <summary>
    ''' When True, WriteString, WriteDWORD and WriteBinary create a missing key before writing; when
    ''' False they return 0 for a missing key.
    ''' </summary>
    Public Property CreateKeyIfDoesntExists() As Boolean
        Get
            Return createNoExists
        End Get
        Set(ByVal Value As Boolean)
            createNoExists = Value
        End Set
    End Property

    ''' <summary>
    ''' Long root names are first shortened to four-letter forms, and the first four characters then
    ''' select the root. For example, HKEY_LOCAL_MACHINE\Software\X becomes HKLM\Software\X, iPos is
    ''' 5, the root is HKEY_LOCAL_MACHINE and sKey becomes Software\X. sPath is ByRef, so the
    ''' caller's variable receives the shortened form.
    ''' </summary>
    Private Function GetKeys(ByRef sPath As String, ByRef sKey As String) As rcMainKey

        Dim iPos As Integer
        Dim sGetMainKey As String

        sPath = Replace(sPath, "HKEY_CURRENT_USER", "HKCU", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_LOCAL_MACHINE", "HKLM", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_CLASSES_ROOT", "HKCR", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_USERS", "HKUS", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_PERFORMANCE_DATA", "HKPD", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_DYN_DATA", "HKDD", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKEY_CURRENT_CONFIG", "HKCC", , , CompareMethod.Text)
        iPos = InStr(1, sPath, "\")

        ' Without a backslash the whole text must be a root name such as HKCU, and the empty
        ' subkey addresses the root itself.
        If iPos = 0 Then
            sGetMainKey = UCase(sPath)
            sKey = ""
        Else
            ' Only the first four characters are read as the root, so the path must begin with a
            ' short or long root name.
            sGetMainKey = UCase(Left(sPath, 4))
            sKey = Right(sPath, Len(sPath) - iPos)
        End If

        Select Case sGetMainKey
            Case "HKCU" : GetKeys = rcMainKey.HKEY_CURRENT_USER
            Case "HKLM" : GetKeys = rcMainKey.HKEY_LOCAL_MACHINE
            Case "HKCR" : GetKeys = rcMainKey.HKEY_CLASSES_ROOT
            Case "HKUS" : GetKeys = rcMainKey.HKEY_USERS
            Case "HKPD" : GetKeys = rcMainKey.HKEY_PERFORMANCE_DATA
            Case "HKDD" : GetKeys = rcMainKey.HKEY_DYN_DATA
            Case "HKCC" : GetKeys = rcMainKey.HKEY_CURRENT_CONFIG
            ' An unrecognised root yields -1, which matches none of the root handles above.
            Case Else : GetKeys = CType(-1, rcMainKey)
        End Select
    End Function

    ''' <summary>
    ''' RegCreateKey creates the key, or opens it if it already exists, and the handle is closed at
    ''' once; the returned value only serves as a nonzero success marker, and 0 means failure.
    ''' </summary>
    Public Function CreateKey(ByVal sPath As String) As Integer

        hKey = GetKeys(sPath, sKey)

        If RegCreateKey(hKey, sKey, mainKey) = ERROR_SUCCESS Then
            lRet = RegCloseKey(mainKey)
            Return mainKey
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Opens the key named by the path and asks RegDeleteKey to delete it through an empty subkey
    ''' name; the return value shows only whether the open succeeded, not what the delete did.
    ''' </summary>
    Public Function KillKey(ByVal sPath As String) As Integer

        hKey = GetKeys(sPath, sKey)

        If RegOpenKeyEx(hKey, sKey, 0, KEY_ALL_ACCESS, mainKey) = ERROR_SUCCESS Then
            lRet = RegDeleteKey(mainKey, "")
            lRet = RegCloseKey(mainKey)
            Return mainKey
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Existence is tested by opening with KEY_ALL_ACCESS, so a key that exists but refuses full
    ''' access reports False.
    ''' </summary>
    Public Function KeyExists(ByVal sPath As String) As Boolean

        hKey = GetKeys(sPath, sKey)

        If RegOpenKeyEx(hKey, sKey, 0, KEY_ALL_ACCESS, mainKey) = ERROR_SUCCESS Then
            KeyExists = True
            lRet = RegCloseKey(mainKey)
        Else
            KeyExists = False
        End If

    End Function

    ''' <summary>
    ''' Returns the number of direct subkeys and fills Key with their names, or returns -1 when the
    ''' key cannot be opened; with no subkeys it returns 0 and Key stays erased.
    ''' </summary>
    Public Function EnumKeys(ByVal sPath As String, ByRef Key() As String) As Integer

        hKey = GetKeys(sPath, sKey)
        Erase Key ' ripulisce il contenuto dell'array

        If RegOpenKey(hKey, sKey, mainKey) = ERROR_SUCCESS Then

            EnumKeys = 0

            ' BufLen comes back as the length of each name, so Left cuts off the padding; both the
            ' buffer and the length are reset after each index because the API overwrites them.
            Dim Buf As String = Space(255)
            Dim BufLen As Integer = Len(Buf)

            While RegEnumKeyEx(mainKey, EnumKeys, Buf, BufLen, 0, "", 0, 0) <> ERROR_NO_MORE_ITEMS
                ' The array grows by one slot per name, so its upper bound is always the count
                ' minus one.
                ReDim Preserve Key(0 To EnumKeys)
                Key(EnumKeys) = Left(Buf, BufLen)
                EnumKeys = EnumKeys + 1
                Buf = Space(255)
                BufLen = Len(Buf)
            End While

            lRet = RegCloseKey(mainKey)

        Else
            EnumKeys = -1
        End If

    End Function
    ''' <summary>
    ''' Asks only for index 0: any result other than ERROR_NO_MORE_ITEMS means there is at least one
    ''' subkey, and the loop exits after its first pass.
    ''' </summary>
    Public Function HaveSubkey(sPath As String) As Boolean
        hKey = GetKeys(sPath, sKey)

        If RegOpenKey(hKey, sKey, mainKey) = ERROR_SUCCESS Then

            Dim index As Integer = 0
            Dim Buf As String = Space(255)
            Dim BufLen As Integer = Len(Buf)
            HaveSubkey = False

            While RegEnumKeyEx(mainKey, index, Buf, BufLen, 0, "", 0, 0) <> ERROR_NO_MORE_ITEMS
                HaveSubkey = True
                Exit While
            End While

            lRet = RegCloseKey(mainKey)

        Else
            HaveSubkey = False
        End If
    End Function
    ''' <summary>
    ''' Makes sure the key exists, or returns 0, then opens it for writing and stores sValue as
    ''' REG_SZ; on success it returns the closed handle value as a nonzero marker, otherwise 0.
    ''' </summary>
    Public Function WriteString(ByVal sPath As String, ByVal sName As String, ByVal sValue As String) As Integer
        If KeyExists(sPath) = False Then
            If createNoExists Then
                Call CreateKey(sPath)
            Else
                Return 0
            End If
        End If
        hKey = GetKeys(sPath, sKey)

        ' The empty name is how the API addresses a key's default value; ImportFromReg produces @
        ' for lines that start with @=.
        If sName = "@" Then
            sName = ""
        End If
        If RegOpenKeyEx(hKey, sKey, 0, KEY_WRITE, mainKey) = ERROR_SUCCESS Then

            ' cbData is Len(sValue), so no terminating null is counted, and an empty string writes
            ' zero bytes.
            If RegSetValueEx(mainKey, sName, 0, rcRegType.REG_SZ, sValue, Len(sValue)) = ERROR_SUCCESS Then
                lRet = RegCloseKey(mainKey)
                Return mainKey
            Else
                Return 0
            End If

        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Returns the text up to the first null, or sDefault when the key or value cannot be read or
    ''' the value is empty. The vbNullChar default lets generateReg tell an absent or empty default
    ''' value apart from one holding text.
    ''' </summary>
    Public Function ReadString(ByVal sPath As String, ByVal sName As String, Optional ByRef sDefault As String = vbNullChar) As String

        hKey = GetKeys(sPath, sKey)

        ' @ stands for the default (unnamed) value, as in WriteString.
        If sName = "@" Then sName = ""
        If RegOpenKeyEx(hKey, sKey, 0, KEY_READ, mainKey) = ERROR_SUCCESS Then

            Dim bufLen As Integer
            Dim Buf As String
            Dim lCount As Integer

            Buf = Space(255) : bufLen = Len(Buf)

            ' The buffer holds 255 characters, so a value that needs more room, null included,
            ' makes the query fail and sDefault is returned.
            If RegQueryValueEx(mainKey, sName, 0, rcRegType.REG_SZ, Buf, bufLen) = ERROR_SUCCESS Then
                lRet = RegCloseKey(mainKey)
                ' Trim removes the padding spaces at the ends, and the text is then cut at the
                ' first null the API wrote. For "abc", InStr finds the null at 4 and Left keeps 3
                ' characters; a null at position 1 means an empty value and yields sDefault.
                Buf = Trim(Buf)
                lCount = InStr(1, Buf, vbNullChar)
                If lCount = 1 Then
                    Buf = sDefault
                Else
                    Buf = Left(Buf, lCount - 1)
                End If
                ReadString = Buf
            Else
                ReadString = sDefault
            End If

        Else
            ReadString = sDefault
        End If

    End Function

    ''' <summary>
    ''' Same flow as WriteString, but stores a 4-byte REG_DWORD through the Integer overload; the
    ''' name is passed unchanged, so @ here is a literal value name and not the default value.
    ''' </summary>
    Public Function WriteDWORD(ByVal sPath As String, ByVal sName As String, ByVal lValue As Integer) As Integer

        If KeyExists(sPath) = False Then
            If createNoExists Then
                lRet = CreateKey(sPath)
            Else
                Return 0
            End If
        End If

        hKey = GetKeys(sPath, sKey)

        If RegOpenKeyEx(hKey, sKey, 0, KEY_WRITE, mainKey) = ERROR_SUCCESS Then

            If RegSetValueExA(mainKey, sName, 0, rcRegType.REG_DWORD, lValue, 4) = ERROR_SUCCESS Then
                lRet = RegCloseKey(mainKey)
                Return mainKey
            Else
                Return 0
            End If

        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Any failure returns lDefault, which is -1 unless given; since -1 is also a valid stored
    ''' DWORD, callers that must tell the two apart pass their own default.
    ''' </summary>
    Public Function ReadDWORD(ByVal sPath As String, ByVal sName As String, Optional ByRef lDefault As Integer = -1) As Integer

        Dim lBuf As Integer

        hKey = GetKeys(sPath, sKey)

        If RegOpenKeyEx(hKey, sKey, 0, KEY_READ, mainKey) = ERROR_SUCCESS Then

            ' The length passed is 4, so a value with longer data makes the query fail and
            ' lDefault comes back.
            If RegQueryValueExA(mainKey, sName, 0, rcRegType.REG_DWORD, lBuf, 4) = ERROR_SUCCESS Then
                lRet = RegCloseKey(mainKey)
                Return lBuf
            Else
                Return lDefault
            End If

        Else
            Return lDefault
        End If

    End Function

    ''' <summary>
    ''' Takes hex text such as "0A 1B FF", converts it through StrToBin into one character per byte,
    ''' copies those characters into a byte array and stores it as REG_BINARY.
    ''' </summary>
    Public Function WriteBinary(ByVal sPath As String, ByVal sName As String, ByVal sValue As String) As Integer

        If KeyExists(sPath) = False Then
            If createNoExists Then
                lRet = CreateKey(sPath)
            Else
                Return 0
            End If
        End If

        hKey = GetKeys(sPath, sKey)
        Dim iByte As Integer

        ' StrToBin drops the spaces and pairs the digits, so "0A 1B" becomes a two-character
        ' string with character codes 10 and 27.
        sValue = StrToBin(sValue)

        If RegOpenKeyEx(hKey, sKey, 0, KEY_WRITE, mainKey) = ERROR_SUCCESS Then

            Dim iLen As Integer
            Dim ARR_DATI() As Byte
            iLen = Len(sValue)
            ' The array has upper bound iLen and is filled from index 1, leaving element 0 unused,
            ' so the data starts at ARR_DATI(1).
            ReDim ARR_DATI(iLen)
            For iByte = 1 To iLen
                ARR_DATI(iByte) = CByte(Asc(Mid(sValue, iByte, 1)))
            Next

            ' For empty input a two-element array is built so that ARR_DATI(1) exists to be
            ' passed; with iLen 0 no bytes are taken from it.
            If iLen = 0 Then
                ReDim ARR_DATI(1) : ARR_DATI(1) = 0
            End If

            ' WriteBinary returns the closed handle value on success and 0 on failure, like the
            ' other write methods.
            If RegSetValueExB(mainKey, sName, 0, rcRegType.REG_BINARY, ARR_DATI(1), iLen) = ERROR_SUCCESS Then
                lRet = RegCloseKey(mainKey)
                Return mainKey
            Else
                Return 0
            End If

        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Returns the value's bytes as hex text, for example bytes 10 and 27 as "0A 1B", or sDefault
    ''' when the key cannot be opened or the second query fails.
    ''' </summary>
    Public Function ReadBinary(ByVal sPath As String, ByVal sName As String, Optional ByRef sDefault As String = vbNullString) As String

        hKey = GetKeys(sPath, sKey)

        If RegOpenKeyEx(hKey, sKey, 0, KEY_READ, mainKey) = ERROR_SUCCESS Then

            Dim bufLen As Integer = 1
            Dim Buf As String

            ' The first query passes a length of 1, so for longer data the API reports
            ' ERROR_MORE_DATA and sets bufLen to the size needed; the second query then uses a
            ' buffer of that many characters.
            lRet = RegQueryValueEx(mainKey, sName, 0, rcRegType.REG_BINARY, 0, bufLen)
            Buf = Space(bufLen)

            If RegQueryValueEx(mainKey, sName, 0, rcRegType.REG_BINARY, Buf, bufLen) = ERROR_SUCCESS Then
                lRet = RegCloseKey(mainKey)
                Return Trim(BinToStr(Buf))
            Else
                Return sDefault
            End If

        Else
            Return sDefault
        End If

    End Function

    ''' <summary>
    ''' Deletes the named value; as in KillKey, the result shows only whether the key opened, and
    ''' the name is passed as given, so @ is not turned into the empty name here.
    ''' </summary>
    Public Function KillValue(ByVal sPath As String, ByVal sName As String) As Integer

        hKey = GetKeys(sPath, sKey)

        If RegOpenKeyEx(hKey, sKey, 0, KEY_WRITE, mainKey) = ERROR_SUCCESS Then
            lRet = RegDeleteValue(mainKey, sName)
            RegCloseKey(mainKey)
            Return mainKey
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Returns False both when the key cannot be opened and when the query fails with any code
    ''' other than ERROR_MORE_DATA.
    ''' </summary>
    Public Function ValueExists(ByVal sPath As String, ByVal sName As String) As Boolean

        hKey = GetKeys(sPath, sKey)

        Dim _Value As String = ""

        If RegOpenKeyEx(hKey, sKey, 0, KEY_READ, mainKey) = ERROR_SUCCESS Then

            ' A value longer than the one-byte buffer exists too; the API then reports more data.
            lRet = RegQueryValueEx(mainKey, sName, 0, 0, _Value, 1)
            If lRet = ERROR_SUCCESS Or lRet = ERROR_MORE_DATA Then
                lRet = RegCloseKey(mainKey)
                ValueExists = True
            Else
                ValueExists = False
            End If

        Else
            ValueExists = False
        End If

    End Function

    ''' <summary>
    ''' Lists the key's values in index order and keeps those of type OnlyType, or all types when it
    ''' is -1; returns the number kept, or -1 when the key cannot be opened. Binary data is turned
    ''' into hex text straight from the enumeration buffer, DWORD and string values are read again
    ''' through ReadDWORD and ReadString, and kept values of any other type stay Nothing.
    ''' </summary>
    Public Function EnumValues(ByVal sPath As String, ByRef sName() As String, ByRef sValue() As Object, Optional ByRef OnlyType As rcRegType = CType(-1, rcRegType)) As Integer

        hKey = GetKeys(sPath, sKey)

        ' A local handle is used because ReadDWORD and ReadString, called inside the loop,
        ' overwrite the shared mainKey field.
        Dim hEnumKey As Integer

        If RegOpenKey(hKey, sKey, hEnumKey) = ERROR_SUCCESS Then

            Dim iIndex As Integer = 0
            Dim lIndex As Integer = 0
            Dim lBufLen As Integer = 255
            Dim lNameLen As Integer = 255
            Dim Name As String = Space(255)
            Dim Value As String = Space(255)
            Dim lType As Integer

            ' The arrays are cleared only after the key has opened; when the method returns -1,
            ' the caller's arrays keep their earlier contents.
            Erase sName
            Erase sValue

            ' lIndex counts every value the API returns and iIndex counts only the kept ones, so
            ' filtering leaves no gaps in the output arrays.
            Do While RegEnumValue(hEnumKey, lIndex, Name, lBufLen, 0, lType, Value, lNameLen) <> ERROR_NO_MORE_ITEMS
                If OnlyType = -1 Or OnlyType = lType Then
                    ReDim Preserve sName(0 To iIndex)
                    ReDim Preserve sValue(0 To iIndex)
                    sName(iIndex) = Trim(Left(Name, lBufLen))
                    If lType = rcRegType.REG_BINARY Then
                        If lNameLen > 0 Then
                            sValue(iIndex) = Trim(BinToStr(Left(Value, lNameLen)))
                        Else
                            sValue(iIndex) = ""
                        End If
                    Else
                        If lType = rcRegType.REG_DWORD Then
                            sValue(iIndex) = ReadDWORD(sPath, sName(iIndex), 0)
                        Else
                            If lType = rcRegType.REG_SZ Then
                                sValue(iIndex) = ReadString(sPath, sName(iIndex), "")
                            End If
                        End If
                    End If
                    iIndex = iIndex + 1
                End If
                lIndex = lIndex + 1
                ' The lengths and buffers are reset on each pass because the API overwrites the
                ' lengths with the sizes it wrote.
                lBufLen = 255 : lNameLen = 255 : Name = Space(255) : Value = Space(255)
            Loop

            lRet = RegCloseKey(hEnumKey)
            Return iIndex

        Else
            EnumValues = -1
        End If

    End Function

    ''' <summary>
    ''' Returns 0 without writing if the file already exists; otherwise it writes the REGEDIT4
    ''' header and lets generateReg append the key and, if requested, its subkeys. Returns 1 on
    ''' success and 0 on any error caught by On Error GoTo Out.
    ''' </summary>
    Public Function ExportToReg(ByVal sPath As String, ByVal sRegFile As String, Optional ByRef IncludeSubkeys As Boolean = True, Optional Output As System.Windows.Forms.TextBox = Nothing) As Integer

        Dim bFileOpen As Boolean
        On Error GoTo Out

        ' Dir returns a non-empty name when a matching file is found, so an existing file is never
        ' overwritten.
        If Dir(sRegFile, FileAttribute.Normal) <> vbNullString Then
            Return 0
        End If

        Dim FN As Integer
        FN = FreeFile()
        FileOpen(FN, sRegFile, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
        bFileOpen = True
        ' PrintLine adds its own line break after the vbNewLine, so a blank line follows the
        ' header, as in .reg files.
        PrintLine(FN, "REGEDIT4" + vbNewLine)
        FileClose(FN)
        bFileOpen = False


        If generateReg(sPath, sRegFile, IncludeSubkeys, Output) = False Then Return 0

        Return 1

Out:

        On Error Resume Next
        If bFileOpen Then FileClose(FN)

        Return 0

    End Function

    ''' <summary>
    ''' Appends one section: the bracketed full path, the default value, then REG_SZ, REG_BINARY and
    ''' REG_DWORD values in that order, followed by a blank line, and then calls itself for each
    ''' subkey. The file is reopened in Append mode for each key and closed before the recursion, so
    ''' a nested call never finds it open.
    ''' </summary>
    Private Function generateReg(ByVal sPath As String, ByRef sRegFile As String, Optional ByRef IncludeSubkeys As Boolean = True, Optional ByRef Output As System.Windows.Forms.TextBox = Nothing) As Boolean

        On Error GoTo Out

        Dim sNames() As String = Nothing
        Dim sValues() As Object = Nothing
        Dim iCount As Integer
        Dim sStr As String
        Dim FN As Integer
        Dim bFileOpen As Boolean
        Dim i As Integer
        ' When a TextBox is given, it shows the current path, and DoEvents lets the form repaint
        ' during a long export.
        Dim bDoeventDuringOutput As Boolean = Output IsNot Nothing

        ' Short root names are expanded because .reg files name keys in full, so HKCU\X is written
        ' as [HKEY_CURRENT_USER\X].
        sPath = Replace(sPath, "HKCU", "HKEY_CURRENT_USER", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKLM", "HKEY_LOCAL_MACHINE", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKCR", "HKEY_CLASSES_ROOT", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKUS", "HKEY_USERS", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKPD", "HKEY_PERFORMANCE_DATA", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKDD", "HKEY_DYN_DATA", , , CompareMethod.Text)
        sPath = Replace(sPath, "HKCC", "HKEY_CURRENT_CONFIG", , , CompareMethod.Text)

        If bDoeventDuringOutput Then
            System.Windows.Forms.Application.DoEvents()
            Output.Text = sPath
        End If


        ' FreeFile picks an unused file number on each call, so the recursive calls do not clash
        ' with one another.
        FN = FreeFile()
        FileOpen(FN, sRegFile, OpenMode.Append, OpenAccess.Default, OpenShare.Default)

        'chiave
        PrintLine(FN, ("[" + sPath + "]"))

        ' The vbNullChar default separates a missing or empty default value, which is skipped,
        ' from one with text.
        ' Backslashes and quotes in string data are escaped with a backslash, as .reg files need.
        If ReadString(sPath, "", vbNullChar) <> vbNullChar Then PrintLine(FN, ("@=" + Chr(34) + Replace(Replace(ReadString(sPath, "", ""), "\", "\\"), Chr(34), "\" & Chr(34)) + Chr(34)))

        'string values
        iCount = EnumValues(sPath, sNames, sValues, rcRegType.REG_SZ) - 1
        ' EnumValues returns the count, so subtracting 1 gives the last index; with no matching
        ' values iCount is -1 and the loop body never runs. Unnamed entries are skipped because
        ' the default value was written above as @=.
        For i = 0 To iCount
            If Len(sNames(i)) > 0 Then PrintLine(FN, Chr(34) & sNames(i) & Chr(34) & "=" & Chr(34) & Replace(Replace(sValues(i), "\", "\\"), Chr(34), "\" & Chr(34)) & Chr(34))
        Next

        'binary values
        iCount = EnumValues(sPath, sNames, sValues, rcRegType.REG_BINARY) - 1
        For i = 0 To iCount
            ' Hex text such as "0A 1B" from EnumValues is written as hex:0A,1B.
            PrintLine(FN, Chr(34) & sNames(i) & Chr(34) & "=hex:" & Replace(Trim(CStr(sValues(i))), " ", ","))
        Next

        'dword values
        iCount = EnumValues(sPath, sNames, sValues, rcRegType.REG_DWORD) - 1
        For i = 0 To iCount
            ' Written as eight hex digits padded with zeros, so 255 becomes 000000FF.
            sStr = Right(("00000000" & Hex(sValues(i))), 8)
            PrintLine(FN, Chr(34) & sNames(i) & Chr(34) & "=dword:" & sStr)
        Next

        'empty line
        PrintLine(FN, "")

        ' After the file is closed, errors no longer jump to Out; a failed nested call still
        ' returns False through the explicit GoTo.
        On Error Resume Next : FileClose(FN) : bFileOpen = False

        If IncludeSubkeys Then
            Dim Keys() As String = Nothing
            ' EnumKeys returns -1 when the key cannot be opened, which makes iCount -2, so the
            ' loop is skipped.
            iCount = EnumKeys(sPath, Keys) - 1
            For i = 0 To iCount
                If generateReg(sPath & "\" & Keys(i), sRegFile, IncludeSubkeys, Output) = False Then GoTo Out
            Next
        End If

        FileClose(FN) : bFileOpen = False
        generateReg = True

        Exit Function

Out:
        On Error Resume Next : If bFileOpen Then FileClose(FN)
        generateReg = False

    End Function

    ''' <summary>
    ''' Replays a REGEDIT4 file: a [key] line starts a section, [-key] deletes a key, and each
    ''' name=value line that follows is either deleted when the value is -, written as binary for
    ''' hex:, as a DWORD for dword:, or otherwise as a string. Returns 1 when finished, and 0 when
    ''' the file is missing, lacks the header, or raises an error.
    ''' </summary>
    Public Function ImportFromReg(ByVal sRegFile As String) As Integer

        On Error GoTo Out

        Dim FN As Integer
        Dim sArray() As String
        Dim Count As Integer
        Dim sString As String

        'salva il valore di createNoExists ( v. CreateKeyIfDoesntExists) e lo resetta a True
        Dim cne As Boolean = createNoExists : createNoExists = True

        If Dir(sRegFile, FileAttribute.Normal) = "" Then Return 0

        FN = FreeFile()
        FileOpen(FN, sRegFile, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
        ' LOF gives the file length, so InputString reads the whole file at once; splitting on
        ' vbNewLine expects CR LF line ends.
        sString = InputString(FN, CInt(LOF(FN)))
        FileClose(FN)
        sArray = Split(sString, vbNewLine)

        ' Only the first line is checked, and in upper case, so regedit4 is accepted as well.
        If UCase(sArray(0)) <> "REGEDIT4" Then Return 0

        Dim I, J As Integer, sName, sValue, sL As String

        For I = 1 To UBound(sArray)

            ' Quotes are removed only from this copy of the line; value lines are later read from
            ' sArray with their quotes intact.
            sL = Replace(Trim(sArray(I)), Chr(34), Nothing)

            If Left(sL, 1) = "[" Then ' è una chiave

                ' Drops the brackets: [HKEY_CURRENT_USER\X] becomes HKEY_CURRENT_USER\X, which
                ' GetKeys accepts.
                sL = Mid(sL, 2, Len(sL) - 2)

                If Left(sL, 1) = "-" Then

                    sString = Mid(sL, 2, Len(sL) - 1)
                    lRet = KillKey(sString)

                Else

                    For J = I + 1 To UBound(sArray)

                        sString = sArray(J)

                        If Left(sString, 1) = "[" Then
                            I = J - 1
                            Exit For
                        End If

                        ' Empty lines, lines without an = and comment lines starting with ; are
                        ' skipped.
                        If sString = Nothing Or _
                        InStr(1, sString, "=") < 1 Or _
                        Left(sString, 1) = ";" Then GoTo NoI

                        ' For the line "Name"="abc" the = is at 7, so Mid(..., 2, 4) gives Name
                        ' and sValue starts after the =, giving "abc" with its quotes. Names are
                        ' expected in quotes with no space before =; the default value's line
                        ' @="abc" gives the name @.
                        sName = If(Left(sString, 2) = "@=", "@", Mid(sString, 2, InStr(1, sString, "=") - 3))
                        sValue = Mid(sString, InStr(1, sString, "=") + 1)

                        ' In .reg syntax, a value of - marks the value for deletion.
                        If Trim(sValue) = "-" Then

                            lRet = KillValue(sL, sName)

                        Else
                            If LCase(Left(sValue, 4)) = "hex:" Then

                                ' hex:0A,1B becomes "0A 1B", the spaced form that WriteBinary
                                ' expects; sArray(J) only serves as a holder here.
                                sArray(J) = Replace(Mid(sValue, 5, Len(sValue) - 4), ",", " ")
                                lRet = WriteBinary(sL, sName, sArray(J))

                            Else
                                If LCase(Left(sValue, 6)) = "dword:" Then

                                    ' Val reads the digits after dword: as hex, so dword:000000ff
                                    ' gives 255.
                                    lRet = WriteDWORD(sL, sName, CInt(Val("&H" & Mid(sValue, 7, Len(sValue) - 6))))

                                Else

                                    ' Drop the surrounding quotes and undo the escapes \" and \\.
                                    lRet = WriteString(sL, sName, Replace(Replace(Mid(sValue, 2, Len(sValue) - 2), "\" & Chr(34), Chr(34)), "\\", "\"))

                                    If sName = "@" And sValue = "" Then

                                        lRet = KillValue(sL, "@")

                                    End If

                                End If
                            End If
                        End If

' Target for skipped lines; control falls straight through to Next J.
NoI:
                    Next

                End If

            End If
        Next

        ImportFromReg = 1
        createNoExists = cne

        Exit Function

Out:
        ImportFromReg = 0
        createNoExists = cne

    End Function


    ''' <summary>
    ''' Turns hex text into one character per byte: spaces are removed, an odd digit count gets a
    ''' trailing 0, and each pair becomes the character with that code. "0A 1B" gives the characters
    ''' with codes 10 and 27, and "ABC" is read as AB C0. sBin is ByRef, so the caller's variable is
    ''' left without spaces.
    ''' </summary>
    Function StrToBin(ByRef sBin As String) As String

        Dim I As Integer, sTemp As String
        Dim sArray() As String

        StrToBin = ""
        sBin = Trim(Replace(sBin, " ", Nothing))

        If Len(sBin) = 0 Then Exit Function

        If Len(sBin) Mod 2 <> 0 Then sBin = sBin & "0"

        ' The array has Len+1 slots, but only indexes 1 up to Len/2 are filled; the second loop's
        ' bound, UBound divided by 2, reaches that same count, for example 2 for four digits.
        ReDim sArray(Len(sBin))

        Dim J As Integer

        J = 0

        For I = 1 To Len(sBin) Step 2
            J = J + 1
            sTemp = Mid(sBin, I, 2)
            ' 00 pairs are stored as a null marker and appended as vbNullChar.
            If sTemp = "00" Then sTemp = vbNullChar
            sArray(J) = sTemp
        Next

        For I = 1 To CInt(UBound(sArray) / 2)
            If sArray(I) = vbNullChar Then
                StrToBin = StrToBin & vbNullChar
            Else
                StrToBin = StrToBin & Chr(CInt(Val("&H" & sArray(I))))
            End If
        Next

    End Function

    ''' <summary>
    ''' The reverse of StrToBin: each character becomes its two-digit hex code preceded by a space,
    ''' so characters 10 and 27 give " 0A 1B", and callers trim the leading space.
    ''' </summary>
    Function BinToStr(ByRef sStr As String) As String

        Dim I As Integer
        Dim sTemp As String
        Dim sChar As String

        BinToStr = Nothing

        If Len(sStr) > 0 Then

            For I = 1 To Len(sStr)

                sTemp = Mid(sStr, I, 1)

                If sTemp = vbNullChar Then
                    sChar = "00"
                Else
                    sChar = Hex(Asc(sTemp))
                End If

                ' Hex drops leading zeros, so code 10 gives A, which is padded to 0A.
                If Len(sChar) = 1 Then sChar = "0" & sChar
                BinToStr = BinToStr & " " & sChar

            Next

        End If

    End Function

    ''' <summary>
    ''' Accepts a non-empty string made of hex digits and spaces in either letter case, because of
    ''' the text comparison; the empty string is rejected.
    ''' </summary>
    Function isBinValid(ByVal sBin As String) As Boolean

        If Len(sBin) > 0 Then
            Dim I As Integer
            For I = 1 To Len(sBin)
                If InStr(1, "0123456789ABCDEF ", Mid(sBin, I, 1), vbTextCompare) < 1 Then
                    Return False
                End If
            Next
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Registers a file type under HKEY_CLASSES_ROOT: .ext points to extfile, which receives the
    ''' description, a shell verb menuID with its caption and command, and optionally a DefaultIcon.
    ''' $ME$ in the command or the icon path is replaced by the full path of the running executable.
    ''' </summary>
    Function addShell(ByRef Extension As String, ByRef Description As String, ByRef menuID As String, ByRef mCaption As String, ByRef mCommand As String, Optional ByRef IconPath As String = vbNullString) As Integer

        Dim exec As String
        ' Doubled backslashes are collapsed in case DirectoryPath already ends with one.
        exec = Replace(My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName + ".exe", "\\", "\")
        mCommand = Replace(mCommand, "$ME$", exec)
        IconPath = Replace(IconPath, "$ME$", exec)

        Dim ret As Integer
        ret = 0

        ' The extension is given without its dot and lower-cased, so Txt writes HKCR\.txt with the
        ' default value txtfile; the results of the WriteString calls are combined into ret with a
        ' bitwise And.
        Extension = LCase(Extension)
        lRet = WriteString("HKCR\." + Extension, "@", Extension + "file")  'von: "txtfile"
        ret = lRet
        lRet = WriteString("HKCR\" + Extension + "file", "@", Description)
        ret = ret And lRet
        lRet = WriteString("HKCR\" + Extension + "file\shell\" + menuID, "@", mCaption)
        ret = ret And lRet
        lRet = WriteString("HKCR\" + Extension + "file\shell\" + menuID + "\command", "@", mCommand)
        ret = ret And lRet
        If Len(IconPath) > 0 Then
            lRet = WriteString("HKCR\" + Extension + "file\DefaultIcon", "@", IconPath)
            ret = ret And lRet
        End If
        addShell = ret

    End Function

    ''' <summary>
    ''' Makes writes create missing keys by default; a method with this name has no special role in
    ''' VB.NET, so New calls it explicitly.
    ''' </summary>
    Private Sub Class_Initialize()
        createNoExists = True
    End Sub

    Public Sub New()
        Class_Initialize()
    End Sub
End Class
