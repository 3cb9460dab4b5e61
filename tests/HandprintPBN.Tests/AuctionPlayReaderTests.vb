Imports System.IO
Imports System.Linq
Imports System.Threading.Tasks
Imports HandprintPBN
Imports Xunit

''' <summary>
''' The converter readers for other deal-file formats (OKbridge, Oxford, LIN), each given a small
''' record written here, and the board-number check run after rdPBN. Deals enter nPBNco through
''' the readers' own mySetPBNclsData.
''' </summary>
Public Class AuctionPlayReaderTests
    Implements IDisposable

    Private ReadOnly sDir As String = NewTempFolder("AuctionPlayReaderTests")

    Public Sub New()
        ResetConverterState()
        myZeroPBNty()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(sDir, True)
    End Sub

    ''' <summary>A line with each text placed at its column (1-based).</summary>
    Private Shared Function Cols(ParamArray p() As Object) As String
        Dim s As String = ""
        For i As Integer = 0 To p.Length - 1 Step 2
            s = s.PadRight(CInt(p(i)) - 1) & p(i + 1)
        Next
        Return s
    End Function

    <Fact>
    Public Sub BoardNumbersInConsecutiveAscendingOrderPass()
        myBDidentification = ""
        myFileTypeOut = 5
        ' rdPBN fills PBNdealNumbers from index 1; index 0 stays empty.
        PBNdealNumbers = {0, 17, 18, 19, 20}
        Assert.True(myCheckPBNboardNumbers())
        PBNdealNumbers = {0, 1, 2, 3, 4}
        Assert.True(myCheckPBNboardNumbers())
        PBNdealNumbers = {0, 2, 1, 3, 4}
        Assert.False(myCheckPBNboardNumbers())
        PBNdealNumbers = {0, 17, 18, 18, 20}
        Assert.False(myCheckPBNboardNumbers())
    End Sub

    <Fact>
    Public Sub OKbridgeDeclarerIsTheSidesFirstCallerOfTheDenomination()
        ' North deals; East's 1H comes before South's 2H in the first row, North bids 4H.
        Dim sLines() As String = {
            Cols(30, "N"), Cols(1, "Board1", 30, "None"), "", "", "", "", "", "", "", "", "", "",
            Cols(1, "North", 10, "East", 19, "South", 28, "West"),
            Cols(1, "n", 10, "e", 19, "s", 28, "w"),
            "------------------------------------",
            Cols(1, "1C", 10, "1H", 19, "2H", 28, "Pass"),
            Cols(1, "4H", 10, "Pass", 19, "Pass", 28, "Pass"),
            "", "Opening lead: SA", "Result: Made 4", "Score: 420"}
        OKbArr = {"", String.Join(vbCrLf, sLines) & vbCrLf}
        Assert.Equal(1, rdOKbridge(1))
        Assert.Equal("4H", nPBNco.Item(1).PBNcontract)
        Assert.Equal("S", nPBNco.Item(1).PBNdeclarer)
    End Sub

    ''' <summary>
    ''' An Oxford record: the 52 cards, dealer code (2 is North), vulnerability, the calls (1S is 4,
    ''' 4S is 19, X is -1), the played cards (1 is C2 up to 52 SA) after the line that follows
    ''' their count, and the EW and NS tricks.
    ''' </summary>
    Private Shared Function OxfRecord(iCalls() As Integer, iCards() As Integer) As IEnumerable(Of String)
        Return Enumerable.Range(1, 52).Concat({2, 0, iCalls.Length}).Concat(iCalls) _
            .Concat({iCards.Length, 0}).Concat(iCards).Concat({3, 10}).Select(Function(i) CStr(i))
    End Function

    <Fact>
    Public Sub OxfordReaderFindsDeclarerAndKeepsAnIncompleteLastTrick()
        myFileIn = Path.Combine(sDir, "test.han")
        File.WriteAllLines(myFileIn, OxfRecord({4, 6, 19, 0, 0, 0}, {52, 40, 41, 42, 51}) _
            .Concat(OxfRecord({4, -1, 0, 0, 0}, {})))
        Assert.Equal(1, rdOxf_bridge())
        ' N 1S, E 2C, S 4S, then passes: North named spades first.
        Assert.Equal("4S", nPBNco.Item(1).PBNcontract)
        Assert.Equal("N", nPBNco.Item(1).PBNdeclarer)
        Assert.Equal("SA S2 S3 S4" & vbNewLine & "SK - - - *", nPBNco.Item(1).PBNplay)
        ' N 1S, E X, then passes.
        Assert.Equal("1SX", nPBNco.Item(2).PBNcontract)
        Assert.Equal("N", nPBNco.Item(2).PBNdeclarer)
    End Sub

    ''' <summary>Parses one LIN record as board 1, declarer N, 4S made; False on a hang.</summary>
    Private Shared Function ParseLin(sRecord As String) As Boolean
        aPlayer = {"", "s1", "w1", "n1", "e1", "s2", "w2", "n2", "e2"}
        aDeclarer = {"", "N"} : aContract = {"", "4S"} : aResult = {"", "10"}
        ' Hands South, West, North; East gets the clubs.
        Dim sRec As String = "|qx|o1|md|3SHAKQJT98765432DC,SHDAKQJT98765432C,SAKQJT98765432HDC,|sv|" & sRecord
        Return Task.Run(Function() myParseLIN(sRec, 1)).Wait(20000)
    End Function

    <Fact>
    Public Sub LinPlayKeepsEveryCardAndStartsWithTheFirstTrick()
        ' The last trick is not followed by a page or claim marker.
        Assert.True(ParseLin("o|mb|4S|mb|p|mb|p|mb|p|pg||pc|SA|pc|S2|pc|S3|pc|S4|pg||pc|SK|pc|S5|"))
        ' Columns from East, the declarer's left-hand opponent; North led both tricks.
        Assert.Equal("S2 S3 S4 SA" & vbNewLine & "S5  -  - SK" & vbNewLine & "*", nPBNco.Item(1).PBNplay)
        Assert.True(ParseLin("o|mb|4S|mb|p|mb|p|mb|p|pg||"))
        Assert.Equal("", nPBNco.Item(2).PBNplay)
    End Sub

    <Fact>
    Public Sub LinVulnerabilityLetterOMeansNone()
        nPBNty.PBNvulnerable = "All"
        Assert.True(ParseLin("o|mb|4S|mb|p|mb|p|mb|p|pg||"))
        Assert.Equal("None", nPBNco.Item(1).PBNvulnerable)
        Assert.Equal("NS 420", nPBNco.Item(1).PBNscore)
        ' The simple LIN reader, board 2 (NS vulnerable by its number).
        Assert.True(myParseLINDeal("SAKQJT98765432HDC,SHAKQJT98765432DC,SHDAKQJT98765432C,SHDCAKQJT98765432", 3, "O", 2))
        Assert.Equal("None", nPBNco.Item(2).PBNvulnerable)
    End Sub
End Class
