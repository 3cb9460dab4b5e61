''' <summary>Optimum results, top scores and starting scores, through the program's own procedures.</summary>
Public Class OptimumTests
    ''' <summary>Tricks for NS (N and S) and EW (E and W) in the strains N, S, H, D, C of a deal.</summary>
    Private Shared Sub SetTricks(iDeal As Integer, ns() As Integer, ew() As Integer)
        For i = 1 To 5
            sMakeableData(i, 1, iDeal - 1) = CStr(ns(i - 1))
            sMakeableData(i, 2, iDeal - 1) = CStr(ns(i - 1))
            sMakeableData(i, 3, iDeal - 1) = CStr(ew(i - 1))
            sMakeableData(i, 4, iDeal - 1) = CStr(ew(i - 1))
        Next
    End Sub

    <Fact>
    Public Sub Ver2010SacrificesAgainstAGrandSlamInHigherStrains()
        myVUstr = {"None", "NS", "EW", "All"}
        ReDim sMakeableData(5, 4, mXDeX - 1)
        iDealsToPrintBeg = 1
        iDealsToPrint = 3
        ' deal 1, none vulnerable: NS make 7S, EW save in 7NT doubled, five down
        SetTricks(1, {5, 13, 10, 10, 10}, {8, 0, 3, 3, 3})
        SetTricks(2, {6, 6, 6, 6, 6}, {6, 6, 6, 6, 6})
        ' deal 3: the same with the sides turned
        SetTricks(3, {8, 0, 3, 3, 3}, {5, 13, 10, 10, 10})
        Assert.True(fCalcOptimumResultVer2010())
        Assert.Equal({"1100", "0", "-1100"}, {sOptimumVer2010(0), sOptimumVer2010(1), sOptimumVer2010(2)})
    End Sub

    <Fact>
    Public Sub Ver2011TempSignOfAMadeOvercallAndTheRange()
        myVUstr = {"None", "NS", "EW", "All"}
        ReDim sMakeableData(5, 4, mXDeX - 1)
        iDealsToPrintBeg = 4
        iDealsToPrint = 1
        ' deal 4, all vulnerable: NS 3NT (600) or 4C (130), EW 4D makes (130) over 3NT
        SetTricks(4, {9, 3, 3, 3, 10}, {3, 3, 3, 10, 3})
        Assert.True(fCalcOptimumResultVer2011temp())
        Assert.Equal("-130", sOptimumVer2011Temp(3))
        ' deals outside the range stay not calculated
        Assert.Equal({sNotCalculated, sNotCalculated}, {sOptimumVer2011Temp(0), sOptimumVer2011Temp(4)})
    End Sub

    <Fact>
    Public Sub TopScoreFromTheMostFrequentSumOfEveryDeal()
        ' three results a deal, five deals: sums 13, 12, 12, 13, 13
        ReDim iResults(2, 4)
        iResults(0, 0) = 13 : iResults(0, 1) = 12 : iResults(0, 2) = 12 : iResults(0, 3) = 13 : iResults(0, 4) = 13
        ArSc(4, 1) = ""
        Assert.True(fForTopscore(True, False))
        Dim sTopCells() As String = {ArRe(4, 1), ArSc(4, 1)}
        ' every deal's cells were written: clear them for the tests that read the facit rows
        Array.Clear(ArRe, 0, ArRe.Length) : Array.Clear(ArSc, 0, ArSc.Length)
        Assert.Equal(13, iMaxScoreAmount)
        Assert.Equal({" TopS", "core 24"}, sTopCells)
    End Sub

    <Fact>
    Public Sub StartingScoresForTwoAndThreeResultCounts()
        ' three deals with 12 results and one with 11: the one gets +1
        iCountOfResults = {12, 12, 11, 12}
        ReDim iStartingScore(3)
        Assert.True(fCalcMinscore(1))
        Assert.Equal({0, 0, 1, 0}, iStartingScore)
        ' 12 most often, 13 gets -1 and 11 gets +1, as the box says
        iCountOfResults = {12, 12, 12, 13, 11, 11}
        ReDim iStartingScore(5)
        AnswerLater("check this", 20)
        Assert.True(fCalcMinscore(1))
        Assert.Equal({0, 0, 0, -1, 1, 1}, iStartingScore)
    End Sub

    <Fact>
    Public Sub MinPositiveOfValuesAboveShortRange()
        Dim ar() As Integer = {0, 40000, 35000}
        AnswerLater("VELTAZO informs", 20)
        Assert.Equal(35000, myMinPositiveButNotZero(ar))
        Assert.Equal({0, 35000, 40000}, ar)
    End Sub
End Class
