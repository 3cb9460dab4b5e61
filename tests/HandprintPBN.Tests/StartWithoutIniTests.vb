''' <summary>Started with no ini: the notice, then PrintPBNdata.ini beside the exe, or the exit.</summary>
Public Class StartWithoutIniTests
    <Fact>
    Public Sub IniBesideTheExeApproved()
        ' The copy sits beside the exe only for this run; Finally removes it so the other no-ini
        ' tests start without one.
        Dim sBeside As String = Path.Combine(ProgramFolder, "PrintPBNdata.ini")
        File.Copy(MakeEvent("noargs"), sBeside, True)
        Try
            ' With no arguments the program shows its no-ini notice; OK accepts it, and Yes
            ' approves the ini found beside the exe.
            Using p As Process = StartProgram("")
                Assert.True(AnswerBox("Do as suggested!", "OK"))
                Assert.True(AnswerBox("Is this ok\?", "Yes"))
                Assert.True(p.WaitForExit(120000), "the run did not end")
            End Using
            ' The run prints the example deals to demo_deal.pdf in the event's data folder.
            Assert.True(File.Exists(EventsRoot & "/noargs/data/demo_deal.pdf"))
        Finally
            File.Delete(sBeside)
        End Try
    End Sub

    <Fact>
    Public Sub CancelAtTheNotice()
        Using p As Process = StartProgram("")
            Assert.True(AnswerBox("Do as suggested!", "Cancel"))
            Assert.True(AnswerBox("User selected to exit"))
            Assert.True(p.WaitForExit(30000))
        End Using
    End Sub

    <Fact>
    Public Sub CancelAtTheIniSelection()
        Using p As Process = StartProgram("")
            Try
                Assert.True(AnswerBox("Do as suggested!", "OK"))
                Assert.True(AnswerBox("Select the INI-file to be used for information", "Cancel"))
                Assert.True(AnswerBox("Cannot continue"))
                Assert.True(p.WaitForExit(30000))
            Finally
                ' A run that is still waiting after a failed answer is killed, so it cannot keep
                ' boxes open for later tests.
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub
End Class
