''' <summary>The file-type registration, the registry class and folder lookups on the stand-in registry, the system information and the End Program dialog.</summary>
Public Class StartAndRegistryTests
    <Fact>
    Public Sub RegistrationKeepsOnlyPartnerIcons()
        ' The shared instance is replaced with one that makes missing keys, so the icon values
        ' below can be written before any key exists.
        veltazoREG = New clsRegistryAccess
        veltazoREG.CreateKeyIfDoesntExists = True
        Try
            ' One icon path is under C:\BOS and one is elsewhere: setRegistry must leave the first
            ' and point the second at this program, icon 2.
            veltazoREG.WriteString("HKCR\.dup\DefaultIcon", "@", "C:\BOS\BigDeal.exe,2")
            veltazoREG.WriteString("HKCR\.sbd\DefaultIcon", "@", "C:\Other\other.exe,0")
            Assert.True(setRegistry())
            Assert.Equal("C:\BOS\BigDeal.exe,2", veltazoREG.ReadString("HKCR\.dup\DefaultIcon", ""))
            Assert.EndsWith("HandprintPBN.exe,2", veltazoREG.ReadString("HKCR\.sbd\DefaultIcon", ""))
        Finally
            ' Removing the .dup key and registering again leaves the registration as setRegistry
            ' alone makes it, for the tests that follow.
            veltazoREG.KillKey("HKCR\.dup\DefaultIcon")
            setRegistry()
        End Try
    End Sub

    <Fact>
    Public Sub RegFileImportAndExport()
        Dim reg As New clsRegistryAccess
        Dim sIn As String = Path.Combine(ProgramFolder, "h16_in.reg")
        Dim sOut As String = Path.Combine(ProgramFolder, "h16_out.reg")
        ' With VB's doubled quotes undone, these are .reg lines where \" stands for a quote and \\
        ' for a backslash; import must remove the escapes and export must put them back.
        Dim sDefault As String = "@=""Deals \""A\"""""
        Dim sFolder As String = """Folder""=""C:\\BOS \""x\"""""
        File.WriteAllText(sIn, "REGEDIT4" & vbCrLf & vbCrLf & "[HKEY_CURRENT_USER\Software\h16]" & vbCrLf & sDefault & vbCrLf & sFolder & vbCrLf)
        File.Delete(sOut)
        reg.KillKey("HKCU\Software\h16")
        Try
            ' a default value line, and escapes undone
            Assert.Equal(1, reg.ImportFromReg(sIn))
            Assert.Equal("Deals ""A""", reg.ReadString("HKCU\Software\h16", ""))
            Assert.Equal("C:\BOS ""x""", reg.ReadString("HKCU\Software\h16", "Folder"))
            Assert.True(reg.ValueExists("HKCU\Software\h16", "Folder"))
            ' and written again on export
            Assert.Equal(1, reg.ExportToReg("HKCU\Software\h16", sOut))
            Dim sText As String = File.ReadAllText(sOut)
            Assert.Contains(sDefault, sText)
            Assert.Contains(sFolder, sText)
        Finally
            reg.KillKey("HKCU\Software\h16")
        End Try
    End Sub

    <Fact>
    Public Sub ProgramFilesFolderFromTheRegistry()
        Dim reg As New clsRegistryAccess
        Dim hOpen As Integer
        Dim sDir As String = ""
        reg.CreateKeyIfDoesntExists = True
        ' The value is written first so the key both lookups read exists; the handle from
        ' RegOpenKey is closed once the string is read.
        reg.WriteString("HKLM\" & RegPathWinCurrentVersion(), strProgramFilesKey, "C:\Program Files")
        Assert.True(RegOpenKey(HKEY_LOCAL_MACHINE, RegPathWinCurrentVersion(), hOpen))
        Assert.True(RegQueryStringValue(hOpen, strProgramFilesKey, sDir))
        RegCloseKey(hOpen)
        Assert.Equal("C:\Program Files", sDir)
        Assert.Equal("C:\Program Files", GetProgramDir())
    End Sub

    <Fact>
    Public Sub SystemInformation()
        Assert.True(SystemTest())
        ' the extended layout is accepted, and a version above 5.0 is no Windows 2000
        Assert.True(TestNtOK)
        Assert.True(OSVIEX.dwMajorVersion > 5)
        ' OStype is built from the major and minor version as "Windows NT major.minor".
        Assert.Equal("Windows NT " & OSVIEX.dwMajorVersion & "." & OSVIEX.dwMinorVersion, OStype)
    End Sub

    <Fact>
    Public Sub EndNowAnswersAndDismisses()
        Dim f As New FNotResponding
        ' The watcher starts on a pool thread before Show, so it is already polling when the
        ' form's box appears; Result waits up to AnswerBox's 60 seconds.
        Dim tBox = Threading.Tasks.Task.Run(Function() AnswerBox("Advice by VELTAZO 2011-10-09"))
        f.Show()
        Assert.True(tBox.Result)
        ' Clicking the first button must hide the form without setting Cancelled.
        f._Command1_0.PerformClick()
        Assert.False(f.Visible)
        Assert.False(f.Cancelled)
        f.Dispose()
    End Sub
End Class
