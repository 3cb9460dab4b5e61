Public Class FacitTests

    ''' <summary>
    ''' The back of a facit card shows ArRe/ArSc(deal - 1, row), which fToResultArray builds from
    ''' the PBN's score table: row 0 ends with the top, row 2 is the column heading, and from row 3
    ''' on each distinct NS score with its match points and how often it was scored, best first.
    ''' A deal without a score table keeps empty rows.
    ''' </summary>
    <Fact>
    Public Sub FacitBackRowsComeFromTheScoreTable()
        Dim sLines() As String = {
            "% PBN 2.1",
            "% EXPORT",
            "[Event ""Facit test""]",
            "[Board ""1""]",
            "[Dealer ""N""]",
            "[Vulnerable ""None""]",
            "[Deal ""N:A643.KJT8.92.AK3 2.653.QJT7.T9842 KQ97.Q9.AK54.J75 JT85.A742.863.Q6""]",
            "[Scoring ""MP""]",
            "[ScoreTable ""PairId_NS\2R;PairId_EW\2R;Contract\4L;Declarer\1R;Result\2R;Score_NS\4R;Score_EW\4R;MP_NS\1R;MP_EW\1R""]",
            " 1  6 4S   N 11  450    - 7 1",
            " 2  7 4S   N 10  420    - 2 6",
            " 3  8 3NT  S 10  430    - 4 4",
            " 4  9 6S   N 11    -   50 0 8",
            " 5 10 4S   N 11  450    - 7 1",
            "",
            "[Event ""Facit test""]",
            "[Board ""2""]",
            "[Dealer ""E""]",
            "[Vulnerable ""NS""]",
            "[Deal ""N:AQ.63.AJT4.KJ865 T42.9842.9863.32 J85.AJ7.K752.T74 K9763.KQT5.Q.AQ9""]"}
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "facit_" & Guid.NewGuid().ToString("N"))
        ' rdPBN reads FileInputPath & "\" & myFileFPin & ".pbn"; the file is written under that
        ' same name, so test and program meet on one file with or without MONO_IOMAP.
        Dim sPbn As String = sDir & "\facittest.pbn"
        Dim iRow As Integer
        Directory.CreateDirectory(sDir)
        File.WriteAllText(sPbn, String.Join(vbCrLf, sLines) & vbCrLf)
        Try
            ' A missing file would stop rdPBN on a message box.
            Assert.True(File.Exists(sPbn))
            FileInputPath = sDir
            myFileFPin = "facittest"
            Assert.Equal(2, rdPBN(False))
            iDealsToPrintBeg = 1
            iDealsToPrintEnd = 2
            Assert.True(initSP_StandardScoreHeaderTag())
            Assert.True(fToResultArray(True, False))

            ' Five results: top 2 * (5 - 1) = 8.
            Assert.StartsWith(" Deal", ArRe(0, 0))
            Assert.EndsWith("  8", ArSc(0, 0))
            Assert.Equal(" NSpt  scr M", ArRe(0, 2) & ArSc(0, 2))
            Assert.Equal("  450    7 2", ArRe(0, 3) & ArSc(0, 3))
            Assert.Equal("  430    4 1", ArRe(0, 4) & ArSc(0, 4))
            Assert.Equal("  420    2 1", ArRe(0, 5) & ArSc(0, 5))
            Assert.Equal("  -50    0 1", ArRe(0, 6) & ArSc(0, 6))
            Assert.Equal("", ArRe(0, 7) & ArSc(0, 7))
            For iRow = 0 To UBound(ArRe, 2)
                Assert.Equal("", ArRe(1, iRow) & ArSc(1, iRow))
            Next iRow
        Finally
            File.Delete(sPbn)
            Directory.Delete(sDir, True)
        End Try
    End Sub

End Class
