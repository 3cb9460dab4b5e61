Imports System.Text.RegularExpressions

''' <summary>The hidden options in &lt;drive&gt;\BOS\Events\HiddenForStandardUser.ini, through a run of the program.</summary>
Public Class HiddenOptionsTests
    <Fact>
    Public Sub CurtainFacitAndOptimumDumps()
        Dim sIni As String = MakeEvent("hidden", Nothing, {"SaveCurtain", "SaveFacit", "SaveOptimumCompare", "SaveOptimumList", "SaveOptimumCheck"})
        Dim sEvent As String = EventsRoot & "/hidden/"
        Assert.True(RunProgram(sIni), "the run did not end")
        Assert.True(File.Exists(sEvent & "data/demo_deal.pdf"))
        ' 16 deals: four sheets of 16 cards, each a front and a back page
        Assert.True(File.Exists(sEvent & "data/demo_curtain.pdf"))
        Dim sCurtain As String = File.ReadAllText(sEvent & "data/demo_curtain.ps")
        Assert.Equal(8, Regex.Matches(sCurtain, "%%Page: ").Count)
        Assert.Contains("(Deal #16)", sCurtain)
        ' facit cards: each deal on the front, its score rows on the back
        Assert.True(File.Exists(sEvent & "data/demo_facit.pdf"))
        Dim sFacit As String = File.ReadAllText(sEvent & "data/demo_facit.ps")
        Assert.Contains("(AJ8543)", sFacit)
        Assert.Contains("(  150    8 1)", sFacit)
        Assert.Contains("01     400         400         400", File.ReadAllText(sEvent & "DUMP/OptimumCompare.txt"))
        Assert.True(File.Exists(sEvent & "DUMP/OptimumListVer2011.txt"))
        Assert.Contains("deal 16", File.ReadAllText(sEvent & "DUMP/OptimumCheckVer2011.txt"))
    End Sub
End Class
