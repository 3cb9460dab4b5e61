Imports System.IO
Imports System.Threading
Imports HandprintPBN
Imports Xunit

''' <summary>
''' The readers of other deal-file formats, called directly on small files. A reader runs on a
''' thread of its own, so that a box it shows can be answered and a read that never ends fails.
''' </summary>
Public Class DealFileReaderTests
    Implements IDisposable

    Private ReadOnly sDir As String = NewTempFolder("DealFileReaderTests")

    Public Sub New()
        ResetConverterState()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(sDir, True)
    End Sub

    ''' <summary>
    ''' Runs fRead, answers the box titled sBox when one is given, and returns the result. A read
    ''' still running after 20 seconds fails the test; rdQ_bridge's loop is then ended through
    ''' MyStarted, and a "LIN file problem" box answered.
    ''' </summary>
    Private Shared Function RunRead(fRead As Func(Of Integer), Optional sBox As String = Nothing) As Integer
        Dim r As Integer, ex As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    r = fRead()
                                Catch e As Exception
                                    ex = e
                                End Try
                            End Sub)
        t.IsBackground = True
        MyStarted = True
        t.Start()
        If sBox IsNot Nothing Then Assert.True(AnswerBox(sBox, iSeconds:=20), "no box titled " & sBox)
        If Not t.Join(20000) Then
            MyStarted = False
            Assert.Fail(If(AnswerBox("LIN file problem", iSeconds:=1), "the read stopped at a LIN file problem box", "the read did not end"))
        End If
        If ex IsNot Nothing Then Throw New Exception("the read threw", ex)
        Return r
    End Function

    ''' <summary>Writes the file that the readers take from myFileIn.</summary>
    Private Sub WriteFile(sName As String, sText As String)
        myFileIn = Path.Combine(sDir, sName)
        Directory.CreateDirectory(Path.GetDirectoryName(myFileIn))
        File.WriteAllText(myFileIn, sText)
    End Sub

    <Fact>
    Public Sub MicroBridgeBoardsWithoutNumbersAndTheirResultsInAFolderWithADot()
        ' Two blocks: three "*" lines around an empty board line, then a line per suit holding
        ' the South, West, North and East cards.
        Dim sBlock As String = String.Join(vbCrLf, {"*", "", "*", "*", "KQ97 JT85 A643 2", "Q9 A742 KJT8 653", "AK54 863 92 QJT7", "J75 Q6 AK3 T9842"}) & vbCrLf
        WriteFile("ev.1/deals.txt", sBlock & sBlock)
        File.WriteAllText(Path.Combine(sDir, "ev.1/deals.prs"), "1" & vbTab & "1" & vbTab & "4S" & vbTab & "N" & vbTab & "4" & vbTab & "420" & vbTab & "0" & vbTab & "5" & vbTab & "Pair 1" & vbCrLf)
        MyFileTypeIn = 0
        Assert.Equal(2, RunRead(Function() rdMicroBridge()))
        Assert.Equal("1", nPBNco.Item(1).PBNboard)
        Assert.Equal("2", nPBNco.Item(2).PBNboard)
        Assert.Equal("4S N 10 420 0 10 Pair 1", ScoreAr(1))
    End Sub

    <Fact>
    Public Sub WinDuplimatHeaderValueThatIsNoNumberShowsTheGeneralError()
        WriteFile("deals.dup", "[Document]" & vbCrLf & "From board=x" & vbCrLf)
        Assert.Equal(-1, RunRead(Function() rdWinDuplimat(), "VELTAZO informs of general error"))
    End Sub

    <Fact>
    Public Sub DeepFinesseLeadOnTheLastLineOfADeal()
        ' Columns: deal number from 7, North from 34; contract to 19, West from 20, East from 52;
        ' South from 34.
        Dim sDeal As String = "Deal: 1".PadRight(33) & "A643 KJT8 92 AK3" & vbCrLf &
            "Contract: 4S-N".PadRight(19) & "JT85 A742 863 Q6".PadRight(32) & "2 653 QJT7 T9842" & vbCrLf &
            "Declarer: N".PadRight(33) & "KQ97 Q9 AK54 J75" & vbCrLf &
            "Lead: SA" & vbCrLf
        WriteFile("deals.txt", "Deep Finesse" & vbCrLf & sDeal & sDeal.Replace("Deal: 1", "Deal: 2"))
        Assert.Equal(2, RunRead(Function() rdDeepFinesse("")))
        Assert.Equal("SA - - -" & vbCrLf & "*", nPBNco.Item(1).PBNplay)
    End Sub

    <Fact>
    Public Sub QplusPlayersOnTheLinesAfterTheirHeaderAndGermanDealerInMixedCase()
        WriteFile("english.txt", String.Join(vbCrLf, {"DOCTYPE: BD", ".DESCRIPTION. .ENG", "Game: 1 - 1",
            "Players:", "Players: N: Ann", "Players: E: Bob", "Players: S: Cid", "Players: W: Dan", "Dealer: East", New String("*"c, 14)}) & vbCrLf)
        Assert.Equal(1, RunRead(Function() rdQ_bridge()))
        Assert.Equal({"Ann", "Bob", "Cid", "Dan", "E"}, {nPBNco.Item(1).PBNnorth, nPBNco.Item(1).PBNeast, nPBNco.Item(1).PBNsouth, nPBNco.Item(1).PBNwest, nPBNco.Item(1).PBNdealer})
        WriteFile("german.txt", String.Join(vbCrLf, {"DOCTYPE: BD", ".DESCRIPTION. .DEU", "Spiel: 1 - 2",
            "Spieler:", "Spieler: N: Eva", "Spieler: O: Fritz", "Spieler: S: Gus", "Spieler: W: Hans", "Teiler: Ost", New String("*"c, 20)}) & vbCrLf)
        Assert.Equal(1, RunRead(Function() rdQ_bridge(), "Not for seroius work yet"))
        Assert.Equal({"Eva", "Fritz", "Gus", "Hans", "E"}, {nPBNco.Item(2).PBNnorth, nPBNco.Item(2).PBNeast, nPBNco.Item(2).PBNsouth, nPBNco.Item(2).PBNwest, nPBNco.Item(2).PBNdealer})
    End Sub

    <Fact>
    Public Sub VuGraphWithLineFeedEndingsOrOnlyResultsOrOnlyBoardNumbers()
        ' Three boards after a header that holds the results alone, then the board numbers alone.
        Dim sBoards As String = ""
        For i As Integer = 1 To 3
            sBoards &= "qx|o" & i & "|md|3SAKQ2HAK3DK32CQ32,S543HQJ2DQJ4CAK54,SJT9H987DA987CJT9,|sv|0|pg||" & vbLf
        Next
        Dim sHeader As String = "vg|Cup,Seg,I,1,3,Lions,0,Tigers,0|" & vbLf & "{0}|" & vbLf & "pn|A,B,C,D,E,F,G,H|pg||" & vbLf
        WriteFile("results.lin", String.Format(sHeader, "rs|3NN=,4SS-1,2HE+1") & sBoards)
        Assert.Equal(3, RunRead(Function() rdVuGraph("lin")))
        Assert.Equal({Nothing, "3NT", "4S", "2H"}, aContract)
        WriteFile("boards.lin", String.Format(sHeader, "bn|1,2,3") & sBoards)
        Assert.Equal(3, RunRead(Function() rdVuGraph("lin")))
    End Sub
End Class
