Imports System.Text.RegularExpressions

Public Class HandRecordsTests
    ''' <summary>
    ''' Data folder of the job1 event, where the run's PostScript and PDF files are checked.
    ''' </summary>
    Private Const sData As String = EventsRoot & "/job1/data/"

    <Fact>
    Public Sub IniToPdf()
        Dim sIni As String = MakeEvent("job1")
        Assert.True(RunProgram(sIni), "the run did not end")
        Assert.True(File.Exists(sData & "demo_deal.pdf"))
        Dim sPs As String = File.ReadAllText(sData & "demo_deal.ps")
        ' 16 deals at 16 a page: one page with the headers, every deal, HCP, makeable and statistics
        Assert.Equal(1, Regex.Matches(sPs, "%%Page: ").Count)
        ' The date string is today's, so the run must print the current date in that form.
        For Each s In {"(Demo club pairs)", "(Hand records)", "(Event: Demo)", "(Date: " & Now.ToString("yyyy-MM-dd") & ")",
                       "(# 1)", "(# 16)", "(N/None)", "(W/EW)", "(Opt. res.)", "(AJ8543)"}
            Assert.Contains(s, sPs)
        Next
        Assert.Contains("Voids", sPs)
        ' the hidden options are off
        Assert.False(File.Exists(sData & "demo_curtain.pdf"))
        Assert.False(File.Exists(sData & "demo_facit.pdf"))
        ' A PDF file begins with the four characters %PDF; reading it as text is enough for that
        ' ASCII header.
        Assert.StartsWith("%PDF", File.ReadAllText(sData & "demo_deal.pdf").Substring(0, 4))
    End Sub
End Class
