' Queries the Windows version through the kernel32 GetVersionEx entry point and turns the result
' into a display string and a few module-level flags. SystemTest is the entry point: it prepares
' both version structures, tries the extended call, and records in TestNtOK whether that call
' succeeded. It then hands off to fGetSystemInfoNT or fGetSystemInfo98, which fill sSystemInfo,
' OStype, bIsNT and bIsWIN. Each GetOS function reruns SystemTest, then reads OSVIEX when TestNtOK
' is set or OSVI otherwise, and returns an empty string when the test fails. All results live in
' shared module state, so they reflect the most recent SystemTest call.
Imports System.Runtime.InteropServices

Module veltazo_OSinfo

#Region "info os"
    ''' <summary>
    ''' Both declarations bind the same GetVersionExA entry point. The structure passed decides how
    ''' many bytes the API fills, and its dwOSVersionInfoSize must already hold that structure's
    ''' marshalled size.
    ''' </summary>
    Public Declare Function GetVersionExNT Lib "kernel32" Alias "GetVersionExA" (ByRef lpVersionInformation As OSVERSIONINFOEX) As Int32
    Public Declare Function GetVersionEx Lib "kernel32" Alias "GetVersionExA" (ByRef lpVersionInformation As OSVERSIONINFO) As Int32
    Public Declare Function GetVersion Lib "kernel32" () As Int32

    ''' <summary>
    ''' Values compared with dwPlatformId to pick the OS family.
    ''' </summary>
    Public Const VER_PLATFORM_WIN32s = 0
    Public Const VER_PLATFORM_WIN32_WINDOWS = 1
    Public Const VER_PLATFORM_WIN32_NT = 2
    ''' <summary>
    ''' Suite flags are single bits tested against wSuiteMask with And, so several can be set at
    ''' once. For example, a mask of 18 is 16 + 2 and reports both Terminal Services and the
    ''' Advanced Server line.
    ''' </summary>
    Public Const VER_SUITE_BACKOFFICE = 4
    Public Const VER_SUITE_DATACENTER = &H80
    Public Const VER_SUITE_ENTERPRISE = 2
    Public Const VER_SUITE_SMALLBUSINESS = 1
    Public Const VER_SUITE_SMALLBUSINESS_RESTRICTED = 32
    Public Const VER_SUITE_TERMINAL = 16
    ''' <summary>
    ''' Values compared with wProductType, which holds one of these values rather than a set of
    ''' bits.
    ''' </summary>
    Public Const VER_NT_WORKSTATION = 1
    Public Const VER_NT_DOMAIN_CONTROLLER = 2
    Public Const VER_NT_SERVER = 3

    Public Const MAX_PATH = 260


    ''' <summary>
    ''' Set by SystemTest to whether the extended call returned 1; the getters use it to choose
    ''' between OSVIEX and OSVI.
    ''' </summary>
    Public TestNtOK As Boolean
    ''' <summary>
    ''' OStype and sSystemInfo are rebuilt by whichever fGetSystemInfo routine ran last. OStype
    ''' keeps its old value when the platform id matches no case.
    ''' </summary>
    Public OStype As String
    Public sSystemInfo As String
    Public bIsNT As Boolean
    Public bIsWIN As Boolean
    Public bIsOSnt4 As Boolean

    ''' <summary>
    ''' Field order and the 128-char by-value array set the marshalled layout, and Marshal.SizeOf of
    ''' this structure is what SystemTest writes into dwOSVersionInfoSize.
    ''' </summary>
    Public Structure OSVERSIONINFO
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformId As Integer
        <VBFixedString(128), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=128)> Public szCSDVersion() As Char
    End Structure

    ''' <summary>
    ''' Keeps the same leading fields as OSVERSIONINFO and adds the service pack, suite and product
    ''' fields after them, so only the size value tells the API which form it received.
    ''' </summary>
    Public Structure OSVERSIONINFOEX
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformId As Integer
        <VBFixedString(128), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=128)> Public szCSDVersion() As Char
        Public wServicePackMajor As Short
        Public wServicePackMinor As Short
        Public wSuiteMask As Short
        Public wProductType As Byte
        Public wReserved As Byte
    End Structure


    ''' <summary>
    ''' Shared buffers filled by the API and read by the getters; they hold meaningful data only
    ''' after SystemTest has run.
    ''' </summary>
    Public OSVI As OSVERSIONINFO
    Public OSVIEX As OSVERSIONINFOEX


    ''' <summary>
    ''' Runs the full test and returns the OStype it produced, or an empty string when the test
    ''' reports failure.
    ''' </summary>
    Function GetOStype() As String
        If SystemTest() Then
            Return OStype
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' And does not short-circuit, so SystemTest runs before TestNtOK is read. When the first
    ''' branch is false, the ElseIf runs the whole test a second time. The Integer field is
    ''' converted to String on return.
    ''' </summary>
    Function GetOSmajor() As String
        If SystemTest() And TestNtOK Then
            Return OSVIEX.dwMajorVersion
        ElseIf SystemTest() And TestNtOK = False Then
            Return OSVI.dwMajorVersion
        Else
            Return ""
        End If
    End Function
    Function GetOSminor() As String
        If SystemTest() And TestNtOK Then
            Return OSVIEX.dwMinorVersion
        ElseIf SystemTest() And TestNtOK = False Then
            Return OSVI.dwMinorVersion
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Service pack numbers exist only in the extended structure, so the non-extended path returns
    ''' an empty string.
    ''' </summary>
    Function GetOSsp_major() As String
        If SystemTest() And TestNtOK Then
            Return OSVIEX.wServicePackMajor
        Else
            Return ""
        End If
    End Function
    Function GetOSsp_minor() As String
        If SystemTest() And TestNtOK Then
            Return OSVIEX.wServicePackMinor
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Same branching as GetOSmajor, reading dwBuildNumber from whichever structure matches
    ''' TestNtOK.
    ''' </summary>
    Function GetOSbuild() As String
        If SystemTest() And TestNtOK Then
            Return OSVIEX.dwBuildNumber
        ElseIf SystemTest() And TestNtOK = False Then
            Return OSVI.dwBuildNumber
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns the result of the chosen info routine. If an error occurs and the user picks Abort,
    ''' control falls out of the handler and the function returns its default False.
    ''' </summary>
    Function SystemTest() As Boolean
        On Error GoTo errGestione
        Dim retVal As Int32 = -1
        ' The size fields are set before each call so the API knows which structure it received.
        ' szCSDVersion is reset to 128 spaces so the array length matches the declared SizeConst
        ' for marshalling.
        OSVIEX.dwOSVersionInfoSize = Marshal.SizeOf(OSVIEX)
        OSVIEX.szCSDVersion = CType(Space(128), Char())
        OSVI.dwOSVersionInfoSize = Marshal.SizeOf(OSVI)
        OSVI.szCSDVersion = CType(Space(128), Char())
        retVal = GetVersionExNT(OSVIEX)
        ' Only a return value of exactly 1 counts as success; zero or any other value sends
        ' control to the non-extended routine.
        TestNtOK = IIf(retVal = 1, True, False)
        Dim bGotInfo As Boolean = False
        If TestNtOK Then
            ' fGetSystemInfoNT calls GetVersionExNT again, refilling the OSVIEX that was just
            ' filled here.
            bGotInfo = fGetSystemInfoNT()
        Else
            bGotInfo = fGetSystemInfo98()
        End If
        Return bGotInfo
errGestione:
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & TestNtOK & vbCrLf & "ii:" & retVal & vbCrLf & sSystemInfo & vbCrLf & "systemtest", myBTN, "VELTAZO informs error")
        ' Retry re-executes the line that raised the error, Ignore continues after it, and Abort
        ' leaves the function with whatever value it already holds.
        Select Case theAns
            Case vbAbort
            Case vbRetry : Resume
            Case vbIgnore : Resume Next
        End Select
    End Function
    Function fGetSystemInfo98() As Boolean
        ' Because the return value is set to True before On Error, an Abort from the handler makes
        ' this routine report success even when sSystemInfo is only partly built.
        fGetSystemInfo98 = True
        On Error GoTo errGestione
        Dim retVal As Int32
        Dim currentStep As Int32 = 0
        retVal = GetVersionEx(OSVI)
        ' currentStep is reported only in the error messages, to show how far the routine got.
        currentStep = 1
        ' A zero return means the API call failed. Err.LastDllError carries the system error code
        ' into the message, and the routine reports False.
        If retVal = 0 Then
            MsgBox("Error in GetSystemInfo98" & vbCrLf & Err.LastDllError & " - " & vbCrLf & "ii " & currentStep & vbCrLf & Err.Description &
            vbCrLf & OSVI.szCSDVersion & vbCrLf & retVal)
            Return False
        End If
        sSystemInfo = "Major Version: " & Str(OSVI.dwMajorVersion) & vbCrLf
        sSystemInfo = sSystemInfo & "Minor Version: " & Str(OSVI.dwMinorVersion) & vbCrLf
        sSystemInfo = sSystemInfo & "Build Number: " & Str(OSVI.dwBuildNumber) & vbCrLf
        sSystemInfo = sSystemInfo & "Platform: "
        currentStep = 3
        ' Both flags are cleared first so that a platform matching neither case does not keep a
        ' value from an earlier run.
        bIsNT = False
        bIsWIN = False
        Select Case OSVI.dwPlatformId
            Case VER_PLATFORM_WIN32s
                OStype = "Win32s On Windows 3.1"
                sSystemInfo = sSystemInfo & "Win32s On Windows 3.1" & vbCrLf & "IDplatform: " & OSVI.dwPlatformId & vbCrLf
            Case VER_PLATFORM_WIN32_WINDOWS
                ' The 95/98 choice rests only on dwBuildNumber: 0 gives "Windows 98", and any
                ' other value, such as 950, gives "Windows 95".
                OStype = IIf(OSVI.dwBuildNumber = 0, "Windows 98", "Windows 95")
                sSystemInfo = sSystemInfo & IIf(OSVI.dwBuildNumber = 0, "Windows 98", "Windows 95") & vbCrLf
                bIsWIN = True
            Case VER_PLATFORM_WIN32_NT
                ' A major version below 5 maps to "Windows NT", 5.0 to "Windows 2000", and a later
                ' one to "Windows NT" with its version, for example "Windows NT 10.0".
                OStype = IIf(OSVI.dwMajorVersion < 5, "Windows NT", IIf(OSVI.dwMajorVersion = 5 And OSVI.dwMinorVersion = 0, "Windows 2000", "Windows NT " & OSVI.dwMajorVersion & "." & OSVI.dwMinorVersion))
                sSystemInfo = sSystemInfo & OStype & vbCrLf
                bIsNT = True
            Case Else
                sSystemInfo = sSystemInfo & "Not enumerated yet" & vbCrLf
        End Select
        sSystemInfo = sSystemInfo & "IDplatform: " & OSVI.dwPlatformId & vbCrLf & "IDbuildnumber: " & OSVI.dwBuildNumber & vbCrLf
        Select Case OSVI.dwPlatformId
            Case VER_PLATFORM_WIN32s
                sSystemInfo = sSystemInfo & "No additional info on Win32s On Windows 3.1." & vbCrLf
            Case VER_PLATFORM_WIN32_WINDOWS
                sSystemInfo = sSystemInfo & "Additional OS Info: " & OSVI.szCSDVersion & vbCrLf
            Case VER_PLATFORM_WIN32_NT
                ' A NUL first character means the API left the string empty. Otherwise InStr gives
                ' the 1-based position of the first NUL and Left keeps the characters before it.
                ' For "Service Pack 3" followed by a NUL, InStr returns 15 and Left keeps 14
                ' characters.
                If Asc(Left(OSVI.szCSDVersion, 1)) = 0 Then
                    sSystemInfo = sSystemInfo & "Service Pack Install Info: No Service Pack Installed" & vbCrLf
                Else
                    Dim spInstall As Int32 = InStr(OSVI.szCSDVersion, Chr(0))
                    sSystemInfo = sSystemInfo & "Service Pack Install Info (C=Win95 OSR2, A= Win98 SE) : " & Left(OSVI.szCSDVersion, spInstall - 1) & vbCrLf
                End If
        End Select
        Return True
errGestione:
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & "at deal" & retVal & vbCrLf & "ii:" & currentStep & vbCrLf &
                        sSystemInfo & vbCrLf & vbCrLf & "fGetSystemInfo98", myBTN, "VELTAZO informs error")
        Select Case theAns
            Case vbAbort
            Case vbRetry : Resume
            Case vbIgnore : Resume Next
        End Select
    End Function
    Function fGetSystemInfoNT() As Boolean
        On Error GoTo errGestione
        Dim retVal As Int32
        Dim currentStep As Int32 = 1
        retVal = GetVersionExNT(OSVIEX)
        currentStep = 2
        If retVal = 0 Then
            MsgBox("Errorin fgetsysteminfoNT " & vbCrLf & Err.LastDllError & " - " & vbCrLf & "ii " & currentStep & vbCrLf &
            Err.Description)
            Return False
        End If
        sSystemInfo = "Major Version: " & Str(OSVIEX.dwMajorVersion) & vbCrLf
        sSystemInfo = sSystemInfo & "Minor Version: " & Str(OSVIEX.dwMinorVersion) & vbCrLf
        sSystemInfo = sSystemInfo & "Build Number: " & Str(OSVIEX.dwBuildNumber) & vbCrLf
        sSystemInfo = sSystemInfo & "Platform: "
        bIsNT = False
        bIsWIN = False

        ' Same mapping as in fGetSystemInfo98, but with no Case Else, so an unknown platform
        ' leaves nothing after "Platform: ".
        Select Case OSVIEX.dwPlatformId
            Case VER_PLATFORM_WIN32s
                OStype = "Win32s On Windows 3.1"
                sSystemInfo = sSystemInfo & "Win32s On Windows 3.1" & vbCrLf
            Case VER_PLATFORM_WIN32_WINDOWS
                OStype = IIf(OSVIEX.dwBuildNumber = 0, "Windows 98", "Windows 95")
                sSystemInfo = sSystemInfo & IIf(OSVIEX.dwBuildNumber = 0, "Windows 98", "Windows 95") & vbCrLf
                bIsWIN = True
            Case VER_PLATFORM_WIN32_NT
                OStype = IIf(OSVIEX.dwMajorVersion < 5, "Windows NT", IIf(OSVIEX.dwMajorVersion = 5 And OSVIEX.dwMinorVersion = 0, "Windows 2000", "Windows NT " & OSVIEX.dwMajorVersion & "." & OSVIEX.dwMinorVersion))
                sSystemInfo = sSystemInfo & OStype & vbCrLf
                bIsNT = True
        End Select
        sSystemInfo = sSystemInfo & "IDplatform: " & OSVIEX.dwPlatformId & vbCrLf & "IDbuildnumber: " & OSVIEX.dwBuildNumber & vbCrLf
        currentStep = 3
        Select Case OSVIEX.dwPlatformId
            Case VER_PLATFORM_WIN32s
                sSystemInfo = sSystemInfo & "No additional info on Win32s On Windows 3.1." & vbCrLf
            Case VER_PLATFORM_WIN32_WINDOWS
                sSystemInfo = sSystemInfo & "Additional OS Info: " & OSVIEX.szCSDVersion & vbCrLf
            Case VER_PLATFORM_WIN32_NT
                If Asc(Left(OSVIEX.szCSDVersion, 1)) = 0 Then
                    sSystemInfo = sSystemInfo & "Service Pack Install Info: No Service Pack Installed" & vbCrLf
                Else
                    ' Same NUL trimming as in fGetSystemInfo98, applied to the extended
                    ' structure's string.
                    Dim spInstall As Integer = InStr(OSVIEX.szCSDVersion, Chr(0))
                    sSystemInfo = sSystemInfo & "Service Pack Install Info: " & Left(OSVIEX.szCSDVersion, spInstall - 1) & vbCrLf
                End If
        End Select
        sSystemInfo = sSystemInfo & "Service Pack Version: "
        ' These numbers come from the separate service pack fields, so values 3 and 0 print as
        ' "3.0" even when szCSDVersion is empty.
        sSystemInfo = sSystemInfo & OSVIEX.wServicePackMajor & "." & OSVIEX.wServicePackMinor & vbCrLf

        ' Показать установленные пакеты продуктов
        Dim col As New Collection
        ' Matching suite descriptions are collected first, then appended in the order they were
        ' tested.
        currentStep = 4
        If (OSVIEX.wSuiteMask And VER_SUITE_BACKOFFICE) = VER_SUITE_BACKOFFICE Then
            col.Add("Microsoft BackOffice components are installed.")
        End If
        If (OSVIEX.wSuiteMask And VER_SUITE_DATACENTER) = VER_SUITE_DATACENTER Then
            col.Add("Windows 2000 Datacenter Server is installed.")
        End If
        If (OSVIEX.wSuiteMask And VER_SUITE_ENTERPRISE) = VER_SUITE_ENTERPRISE Then
            col.Add("Windows 2000 Advanced Server is installed.")
        End If
        If (OSVIEX.wSuiteMask And VER_SUITE_SMALLBUSINESS) = VER_SUITE_SMALLBUSINESS Then
            col.Add("Microsoft Small Business Server is installed.")
        End If
        If (OSVIEX.wSuiteMask And VER_SUITE_SMALLBUSINESS_RESTRICTED) = VER_SUITE_SMALLBUSINESS_RESTRICTED Then
            col.Add("Microsoft Small Business Server is installed with the restrictive client license in force.")
        End If
        If (OSVIEX.wSuiteMask And VER_SUITE_TERMINAL) = VER_SUITE_TERMINAL Then
            col.Add("Terminal Services is installed.")
        End If
        sSystemInfo = sSystemInfo & "Product Suites: " & vbCrLf
        ' Each entry is preceded by a line break and a tab; with no suite bits set, only the
        ' heading is written.
        For Each s In col
            sSystemInfo = sSystemInfo & vbCrLf & vbTab & s   ' Пробегаем по коллекции и выводим строки
        Next

        ' Тип продукта....
        sSystemInfo = sSystemInfo & "Product Type: "
        ' A product type outside 1 to 3 appends nothing after the label.
        Select Case OSVIEX.wProductType
            Case VER_NT_WORKSTATION
                sSystemInfo = sSystemInfo & "Windows 2000 Professional"
            Case VER_NT_DOMAIN_CONTROLLER
                sSystemInfo = sSystemInfo & "Windows 2000 domain controller"
            Case VER_NT_SERVER
                sSystemInfo = sSystemInfo & "Windows 2000 Server"
        End Select
        Return True
errGestione:
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & retVal & vbCrLf & "ii:" & currentStep & vbCrLf &
                        sSystemInfo & vbCrLf & vbCrLf & "fGetSystemInfoNT", myBTN, "VELTAZO informs error")
        ' Same Abort/Retry/Ignore handling as SystemTest. Abort returns the default False here,
        ' because no return value was assigned earlier on this path.
        Select Case theAns
            Case vbAbort
            Case vbRetry : Resume
            Case vbIgnore : Resume Next
        End Select
    End Function

#End Region

End Module
