''' <summary>Each error the program checks shows its own message box.</summary>
Public Class ErrorPathTests
    ''' <summary>
    ''' Starts the program on sIni, from sFolder when given, waits for a box titled sTitle, and
    ''' kills the process in Finally so a failed assert never leaves a run behind.
    ''' </summary>
    Private Shared Sub ExpectBox(sIni As String, sTitle As String, Optional sFolder As String = Nothing)
        Using p As Process = StartProgram(sIni, sFolder)
            Try
                Assert.True(AnswerBox(sTitle), "no box titled " & sTitle)
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MissingFiles()
        ' First an ini in a folder that does not exist, then an event whose PBN file is deleted.
        ExpectBox(EventsRoot & "/none/PrintPBNdata.ini", "why\?\?\? ")
        Dim sIni As String = MakeEvent("errors")
        File.Delete(EventsRoot & "/errors/data/demo.pbn")
        ExpectBox(sIni, "VELTAZO informs of error in rdpbn NOW")
    End Sub

    <Fact>
    Public Sub MissingMakeableFileEndsTheRun()
        Dim sIni As String = MakeEvent("errors")
        File.Delete(EventsRoot & "/errors/data/demo.kbl")
        Using p As Process = StartProgram(sIni)
            Assert.True(AnswerBox("exiting Handprint"))
            ' The run must end on its own after the box, and no deal PostScript may be written.
            Assert.True(p.WaitForExit(30000), "the run went on")
        End Using
        Assert.False(File.Exists(EventsRoot & "/errors/data/demo_deal.ps"))
    End Sub

    <Fact>
    Public Sub PbnSplitDisagreesWithItsDeals()
        Dim sIni As String = MakeEvent("errors")
        Dim sPbn As String = EventsRoot & "/errors/data/demo.pbn"
        ' A blank line after the line ending in HandprintPBN makes the file's split disagree with
        ' its deals.
        File.WriteAllText(sPbn, File.ReadAllText(sPbn).Replace("HandprintPBN" & vbCrLf, "HandprintPBN" & vbCrLf & vbCrLf))
        ExpectBox(sIni, "exiting")
    End Sub

    <Fact>
    Public Sub UnknownSuitColourOrBold()
        ExpectBox(MakeEvent("errors", {"SuitSymbol=optColor9"}), "Error in inifile")
        ExpectBox(MakeEvent("errors", {"BoldCardHead=7"}), "Error in inifile")
    End Sub

    <Fact>
    Public Sub NoGhostscriptBesideTheExe()
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "nogs")
        ' Clearing the folder first lets File.Copy, which does not overwrite, succeed when the
        ' test runs again.
        If Directory.Exists(sFolder) Then Directory.Delete(sFolder, True)
        Directory.CreateDirectory(sFolder)
        For Each f In Directory.GetFiles(ProgramFolder)
            If Path.GetFileName(f) <> "gsdll64.dll" Then File.Copy(f, Path.Combine(sFolder, Path.GetFileName(f)))
        Next
        ExpectBox(MakeEvent("errors"), "exiting function in Handpeint.exe", sFolder)
    End Sub
End Class
