Imports System.IO
Imports HandprintPBN
Imports Xunit

''' <summary>
''' The LIN, Bridge Baron, Meadow, CBF and Q-bridge writers, called directly on deals put into nPBNco the
''' way the program's readers store them (mySetPBNclsData).
''' </summary>
Public Class DealFileWriterTests
    Implements IDisposable

    Private ReadOnly sDir As String = NewTempFolder("DealFileWriterTests")

    Public Sub New()
        ResetConverterState()
        MyStarted = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(sDir, True)
    End Sub

    ''' <summary>Adds board iBoard with its deal from ConverterDeals (a "?" deal for 0).</summary>
    Private Shared Sub AddBoard(iBoard As Integer, iDeal As Integer, Optional sDeclarer As String = "?", Optional sContract As String = "?",
                                Optional sAuction As String = "?", Optional sPlay As String = "?")
        myZeroPBNty()
        nPBNty.PBNboard = CStr(iBoard)
        nPBNty.PBNdealer = dealNo2Dealer(iBoard)
        nPBNty.PBNvulnerable = dealNo2Vuln(iBoard)
        nPBNty.PBNdeal = If(iDeal = 0, "?", ConverterDeals(iDeal - 1))
        nPBNty.PBNdeclarer = sDeclarer
        nPBNty.PBNcontract = sContract
        nPBNty.PBNauction = sAuction
        nPBNty.PBNplay = sPlay
        mySetPBNclsData(0)
    End Sub

    <Fact>
    Public Sub LinWriterTakesItsCountsAndBoardsFromTheRecords()
        For Each i In {3, 4, 1, 2}
            AddBoard(i, i)
        Next
        bSaveLin = True
        myFileOut = Path.Combine(sDir, "test.lin")
        Assert.Equal(4, svLIN())
        Dim sFile As String = File.ReadAllText(myFileOut)
        ' Two results a board and four players a board, for the four records.
        Assert.Contains("rs|" & New String(","c, 7) & "|", sFile)
        Assert.Contains("pw|?,?,?,?" & New String(","c, 12) & "|", sFile)
        Assert.Contains("bn|3,4,1,2|", sFile)
        ' Board 1 is not vulnerable; board 4 before it is.
        Assert.Matches("\|ah\|Board 1\|md\|[^|]*\|sv\|o\|", sFile)
    End Sub

    <Fact>
    Public Sub BridgeBaronWriterSkipsALeadingUnknownDealAndClosesOnlyItsFile()
        AddBoard(1, 0)
        For i As Integer = 1 To 4
            AddBoard(i, i)
        Next
        myFileOut = Path.Combine(sDir, "test.ppl")
        ' Without the mends an error box shows; answer it so the test fails instead of waiting.
        AnswerLater("VELTAZO informs error in: start of svBridgeBaronPPL", 5)
        ' The program's log is open during the save and stays open.
        chkPrintLog_myValue = 1
        myMenuPath = sDir
        myOutLog(1)
        Assert.Equal(4, svBridgeBaronPPL())
        myOutLog(4)
        myOutLog(0)
        chkPrintLog_myValue = 0
        Assert.Contains("********************", File.ReadAllText(Path.Combine(sDir, "stat.log")))
        Dim b() As Byte = File.ReadAllBytes(myFileOut)
        Assert.Equal(2 + 4 * 772, b.Length)
        For i As Integer = 1 To 4
            ' Dealer (N=0, E=1, ...) and vulnerability index follow the 32 card bytes.
            Assert.Equal((i - 1) Mod 4, CInt(b(2 + (i - 1) * 772 + 46 + 32)))
            Assert.Equal(Array.IndexOf(myVUstr, dealNo2Vuln(i)), CInt(b(2 + (i - 1) * 772 + 46 + 33)))
        Next
    End Sub

    <Fact>
    Public Sub MeadowWriterReturnsItsRecordCount()
        For i As Integer = 1 To 4
            AddBoard(i, i)
        Next
        myFileOut = Path.Combine(sDir, "test.mdw")
        ' fCopyToFormats reports -1 as a failed conversion.
        Assert.Equal(4, svMeadow())
        Assert.Equal(12 + 4 * 150, New FileInfo(myFileOut).Length)
    End Sub

    <Fact>
    Public Sub CbfWriterKeepsEveryPlayLineAndNote()
        AddBoard(1, 1, "N", "4S", "1S =1 Pass Pass Pass",
                 "SA SK S2 S3" & vbCrLf & "HA HK H2 H3" & vbCrLf & "[Note ""1:a""]" & vbCrLf & "[Note ""2:b""]" & vbCrLf)
        AddBoard(2, 2, "E", "3N", "1N Pass Pass Pass", "SA SK S2 S3" & vbCrLf & "HA HK H2 H3")
        AddBoard(3, 3, "S", "3N", "1N Pass Pass Pass", "SA =1 SK S2 S3")
        myFileOut = Path.Combine(sDir, "test.cbf")
        Assert.Equal(3, svCBF())
        Dim sFile As String = File.ReadAllText(myFileOut)
        ' A lone "=" opens a bracket that nothing closes.
        Assert.Contains("BIDS: 1S (1 P", sFile)
        Assert.Contains("PLAY: E      S      W      N " & vbCrLf & "      AS KS 2S 3S" & vbCrLf & "      AH KH 2H 3H" & vbCrLf &
                        "REM: (1) ""1:a" & vbCrLf & "REM: (2) ""2:b" & vbCrLf, sFile)
        ' The last line, with no line break after it, is kept.
        Assert.Contains("PLAY: S      W      N      E " & vbCrLf & "      AS KS 2S 3S" & vbCrLf & "      AH KH 2H 3H" & vbCrLf, sFile)
        ' A lone "=" in a card row: the cards after it are still turned round.
        Assert.Contains("PLAY: W      N      E      S " & vbCrLf & "      AS 1( KS 2S 3S" & vbCrLf, sFile)
    End Sub

    <Fact>
    Public Sub QBridgeWriterPrintsEachTrickOnceWithItsLeader()
        AddBoard(1, 1, "S", "3N", "1N Pass Pass Pass", "SA S2= S3 S4")
        AddBoard(2, 2, "N", "4S", "1S =1 Pass Pass" & vbCrLf & "Pass",
                 "SA S2 S3 S4" & vbCrLf & "H2 =1= HA H3 H4" & vbCrLf & "[Note ""1:a""]" & vbCrLf & "[Note ""2:b""")
        AddBoard(3, 3, "E", "2H", "1H Pass Pass Pass", "SA S2 S3 S4" & vbCrLf & "H2 HA H3 H4")
        ' A note after the play, stored the way rdPBN stores it: last, with no line break.
        AddBoard(4, 1, "N", "3N", "1N Pass Pass Pass", "SA S2 S3 S4" & vbCrLf & "[Note ""1:a""")
        myFileOut = Path.Combine(sDir, "test.txt")
        myFileTypeOut = 6
        Assert.Equal(4, svQ_bridge())
        Dim sDeal() As String = File.ReadAllText(myFileOut).Split({New String("*"c, 57)}, StringSplitOptions.None)
        ' One line, one trick; a lone "=" is blanked.
        Assert.Contains(":  1  W   sA-  s2   s3   s4     S", sDeal(0))
        Assert.DoesNotContain(":  2  ", sDeal(0))
        ' East leads; East's ace wins, so East leads again. The note comment is blanked.
        Assert.Contains(":  1  E   sA-  s2   s3   s4     S", sDeal(1))
        Assert.Contains(":  2  E   h2   hA+  h3   h4     H", sDeal(1))
        ' A note on an earlier deal does not cost this one its last trick.
        Assert.Contains(":  2  S   h2   hA+  h3   h4     H", sDeal(2))
        ' The note is no trick.
        Assert.Contains(":  1  E   sA-  s2   s3   s4     S", sDeal(3))
        Assert.DoesNotContain(":  2  ", sDeal(3))
    End Sub
End Class
