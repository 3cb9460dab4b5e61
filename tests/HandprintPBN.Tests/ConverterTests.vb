Imports System.IO
Imports System.Linq
Imports HandprintPBN
Imports Xunit

''' <summary>
''' A converter's output read back by the program's own reader, or checked against its record
''' layout where the program has no reader for the format. Deals enter nPBNco the way the
''' program's readers store them (mySetPBNclsData), with dealer and vulnerability from the board.
''' </summary>
Public Class ConverterTests
    Implements IDisposable

    ''' <summary>
    ''' Dispose removes this folder with everything the writers put in it; xUnit builds a new
    ''' instance, and so runs the constructor and Dispose, for every test.
    ''' </summary>
    Private ReadOnly sDir As String = NewTempFolder("ConverterTests")

    ''' <summary>
    ''' The tests expect four boards: deal i becomes board i, with the dealer and vulnerability that
    ''' dealNo2Dealer and dealNo2Vuln give for i.
    ''' </summary>
    Public Sub New()
        ResetConverterState()
        For i As Integer = 1 To ConverterDeals.Length
            myZeroPBNty()
            nPBNty.PBNboard = CStr(i)
            nPBNty.PBNdealer = dealNo2Dealer(i)
            nPBNty.PBNvulnerable = dealNo2Vuln(i)
            nPBNty.PBNdeal = ConverterDeals(i - 1)
            mySetPBNclsData(0)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(sDir, True)
    End Sub

    <Fact>
    Public Sub OxfordWriterIsReadBackToTheSameDeals()
        myFileOut = Path.Combine(sDir, "test.han")
        ' svOxf_bridge returns the number of boards written; the reset before reading lets the
        ' count below be 4 rather than the constructor's boards plus the read ones.
        Assert.Equal(4, svOxf_bridge())
        ResetConverterState()
        myFileIn = myFileOut
        Assert.Equal(1, rdOxf_bridge())
        Assert.Equal(4, nPBNco.Count)
        For i As Integer = 1 To 4
            Assert.Equal(ConverterDeals(i - 1), nPBNco.Item(i).PBNdeal)
            Assert.Equal(dealNo2Dealer(i), nPBNco.Item(i).PBNdealer)
            Assert.Equal(dealNo2Vuln(i), nPBNco.Item(i).PBNvulnerable)
        Next
    End Sub

    ''' <summary>
    ''' Record length per type: 1 writes 39 two-digit card numbers (78), 0 writes 68 deal characters
    ''' and 10 of board data (78), and -1 writes both plus CRLF (78 + 78 + 2 = 158).
    ''' </summary>
    <Theory>
    <InlineData(1, 78)>
    <InlineData(0, 78)>
    <InlineData(-1, 158)>
    Public Sub DuplimatWriterWritesItsRecordLayout(iDupType As Integer, iRecord As Integer)
        ' Card c (1 to 52) is suit (c - 1) \ 13 with its rank at position 1 + (c - 1) Mod 13 of
        ' this string, so card 14 is the first rank of the second suit.
        Dim sIndex As String = IIf(bDosDupDirectOut, BerIndex, BerIndexRev)
        myFileOut = Path.Combine(sDir, "test.dup")
        Assert.Equal(4, svNewDuplimat(iDupType))
        Dim sFile As String = File.ReadAllText(myFileOut, Text.Encoding.ASCII)
        Assert.Equal(4 * iRecord, sFile.Length)
        For i As Integer = 1 To 4
            Dim sRec As String = sFile.Substring((i - 1) * iRecord, iRecord)
            Dim sText As String = sRec
            If iDupType <> 0 Then
                ' 39 two-digit cards, 13 per hand for North, East and South; West holds the rest.
                Dim sHand(3, 3) As String
                Dim bSeen(52) As Boolean
                ' k from 0 to 12 is North, 13 to 25 East and 26 to 38 South; each suit collects
                ' ranks in the order the file lists the cards.
                For k As Integer = 0 To 38
                    Dim c As Integer = CInt(sRec.Substring(2 * k, 2))
                    bSeen(c) = True
                    sHand(k \ 13, (c - 1) \ 13) &= Mid(sIndex, 1 + (c - 1) Mod 13, 1)
                Next
                For c As Integer = 1 To 52
                    If Not bSeen(c) Then sHand(3, (c - 1) \ 13) &= Mid(sIndex, 1 + (c - 1) Mod 13, 1)
                Next
                For iSuit As Integer = 0 To 3
                    ' West's ranks arrive in card-number order, so they are put into BerIndex
                    ' order; the other hands must already come in that order to match the deal
                    ' string.
                    sHand(3, iSuit) = String.Concat(sHand(3, iSuit).OrderBy(Function(x) InStr(BerIndex, x)))
                Next
                Dim sDeal As String = "N:"
                For h As Integer = 0 To 3
                    sDeal &= sHand(h, 0) & "." & sHand(h, 1) & "." & sHand(h, 2) & "." & sHand(h, 3) & IIf(h < 3, " ", "")
                Next
                Assert.Equal(ConverterDeals(i - 1), sDeal)
                sText = sRec.Substring(78)
            End If
            If iDupType <> 1 Then
                ' The deal in 68 characters, then board, dealer and vulnerability in 10.
                Assert.Equal(LSet(Mid(ConverterDeals(i - 1), 3), 68), sText.Substring(0, 68))
                ' Board number right-aligned in three characters (board 1 gives "  1"), then a
                ' space, the dealer, a space and the vulnerability, padded to 10.
                Assert.Equal(LSet(Right("   " & i, 3) & " " & dealNo2Dealer(i) & " " & dealNo2Vuln(i), 10), sText.Substring(68, 10))
            End If
            If iDupType = -1 Then Assert.Equal(vbCrLf, sRec.Substring(156))
        Next
    End Sub

    <Fact>
    Public Sub MicroBridgeResultsAreReadIntoScoreRowsAndRanking()
        Dim sPrs As String = Path.Combine(sDir, "test.prs")
        ' Five result lines after a heading: tab-separated, one passed out with empty fields, and
        ' the last in 8-character columns without tabs.
        File.WriteAllLines(sPrs, {
            "Board" & vbTab & "Table" & vbTab & "Contract",
            "1" & vbTab & "1" & vbTab & "4S" & vbTab & "N" & vbTab & "4" & vbTab & "420" & vbTab & "0" & vbTab & "5" & vbTab & "Pair 1",
            "1" & vbTab & "2" & vbTab & "3NT" & vbTab & "S" & vbTab & "-1" & vbTab & "0" & vbTab & "50" & vbTab & "3" & vbTab & "Pair 2",
            "2" & vbTab & "1" & vbTab & "2H" & vbTab & "E" & vbTab & "2" & vbTab & "0" & vbTab & "110" & vbTab & "2.5" & vbTab & "Pair 1",
            "2" & vbTab & "2" & vbTab & "P.O." & vbTab & "" & vbTab & "" & vbTab & "" & vbTab & "" & vbTab & "5.5" & vbTab & "Pair 2",
            String.Concat({"3", "1", "1NT", "W", "1", "", "120", "4*"}.Select(Function(f) f.PadRight(8))) & "P3"})
        ' What rdMicroBridge clears before it calls rdMicroHand.
        InSco = ""
        ReDim ScoreAr(0)
        ScoreAr(0) = ""
        Assert.Equal(5, rdMicroHand(sPrs))
        Assert.Equal(4, UBound(ScoreAr))
        ' Tricks are six plus the level, less any undertricks: 4S with 4 gives 10, 3NT with -1
        ' gives 8; match points are doubled, so 5 becomes 10 and 3 becomes 6.
        Assert.Equal("4S N 10 420 0 10 Pair 1" & vbCrLf & "3NT S 8 0 50 6 Pair 2", ScoreAr(1))
        Assert.Equal("2H E 8 0 110 5 Pair 1" & vbCrLf & "Pass - 0 0 0 11 Pair 2", ScoreAr(2))
        Assert.Equal("1NT W 7 - 120 8 P3", ScoreAr(3))
        Assert.True(ScoreAr(4) = "")
        ' Pairs are ranked by their summed doubled points, highest first with their place: Pair 2
        ' has 6 + 11 = 17, Pair 1 10 + 5 = 15 and P3 8.
        Assert.Equal("Pair 2 1 17" & vbCrLf & "Pair 1 2 15" & vbCrLf & "P3 3 8", InSco)
    End Sub
End Class
