''' <summary>The rules that the hand records rest on, through the program's own procedures.</summary>
Public Class RulesTests
    ''' <summary>
    ''' The same deal is given as North, East, South and West hands in that order; its high-card
    ''' points are N 15 (K, A, J, K, J, K), E 2, S 9 and W 14, together 40.
    ''' </summary>
    Private Const sDealN As String = "N:KT5.AJ8543.KJ.K5 Q6432.T62.7.T973 AJ9.Q9.QT963.862 87.K7.A8542.AQJ4"

    <Fact>
    Public Sub IniSectionsGoToTheirArrays()
        Dim sIni As String = MakeEvent("ini", {"FirstRowLeft=Spring pairs ; the club", "LastDealToPrint=12", "AddEventDate=2"})
        ' Deleting the SuitSymbol line leaves that key missing from the ini, so the optColor2 set
        ' next must survive the read.
        File.WriteAllText(sIni, File.ReadAllText(sIni).Replace("SuitSymbol=optColor1", ""))
        sPrintInfoArr(5) = "optColor2"
        ' The flags start opposite ways so the read of AddEventDate=2 can be seen to change only
        ' the date.
        bAddEvent = True
        bAddDate = False
        Assert.True(putStringsInArray(True))
        Assert.True(fReadIniHandPrintHeaderData(sIni))
        Assert.True(fReadIniHandPrintAmountData(sIni))
        fReadIniHandPrintPrintLayOutOptions(sIni)
        ' key n to entry n - 1, comments cut off, a missing key keeps what was there
        Assert.Equal("Spring pairs", sTxtHeadArr(0))
        ' Entry 4 holds the DataFolder value that MakeEvent wrote for the event named ini.
        Assert.Equal("\t\BOS\Events\ini\data", sTxtHeadArr(4))
        Assert.Equal("demo", sTxtHeadArr(5))
        Assert.Equal("12", sDealInfoArr(4))
        Assert.Equal("No", sDealInfoArr(6))
        Assert.Equal("optColor2", sPrintInfoArr(5))
        Assert.Equal("No", sPrintInfoArr(10))
        ' AddEventDate 2 sets the date and leaves the event flag as it was
        Assert.True(bAddDate)
        Assert.True(bAddEvent)
    End Sub

    <Fact>
    Public Sub DealsFromEverySeatAreNormalizedAndSpread()
        ' Each string lists the four hands from its named seat onward, so all four are one deal
        ' turned to start at N, E, S and W.
        mPBNdeal = {sDealN,
                    "E:Q6432.T62.7.T973 AJ9.Q9.QT963.862 87.K7.A8542.AQJ4 KT5.AJ8543.KJ.K5",
                    "S:AJ9.Q9.QT963.862 87.K7.A8542.AQJ4 KT5.AJ8543.KJ.K5 Q6432.T62.7.T973",
                    "W:87.K7.A8542.AQJ4 KT5.AJ8543.KJ.K5 Q6432.T62.7.T973 AJ9.Q9.QT963.862"}
        ' Entries 1 and 2 give the first and last deal numbers to treat.
        sDealInfoArr(1) = "2"
        sDealInfoArr(2) = "4"
        ' mCards is indexed by suit (S, H, D, C), seat (N, E, S, W) and deal, and mHpoint by seat
        ' and deal, with room for 160 deals.
        ReDim mCards(3, 3, 159), mHpoint(3, 159)
        Assert.Equal(-1, normalizeAll(4, True))
        ' the range rule: deals 2 to 4 only
        Assert.StartsWith("N:KT5", mPBNdeal(0))
        For i = 1 To 3
            Assert.Equal(sDealN, mPBNdeal(i))
        Next
        Assert.True(dealToMcard(4, True))
        ' Deal 1 lies outside the range, so nothing is spread into its slot.
        Assert.Null(mCards(0, 0, 0))
        For i = 1 To 3
            Assert.Equal("KT5", mCards(0, 0, i))
            Assert.Equal("AJ8543", mCards(1, 0, i))
            Assert.Equal("7", mCards(2, 1, i))
            Assert.Equal("AQJ4", mCards(3, 3, i))
            Assert.Equal({15, 2, 9, 14}, {mHpoint(0, i), mHpoint(1, i), mHpoint(2, i), mHpoint(3, i)})
        Next
    End Sub

    <Fact>
    Public Sub PagesSplitTheRange()
        iDealsToPrintBeg = 3
        iDealsToPrintEnd = 12
        usedPrintData.selPerA4 = 4
        Assert.True(fCalculateDealsOnPage("DEALS"))
        ' Four a page from deal 3 gives pages 3-6, 7-10 and 11-12; the unused fourth page keeps 0.
        Assert.Equal({3, 7, 11, 0}, {iFirstDealOnPage(0), iFirstDealOnPage(1), iFirstDealOnPage(2), iFirstDealOnPage(3)})
        Assert.Equal({6, 10, 12, 0}, {iLastDealOnPage(0), iLastDealOnPage(1), iLastDealOnPage(2), iLastDealOnPage(3)})
        ' Page numbers count from zero: deal 11 is on the third page.
        Assert.Equal(2, iDealNoToPageNo(11))
        ' curtain cards: the four deals of a sheet, whatever the hand records take
        usedPrintData.selPerA4 = 9
        Assert.True(fCalculateDealsOnPage("CURTAIN"))
        Assert.Equal({3, 7, 11}, {iFirstDealOnPage(0), iFirstDealOnPage(1), iFirstDealOnPage(2)})
        Assert.Equal(0, iFirstDealOnPage(3))
    End Sub

    <Fact>
    Public Sub MakeableTableAndOptimum()
        MakeEvent("kbl")
        iDealsToPrintBeg = 1
        iDealsToPrintEnd = 16
        iDealsToPrint = 16
        myVUstr = {"None", "NS", "EW", "All"}
        Assert.True(myParseMakeable_contractsVELTAZO(EventsRoot & "/kbl/data/demo.kbl", True, False))
        ' deal 1: group 1 is notrump, items N S E W
        Assert.Equal({"NT", "9", "9", "3", "3"}, {sMakeableData(1, 0, 0), sMakeableData(1, 1, 0), sMakeableData(1, 2, 0), sMakeableData(1, 3, 0), sMakeableData(1, 4, 0)})
        Assert.True(bMakeableDataExists(15))
        Assert.True(fCalcOptimumResultVer2011())
        ' 3NT by NS, none vulnerable; 3NT+2 by EW, all vulnerable
        Assert.Equal("400", sOptimum(0).Trim)
        Assert.Equal("-660", sOptimum(3).Trim)
    End Sub

    <Fact>
    Public Sub RegistrationWritesTheDefaultIcons()
        Dim sRegistry As String = Path.Combine(ProgramFolder, "registry.txt")
        Assert.True(setRegistry())
        Dim sText As String = File.ReadAllText(sRegistry)
        For Each sExt In {".pbn", ".dup", ".dlm", ".sbd"}
            ' setRegistry's entries are read back as text from registry.txt beside the test
            ' binaries.
            Assert.Contains("HKEY_CLASSES_ROOT\" & sExt & "\DefaultIcon||1|", sText)
        Next
        Assert.Contains("HandprintPBN.exe,1", sText)
    End Sub
End Class
