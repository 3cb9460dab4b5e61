''' <summary>Deal checks, page cells, score rows and the PBN writer, through the program's own procedures.</summary>
Public Class DealChecksTests
    ''' <summary>
    ''' One full deal in PBN form, shared by the score-row and writer tests.
    ''' </summary>
    Private Const sDeal As String = "N:A643.KJT8.92.AK3 2.653.QJT7.T9842 KQ97.Q9.AK54.J75 JT85.A742.863.Q6"

    <Fact>
    Public Sub CheckFlagsAreKeptForTheCaller()
        ' boards 1 and 1: a duplicate (2), not ascending (5); deals of the wrong length (4)
        nPBNco = New PBNco
        ' A fresh PBNco, so the checks see only these two boards.
        For Each sBoard In {"1", "1"}
            myZeroPBNty()
            nPBNty.PBNboard = sBoard
            nPBNty.PBNdeal = "N:AKQ"
            mySetPBNclsData(0)
        Next
        ' Called with 0 first to run the check; the calls with 1 to 5 are expected to return the
        ' flag kept for each kind of fault.
        chDEALnumber(0)
        Assert.Equal({0, 2, 0, 0, 5}, {chDEALnumber(1), chDEALnumber(2), chDEALnumber(3), chDEALnumber(4), chDEALnumber(5)})
        chSingleDEAL(0)
        Assert.Equal({0, 0, 0, 4, 0, 0}, {chSingleDEAL(1), chSingleDEAL(2), chSingleDEAL(3), chSingleDEAL(4), chSingleDEAL(5), chSingleDEAL(6)})
    End Sub

    <Fact>
    Public Sub LandscapeWithOneDealKeepsItsCell()
        ReDim xRI(10), xLE(10), yHI(10), yLO(10)
        usedPrintData.maxPerA4 = 1
        usedPrintData.SizeX = 9
        usedPrintData.SizeY = 12
        mLeftM = 2
        mUpperM = 20
        iFirstDealOnPage(0) = 1
        iLastDealOnPage(0) = 1
        ' Arms an answer for a box titled HandprintPBN, so that such a box from
        ' fEndPointsLandscape does not hold the test.
        AnswerLater("HandprintPBN", 30)
        fEndPointsLandscape(0)
        ' With one deal the cell is kept: the right edge is mLeftM + SizeX = 2 + 9 = 11 and the
        ' lower edge mUpperM - SizeY = 20 - 12 = 8, in both entries.
        Assert.Equal({11.0, 11.0}, {xRI(1), xRI(2)})
        Assert.Equal({8.0, 8.0}, {yLO(1), yLO(2)})
    End Sub

    <Fact>
    Public Sub BracesAndCommentLinesLeaveTheFile()
        Dim sDir As String = NewTempFolder("DealChecksTests")
        myFileIn = sDir & "\in.pbn"
        ' Mixed LF and CR line ends, a ";" comment line and a brace comment after a tag: the
        ' output keeps the tags with CRLF ends and drops the comment line and the brace text with
        ' the blank before it.
        File.WriteAllText(myFileIn, "% PBN" & vbLf & "[Event ""Club""]" & vbLf & "; a comment line" & vbLf &
                          "[Board ""1""] {a note}" & vbCr & "[Dealer ""N""]" & vbLf)
        FileInputPath = sDir
        myFileFPin = "in"
        MyStarted = True
        AnswerLater("INFO delcurly", 30)
        Assert.Equal(1, myDelCurly())
        Assert.Equal("% PBN" & vbCrLf & "[Event ""Club""]" & vbCrLf & "[Board ""1""]" & vbCrLf & "[Dealer ""N""]" & vbCrLf,
                     File.ReadAllText(sDir & "\in_nobrace.pbn"))
        Directory.Delete(sDir, True)
    End Sub

    <Fact>
    Public Sub ScoreRowsWithoutTrailingBlanksAreRead()
        ' Contract, the last column, is left aligned; rows 1 to 4 end at its text or lack it.
        Dim sLines() As String = {
            "% PBN 2.1",
            "% EXPORT",
            "[Event ""Rows""]",
            "[Board ""1""]",
            "[Dealer ""N""]",
            "[Vulnerable ""None""]",
            "[Deal """ & sDeal & """]",
            "[Scoring ""MP""]",
            "[ScoreTable ""PairId_NS\2R;PairId_EW\2R;Declarer\1R;Result\2R;Score_NS\4R;Score_EW\4R;MP_NS\2R;MP_EW\2R;Contract\4L""]",
            " 1  6 N 11  450    -  7  1 4S",
            " 2  7 N 10  420    -  2  6 4S",
            " 3  8 S 10  430    -  4  4 3NT",
            " 4  9 N 11    -   50  0  8",
            " 5 10 N 11  450    -  7  1 4S  "}
        Dim sDir As String = NewTempFolder("DealChecksTests")
        File.WriteAllText(sDir & "\rows.pbn", String.Join(vbCrLf, sLines) & vbCrLf)
        FileInputPath = sDir
        myFileFPin = "rows"
        ' rdPBN reads FileInputPath\myFileFPin.pbn and returns the number of deals it read, here
        ' 1.
        Assert.Equal(1, rdPBN(False))
        iDealsToPrintBeg = 1
        iDealsToPrintEnd = 1
        Assert.True(initSP_StandardScoreHeaderTag())
        AnswerLater("VELTAZO informs of error , this is shown only once", 30)
        ' Rows come out best NS score first: 450 scored twice with 7 match points, then 430 and
        ' 420, and last row 4, whose NS column is "-" and EW 50, as -50.
        Assert.True(fToResultArray(True, False))
        Assert.Equal({"  450    7 2", "  430    4 1", "  420    2 1", "  -50    0 1"},
                     {ArRe(0, 3) & ArSc(0, 3), ArRe(0, 4) & ArSc(0, 4), ArRe(0, 5) & ArSc(0, 5), ArRe(0, 6) & ArSc(0, 6)})
        Directory.Delete(sDir, True)
    End Sub

    <Fact>
    Public Sub PbnWriterKeepsTagsDealAndPlay()
        ' read and written again: an unknown dealer, a matchpoint score, play lines with a comment line
        Dim sPlay As String = "CT C5 CQ CA" & vbCrLf & "; trick 9" & vbCrLf & "S2 S7 S5 SA"
        Dim sDir As String = NewTempFolder("DealChecksTests")
        File.WriteAllText(sDir & "\in.pbn", "% PBN 2.1" & vbCrLf & "[Event ""Club""]" & vbCrLf & "[Board ""1""]" & vbCrLf &
                          "[Dealer ""?""]" & vbCrLf & "[Deal """ & sDeal & """]" & vbCrLf & "[Declarer ""N""]" & vbCrLf &
                          "[ScoreMP ""52""]" & vbCrLf & "[Play ""E""]" & vbCrLf & sPlay & vbCrLf)
        FileInputPath = sDir
        myFileFPin = "in"
        nPBNco = New PBNco
        ' The fresh PBNco holds only the board read here, so svPBN(0) is expected to return 1.
        Assert.Equal(1, rdPBN(False))
        ReDim Params(7)
        sDealInfoArr(3) = "1"
        sDealInfoArr(4) = "1"
        MyStarted = True
        myFileOut = sDir & "\out.pbn"
        AnswerLater("VELTAZO informs error in svpbn", 30)
        Assert.Equal(1, svPBN(0))
        Dim sOut As String = File.ReadAllText(sDir & "\out.pbn")
        Assert.Contains("[Deal """ & sDeal & """]" & vbCrLf, sOut)
        Assert.Contains("[ScoreMP ""52""]" & vbCrLf, sOut)
        ' The play lines, comment line included, must follow the Play tag unchanged.
        Assert.Contains("[Play ""E""]" & vbCrLf & sPlay, sOut)
        Directory.Delete(sDir, True)
    End Sub
End Class
