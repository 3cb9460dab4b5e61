' Holds the module's scoring and PBN record code. fScoreTruncate turns one deal's
' result/score/count table iArAllTe into fixed-width text rows in ArRe and ArSc, and updates the
' global minimum and maximum trackers. dealNo2Vuln and dealNo2Dealer map a deal number onto
' positions in myVUstr and myBoard. The PBN routines share the working record nPBNty: myZeroPBNty
' resets it, mySetPBNclsData appends it to the collection nPBNco, myGetData refills it from the
' item nPBNcls, and saveOld snapshots it into the Old* globals. myDoPBNcheck packs the results of
' several checks into one bit mask.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Module veltazo_bridgeCommon
    ''' <summary>
    ''' Column j of iArAllTe holds a result in row 1, a score in row 2 and a count in row 3. Results
    ''' go into ArRe, 5 characters wide, and scores into ArSc, 7 wide. Columns 0..21 land in rows
    ''' 3..24, and rows 0 and 2 hold the heading. Returns True on success; a runtime error jumps to
    ''' L0, shows a message box and leaves the result False.
    ''' </summary>
    Public Function fScoreTruncate(ByVal bdbg As Boolean) As Boolean
        Dim myTemp As String
        Dim mmm As Integer

        Dim iPo As Integer, iX As Integer, iDe As Integer, iRX As Integer
        Dim iRoundNo As Integer, iTableNo As Integer, iTable As Integer

        fScoreTruncate = False
        On Error GoTo L0
        ' iResu and iScor get the upper bound of the column dimension, not the column count: with
        ' columns 0..9 both are 9, while iScorx below is 10.
        iResu = UBound(iArAllTe, 2)
        iScor = UBound(iArAllTe, 2)
        iSumSC(iDealFacit) = 0
        For mmm = LBound(iArAllTe, 2) To UBound(iArAllTe, 2)
            ' The total covers every column before any merging, so it still counts columns that
            ' are folded together later; it feeds the heading value 2*(total-1).
            iSumSC(iDealFacit) = iSumSC(iDealFacit) + iArAllTe(3, mmm)                      ' sum the score
        Next

        If iResu > 0 Then
            veltazo_realCommon.myOK = myOutLog(3, "")
        End If

        iScorx = (UBound(iArAllTe, 2) - LBound(iArAllTe, 2)) + 1

        ' With more than 21 columns the table is squeezed into columns 0..21. The counts of the
        ' first iDeB+1 columns are summed into column 0 and those of the last iDeE columns into
        ' column 21, and the middle columns shift down by iDeB. The odd one of the extra columns
        ' goes to the end: if iScorx - mXRo + 2 is 9, iDeB is 4 and iDeE is 5.
        If iScorx > 21 Then
            iDeB = (iScorx - mXRo + 2) \ 2
            iDeE = (iScorx - mXRo + 2) - iDeB
            '     combine begin part
            iTeB = 0
            ' Summing 0 to iDeB inclusive means column 0 carries the counts of every column whose
            ' result and score the shift below replaces or moves into it.
            For mmm = 0 To iDeB
                iTeB = iTeB + iArAllTe(3, mmm)
            Next
            '     combine end part
            iTeE = 0
            For mmm = iScorx - iDeE To iScorx - 1
                iTeE = iTeE + iArAllTe(3, mmm)
            Next
            '     shift from mmm+iDeB to mmm
            If iDeB > 0 Then
                ' The copy runs in ascending order, so each source column mmm+iDeB, never below
                ' mmm, is read before it is overwritten. The bound check skips sources past the
                ' old upper bound.
                For mmm = LBound(iArAllTe, 2) To 21
                    If mmm + iDeB <= UBound(iArAllTe, 2) Then
                        iArAllTe(1, mmm) = iArAllTe(1, mmm + iDeB)
                        iArAllTe(2, mmm) = iArAllTe(2, mmm + iDeB)
                        iArAllTe(3, mmm) = iArAllTe(3, mmm + iDeB)
                    End If
                Next
            Else

            End If
            '     bring begin part and end part back into the array
            iArAllTe(3, 0) = iTeB
            ' Column 21 now holds the result and score shifted in from column 21+iDeB, but its
            ' count is replaced by the end sum.
            iArAllTe(3, 21) = iTeE
            ' ReDim Preserve may only resize the last dimension, here the columns; columns beyond
            ' 21 are dropped after their counts were folded in.
            ReDim Preserve iArAllTe(3, 21)
        End If

        ' Column mmm goes into row mmm+3, so the second dimension of ArRe and ArSc needs room up
        ' to UBound+3, which is 24 after truncation.
        For mmm = UBound(iArAllTe, 2) To 0 Step -1
            ' A nonzero chkEmptySc_myValue blanks the rows but keeps the 5- and 7-character
            ' widths, so the table stays aligned.
            If chkEmptySc_myValue = 0 Then

                ' The result is right-justified in 5 characters; a longer value keeps only its
                ' last 5.
                ArRe(iDealFacit, mmm + 3) = VB.Right(VB.Space(5) & CStr(iArAllTe(1, mmm)), 5)

                If bIsIMP Then
                    ' IMP layout: the score right-aligned in 5 characters, a space, then only the
                    ' last character of the count, so a count of 12 shows as 2.
                    ArSc(iDealFacit, mmm + 3) = VB.Right("    " & CStr(iArAllTe(2, mmm)), 5) & " " & VB.Right("   " & CStr(iArAllTe(3, mmm)), 1)
                Else       ' MP behaviour with possible use of percentages
                    Dim ascNorth As String
                    Dim ascEast As String
                    ascNorth = CStr(iArAllTe(2, mmm))
                    ascEast = CStr(iArAllTe(3, mmm))
                    ' MP layout: the score is padded to 5 and the count to 2 with no extra
                    ' separator, so score 8 and count 3 give "    8 3". A score longer than 5
                    ' characters or a count longer than 2 gives Space a negative length, which
                    ' raises an error and ends in L0.
                    ArSc(iDealFacit, mmm + 3) = VB.Space(5 - ascNorth.Length) & ascNorth & VB.Space(2 - ascEast.Length) & ascEast
                End If
            Else                                                                    ' toggle  chkEmptySc_myValue is active (result overrule)
                ArRe(iDealFacit, mmm + 3) = "     "
                ArSc(iDealFacit, mmm + 3) = "       "
            End If

            If bdbg Then
                If iDeal = 8 And mmm = 4 Then
                    Debug.Print(ArRe(mmm + 1, iDealFacit) & " " & ArSc(mmm, iDealFacit))
                End If
            End If
        Next

        ' place first and last line
        If chkEmptySc_myValue = 0 Then
            ' Turns the deal's offset iPo from iFirstDealNO into iTable by reversing its position
            ' inside each group of six: offsets 0..5 give 5..0. Trace for iPo 25: iTableNo 2, iRX
            ' 8, iRoundNo 2, iX 2, iDe 4, so iTable is 4+6+18 = 28.
            iPo = ArHaI(iDealFacit) - iFirstDealNO
            iTableNo = 1 + iPo \ 18                                       ' based on 1
            iRX = 1 + iPo Mod 18                                          ' based on 1
            iRoundNo = 1 + (iRX - 1) \ 6                                  ' based on 1
            iX = 1 + iPo - (iTableNo - 1) * 18 - (iRoundNo - 1) * 6
            iDe = 6 - iX
            iTable = iDe + (iRoundNo - 1) * 6 + (iTableNo - 1) * 18

            ' Builds a 12-character heading: " Deal", a space, iTable left-aligned in 3
            ' characters, and 2*(total count - 1) right-aligned in 3 (a total of 11 gives 20). Its
            ' first 5 characters fit the ArRe width and its last 7 the ArSc width.
            myTemp = " Deal " & Left(CStr(iTable) & "   ", 3) & Right("   " & CStr(2 * ((iSumSC(iDealFacit) - 1))), 3)

            ArRe(iDealFacit, 0) = Left(myTemp, 5)
            ArSc(iDealFacit, 0) = Right(myTemp, 7)

            If bIsIMP Then
                ' Both header texts are also 12 characters, so the same 5/7 split applies; they
                ' differ only in spacing, to sit over the IMP and MP score layouts.
                myTemp = " NSpt scr  M"
            Else
                myTemp = " NSpt  scr M"
            End If
            ArRe(iDealFacit, 2) = Left(myTemp, 5)
            ArSc(iDealFacit, 2) = Right(myTemp, 7)
        Else
            ' In the blanked case rows 0 and 1 are cleared, while the filled case above writes
            ' rows 0 and 2.
            ArRe(iDealFacit, 0) = New String(" ", 5)
            ArSc(iDealFacit, 0) = New String(" ", 7)
            ArRe(iDealFacit, 1) = New String(" ", 5)
            ArSc(iDealFacit, 1) = New String(" ", 7)
        End If

        ' The minimum of iResu only considers positive values and records the file myFRodyT and
        ' deal iDeal where it occurred. Every tracker only moves away from its current value, so
        ' myMinResult and myMinScore must start above any expected value.
        If iResu > 0 Then
            If iResu < myMinResult Then myFoFile1R = myFRodyT
            If iResu < myMinResult Then myFoDeal1R = iDeal
            If iResu < myMinResult Then myMinResult = iResu
        End If
        If iResu > myMaxResult Then myFoFile2R = myFRodyT
        If iResu > myMaxResult Then myFoDeal2R = iDeal
        If iResu > myMaxResult Then myMaxResult = iResu
        If iScor < myMinScore Then myMinScore = iScor
        If iScor > myMaxScore Then myMaxScore = iScor

        Return True
' Reached only through an error, because the success path returns earlier; fScoreTruncate is still
' False here.
L0:
        MsgBox("error in myscoretruncate " & vbCrLf & Err.Description, MsgBoxStyle.Critical, "VELTAZO informs")

    End Function
    ''' <summary>
    ''' The index repeats every 16 deal numbers: DN 1 gives (0+0) Mod 4 = 0, DN 5 gives (1+4) Mod 4
    ''' = 1, and DN 17 gives (4+0) Mod 4 = 0 again. DN below 1 makes the Mod negative, which is not
    ''' a valid index.
    ''' </summary>
    Public Function dealNo2Vuln(ByRef DN As Integer) As String
        Return myVUstr(((DN - 1) \ 4 + (DN - 1) Mod 16) Mod 4)
    End Function
    ''' <summary>
    ''' (DN+1) Mod 4 + 1 picks character 3, 4, 1, 2 of myBoard for DN 1, 2, 3, 4, repeating every
    ''' four deals; DN below -1 gives Mid a start below 1.
    ''' </summary>
    Public Function dealNo2Dealer(ByRef DN As Integer) As String
        Return Mid(myBoard, 1 + (DN + 1) Mod 4, 1)
    End Function


    ''' <summary>
    ''' Clears the Old* snapshot and returns -1, the integer value of True in VB. OldPBNvulnerable,
    ''' OldPBNhandSeed, OldPBNscoreRubber and OldPBNtotalScoreTable, which saveOld fills, are not
    ''' reset here.
    ''' </summary>
    Public Function myZeroOldPBN() As Integer
        OldPBNdeclarer = ""
        OldPBNcontract = ""
        OldPBNresult = ""
        OldPBNscoring = ""
        OldPBNscore = ""
        OldPBNsouth = ""
        OldPBNwest = ""
        OldPBNnorth = ""
        OldPBNeast = ""
        OldPBNauction = ""
        OldPBNplay = ""
        OldPBNboardN = ""
        OldPBNroom = ""
        OldPBNscoreIMP = ""
        OldPBNscoreMP = ""
        OldPBNevent = ""
        OldPBNsite = ""
        OldPBNdeal = ""
        OldPBNdealer = ""
        OldPBNdate = ""
        OldPBNround = ""
        OldPBNtable = ""
        OldPBNscoreHeader = ""
        OldPBNscoreTable = ""
        OldPBNtotalScoreHeader = ""
        OldPBNscoreTable = ""
        oldPBNcommentMain = ""
        OldPBNoptimumScore = ""
        OldPBNoptimumResultHeader = ""
        OldPBNoptimumResultTable = ""
        Return -1
    End Function
    ''' <summary>
    ''' Resets the working record to "?" placeholders, except the key and main comment, which become
    ''' empty. A field that is not filled afterwards is stored as "?" by mySetPBNclsData.
    ''' </summary>
    Public Function myZeroPBNty() As Integer
        nPBNty.PBNkey = ""
        nPBNty.PBNcount = "?"
        nPBNty.PBNevent = "?"
        nPBNty.PBNsite = "?"
        nPBNty.PBNdate = "?"
        nPBNty.PBNboard = "?"
        nPBNty.PBNwest = "?"
        nPBNty.PBNnorth = "?"
        nPBNty.PBNeast = "?"
        nPBNty.PBNsouth = "?"
        nPBNty.PBNdealer = "?"
        nPBNty.PBNvulnerable = "?"
        nPBNty.PBNgenerator = "?"
        nPBNty.PBNdeal = "?"
        nPBNty.PBNdeclarer = "?"
        nPBNty.PBNcontract = "?"
        nPBNty.PBNresult = "?"
        nPBNty.PBNround = "?"
        nPBNty.PBNroom = "?"
        nPBNty.PBNtable = "?"
        nPBNty.PBNscore = "?"
        nPBNty.PBNscoreMP = "?"
        nPBNty.PBNscoreIMP = "?"
        nPBNty.PBNscoring = "?"
        nPBNty.PBNscoreRubber = "?"
        nPBNty.PBNauction = "?"
        nPBNty.PBNplay = "?"
        nPBNty.PBNscoreHeader = "?"
        nPBNty.PBNscoreTable = "?"
        nPBNty.PBNtotalScoreHeader = "?"
        nPBNty.PBNtotalScoreTable = "?"
        nPBNty.PBNcommentMain = ""
        nPBNty.PBNoptimumScore = "?"

        nPBNty.PBNoptimumResultHeader = "?"
        nPBNty.PBNoptimumResultTable = "?"
        Return -1
    End Function

    ''' <summary>
    ''' Appends nPBNty to nPBNco under key 1 + current count, so with 4 records stored the new key
    ''' is "5". Index chooses which fields fill the last eight of the 36 positional arguments: 0
    ''' passes none of the header or table fields, 1 shows a box and passes the score table, 2
    ''' passes the tables and optimum fields, and 3 passes every header and table. Any other Index
    ''' only shows a message. No value is assigned, so the function returns False.
    ''' </summary>
    Public Function mySetPBNclsData(ByRef Index As Integer) As Boolean

        Dim S_key As String = "", S_count As String = ""

        ' Disables error handling here, so a failure in Add propagates to the caller.
        On Error GoTo 0
        ' keydata are set (possibly needed for removal)

        nPBNty.PBNkey = CStr(1 + nPBNco.Count)


        If Index = 0 Then
            nPBNco.Add(nPBNty.PBNkey, nPBNty.PBNcount, nPBNty.PBNevent, nPBNty.PBNsite, nPBNty.PBNdate, nPBNty.PBNboard, nPBNty.PBNwest, nPBNty.PBNnorth, nPBNty.PBNeast, nPBNty.PBNsouth, nPBNty.PBNdealer, nPBNty.PBNvulnerable, nPBNty.PBNgenerator, nPBNty.PBNdeal, nPBNty.PBNdeclarer, nPBNty.PBNcontract, nPBNty.PBNresult, nPBNty.PBNround, nPBNty.PBNroom, nPBNty.PBNtable, nPBNty.PBNscore, nPBNty.PBNscoreMP, nPBNty.PBNscoreIMP, nPBNty.PBNscoring, nPBNty.PBNscoreRubber, nPBNty.PBNauction, nPBNty.PBNplay, nPBNty.PBNcommentMain, "", "", "", "", "", "", "", "")

        ElseIf Index = 1 Then
            MsgBox("mysetpbnclassdata", MsgBoxStyle.OkOnly, "index=1, ERROR???")

            nPBNco.Add(nPBNty.PBNkey, nPBNty.PBNcount, nPBNty.PBNevent, nPBNty.PBNsite, nPBNty.PBNdate, nPBNty.PBNboard, nPBNty.PBNwest, nPBNty.PBNnorth, nPBNty.PBNeast, nPBNty.PBNsouth, nPBNty.PBNdealer, nPBNty.PBNvulnerable, nPBNty.PBNgenerator, nPBNty.PBNdeal, nPBNty.PBNdeclarer, nPBNty.PBNcontract, nPBNty.PBNresult, nPBNty.PBNround, nPBNty.PBNroom, nPBNty.PBNtable, nPBNty.PBNscore, nPBNty.PBNscoreMP, nPBNty.PBNscoreIMP, nPBNty.PBNscoring, nPBNty.PBNscoreRubber, nPBNty.PBNauction, nPBNty.PBNplay, nPBNty.PBNcommentMain, nPBNty.PBNscoreTable, S_key, S_count, "", "", "", "", "")

        ElseIf Index = 2 Then
            nPBNco.Add(nPBNty.PBNkey, nPBNty.PBNcount, nPBNty.PBNevent, nPBNty.PBNsite, nPBNty.PBNdate, nPBNty.PBNboard, nPBNty.PBNwest, nPBNty.PBNnorth, nPBNty.PBNeast, nPBNty.PBNsouth, nPBNty.PBNdealer, nPBNty.PBNvulnerable, nPBNty.PBNgenerator, nPBNty.PBNdeal, nPBNty.PBNdeclarer, nPBNty.PBNcontract, nPBNty.PBNresult, nPBNty.PBNround, nPBNty.PBNroom, nPBNty.PBNtable, nPBNty.PBNscore, nPBNty.PBNscoreMP, nPBNty.PBNscoreIMP, nPBNty.PBNscoring, nPBNty.PBNscoreRubber, nPBNty.PBNauction, nPBNty.PBNplay, nPBNty.PBNcommentMain, nPBNty.PBNscoreTable, nPBNty.PBNtotalScoreTable, nPBNty.PBNoptimumScore, nPBNty.PBNoptimumResultHeader, nPBNty.PBNoptimumResultTable, S_count, "", "")

        ElseIf Index = 3 Then
            nPBNco.Add(nPBNty.PBNkey,
                       nPBNty.PBNcount,
                       nPBNty.PBNevent,
                       nPBNty.PBNsite,
                       nPBNty.PBNdate,
                       nPBNty.PBNboard,
                       nPBNty.PBNwest,
                       nPBNty.PBNnorth,
                       nPBNty.PBNeast,
                       nPBNty.PBNsouth,
                       nPBNty.PBNdealer,
                       nPBNty.PBNvulnerable,
                       nPBNty.PBNgenerator,
                       nPBNty.PBNdeal,
                       nPBNty.PBNdeclarer,
                       nPBNty.PBNcontract,
                       nPBNty.PBNresult,
                       nPBNty.PBNround,
                       nPBNty.PBNroom,
                       nPBNty.PBNtable,
                       nPBNty.PBNscore,
                       nPBNty.PBNscoreMP,
                       nPBNty.PBNscoreIMP,
                       nPBNty.PBNscoring,
                       nPBNty.PBNscoreRubber,
                       nPBNty.PBNauction,
                       nPBNty.PBNplay,
                       nPBNty.PBNcommentMain,
                       nPBNty.PBNscoreHeader,
                       nPBNty.PBNscoreTable,
                       nPBNty.PBNtotalScoreHeader,
                       nPBNty.PBNtotalScoreTable,
                       nPBNty.PBNoptimumScore,
                       nPBNty.PBNoptimumResultHeader,
                       nPBNty.PBNoptimumResultTable,
                       S_count)

        Else
            MsgBox("serious error")

        End If
    End Function

    ''' <summary>
    ''' Refills the working record from the current item nPBNcls, converting its key to text. No
    ''' value is assigned, so the result is 0.
    ''' </summary>
    Public Function myGetData() As Integer

        On Error GoTo 0
        nPBNty.PBNkey = CStr(nPBNcls.Key)
        nPBNty.PBNcount = nPBNcls.PBNcount
        nPBNty.PBNevent = nPBNcls.PBNevent
        nPBNty.PBNsite = nPBNcls.PBNsite
        nPBNty.PBNdate = nPBNcls.PBNdate
        nPBNty.PBNboard = nPBNcls.PBNboard
        nPBNty.PBNwest = nPBNcls.PBNwest
        nPBNty.PBNnorth = nPBNcls.PBNnorth
        nPBNty.PBNeast = nPBNcls.PBNeast
        nPBNty.PBNsouth = nPBNcls.PBNsouth
        nPBNty.PBNdealer = nPBNcls.PBNdealer
        nPBNty.PBNvulnerable = nPBNcls.PBNvulnerable
        nPBNty.PBNdeal = nPBNcls.PBNdeal
        nPBNty.PBNdeclarer = nPBNcls.PBNdeclarer

        nPBNty.PBNcontract = nPBNcls.PBNcontract
        nPBNty.PBNresult = nPBNcls.PBNresult
        nPBNty.PBNround = nPBNcls.PBNround
        nPBNty.PBNroom = nPBNcls.PBNroom
        nPBNty.PBNtable = nPBNcls.PBNtable
        nPBNty.PBNgenerator = nPBNcls.PBNgenerator

        nPBNty.PBNscore = nPBNcls.PBNscore
        nPBNty.PBNscoreMP = nPBNcls.PBNscoreMP
        nPBNty.PBNscoreIMP = nPBNcls.PBNscoreIMP
        nPBNty.PBNscoring = nPBNcls.PBNscoring
        nPBNty.PBNscoreRubber = nPBNcls.PBNscoreRubber
        nPBNty.PBNauction = nPBNcls.PBNauction
        nPBNty.PBNplay = nPBNcls.PBNplay
        nPBNty.PBNscoreHeader = nPBNcls.PBNscoreHeader
        nPBNty.PBNscoreTable = nPBNcls.PBNscoreTable
        nPBNty.PBNtotalScoreHeader = nPBNcls.PBNtotalScoreHeader
        nPBNty.PBNtotalScoreTable = nPBNcls.PBNtotalScoreTable
        nPBNty.PBNcommentMain = nPBNcls.PBNcommentMain
        nPBNty.PBNoptimumScore = nPBNcls.PBNoptimumScore
        nPBNty.PBNoptimumResultHeader = nPBNcls.PBNoptimumResultHeader
        nPBNty.PBNoptimumResultTable = nPBNcls.PBNoptimumResultTable

    End Function

    ''' <summary>
    ''' Copies the working record into the Old* globals so the values outlast the next myZeroPBNty
    ''' or myGetData. PBNboard goes to OldPBNboardN and PBNgenerator to OldPBNhandSeed; key, count
    ''' and scoring are not copied.
    ''' </summary>
    Public Function saveOld() As Integer

        On Error GoTo 0
        OldPBNevent = nPBNty.PBNevent
        OldPBNsite = nPBNty.PBNsite
        OldPBNdate = nPBNty.PBNdate
        OldPBNboardN = nPBNty.PBNboard
        OldPBNwest = nPBNty.PBNwest
        OldPBNnorth = nPBNty.PBNnorth
        OldPBNeast = nPBNty.PBNeast
        OldPBNsouth = nPBNty.PBNsouth
        OldPBNdealer = nPBNty.PBNdealer
        OldPBNvulnerable = nPBNty.PBNvulnerable
        OldPBNdeal = nPBNty.PBNdeal
        OldPBNdeclarer = nPBNty.PBNdeclarer
        OldPBNcontract = nPBNty.PBNcontract
        OldPBNresult = nPBNty.PBNresult
        OldPBNround = nPBNty.PBNround
        OldPBNroom = nPBNty.PBNroom
        OldPBNtable = nPBNty.PBNtable
        OldPBNhandSeed = nPBNty.PBNgenerator

        OldPBNscore = nPBNty.PBNscore
        OldPBNscoreMP = nPBNty.PBNscoreMP
        OldPBNscoreIMP = nPBNty.PBNscoreIMP
        OldPBNscoreRubber = nPBNty.PBNscoreRubber
        OldPBNauction = nPBNty.PBNauction
        OldPBNplay = nPBNty.PBNplay
        OldPBNscoreTable = nPBNty.PBNscoreTable
        OldPBNscoreHeader = nPBNty.PBNscoreHeader
        OldPBNtotalScoreHeader = nPBNty.PBNtotalScoreHeader
        OldPBNtotalScoreTable = nPBNty.PBNtotalScoreTable
        oldPBNcommentMain = nPBNty.PBNcommentMain
        OldPBNoptimumScore = nPBNty.PBNoptimumScore
        OldPBNoptimumResultHeader = nPBNty.PBNoptimumResultHeader
        OldPBNoptimumResultTable = nPBNty.PBNoptimumResultTable
    End Function


    ''' <summary>
    ''' Clears the my* working fields and sets myDeclarer to 5 rather than to an empty value;
    ''' returns -1.
    ''' </summary>
    Public Function myZeroPBN() As Integer
        myDeclarer = 5
        myPBNcontract = ""
        myPBNresult = ""
        myPBNscoring = ""
        myPBNscore = ""
        myPBNscoreMP = ""
        myPBNscoreIMP = ""
        myPBNscoring = ""
        myPBNscoreRubber = ""
        myPBNsouth = ""
        myPBNwest = ""
        myPBNnorth = ""
        myPBNeast = ""
        myPBNauction = ""
        myPBNplay = ""
        myPBNboardN = ""
        myPBNroom = ""
        myPBNevent = ""
        myPBNdeal = ""
        myPBNdealer = ""
        myPBNdate = ""
        myPBNround = ""
        myPBNdeclarer = ""
        myPBNtable = ""
        myPBNscoreTable = ""
        myPBNtotalScoreTable = ""
        myPBNcommentMain = ""
        myPBNoptimumScore = ""
        myPBNoptimumResultHeader = ""
        myPBNoptimumResultTable = ""
        Return -1
    End Function

    ''' <summary>
    ''' Tag names are read from index 1, and slot 0 holds only a note. TAGroun is written last at
    ''' iMaxScoreTag, so it overrides any entry 1..32 at that index.
    ''' </summary>
    Public Function initSP_StandardScoreHeaderTag() As Boolean

        SP_StandardScoreHeaderTag(0) = "some info, originally 1 based array)"


        SP_StandardScoreHeaderTag(1) = TAGscRa
        SP_StandardScoreHeaderTag(2) = TAGidNS
        SP_StandardScoreHeaderTag(3) = TAGidEW
        SP_StandardScoreHeaderTag(4) = TAGnaNS
        SP_StandardScoreHeaderTag(5) = TAGnaEW
        SP_StandardScoreHeaderTag(6) = TAGscCo
        SP_StandardScoreHeaderTag(7) = TAGscDe
        SP_StandardScoreHeaderTag(8) = TAGscRe
        SP_StandardScoreHeaderTag(9) = TAGscNS
        SP_StandardScoreHeaderTag(10) = TAGscEW
        SP_StandardScoreHeaderTag(11) = TAGimpNS
        SP_StandardScoreHeaderTag(12) = TAGimpEW
        SP_StandardScoreHeaderTag(13) = TAGmpNS
        SP_StandardScoreHeaderTag(14) = TAGmpEW
        SP_StandardScoreHeaderTag(15) = TAGpeNS
        SP_StandardScoreHeaderTag(16) = TAGpeEW
        SP_StandardScoreHeaderTag(17) = TAGscMu
        SP_StandardScoreHeaderTag(18) = TAGtable
        SP_StandardScoreHeaderTag(19) = TAGlead
        SP_StandardScoreHeaderTag(20) = TAGidN
        SP_StandardScoreHeaderTag(21) = TAGidS
        SP_StandardScoreHeaderTag(22) = TAGidE
        SP_StandardScoreHeaderTag(23) = TAGidW
        SP_StandardScoreHeaderTag(24) = TAGmpN
        SP_StandardScoreHeaderTag(25) = TAGmpS
        SP_StandardScoreHeaderTag(26) = TAGmpE
        SP_StandardScoreHeaderTag(27) = TAGmpW
        SP_StandardScoreHeaderTag(28) = TAGpeN
        SP_StandardScoreHeaderTag(29) = TAGpeS
        SP_StandardScoreHeaderTag(30) = TAGpeE
        SP_StandardScoreHeaderTag(31) = TAGpeW
        SP_StandardScoreHeaderTag(32) = TAGbutl

        SP_StandardScoreHeaderTag(iMaxScoreTag) = TAGroun

        Return True
    End Function
    ''' <summary>
    ''' Only slots 1..19 are set: 6 to 10, 13, 14, 17 and 18 become True and the rest False; slot 0
    ''' and any slot above 19 keep their previous values.
    ''' </summary>
    Public Function initSP_StandardScoreBoolean() As Boolean

        SPsc_taB(1) = False
        SPsc_taB(2) = False
        SPsc_taB(3) = False
        SPsc_taB(4) = False
        SPsc_taB(5) = False
        SPsc_taB(6) = True
        SPsc_taB(7) = True
        SPsc_taB(8) = True
        SPsc_taB(9) = True
        SPsc_taB(10) = True
        SPsc_taB(11) = False
        SPsc_taB(12) = False
        SPsc_taB(13) = True
        SPsc_taB(14) = True
        SPsc_taB(15) = False
        SPsc_taB(16) = False
        SPsc_taB(17) = True
        SPsc_taB(18) = True
        SPsc_taB(19) = False
        Return True
    End Function

    ''' <summary>
    ''' Returns a bit mask: 1 when nPBNco holds more than mXDeX records, 2 to 32 when
    ''' chDEALnumber(k) returns k for k 1..5, and 64 to 2048 when chSingleDEAL(k) returns k for k
    ''' 1..6. Too many records plus chSingleDEAL(2) returning 2 gives 1+128 = 129; 0 means nothing
    ''' was flagged.
    ''' </summary>
    Public Function myDoPBNcheck() As Integer

        Dim eindResult As Integer

        On Error GoTo L0

        eindResult = 0

        If nPBNco.Count > mXDeX Then
            eindResult = eindResult + 1
        End If

        ' Both check functions are first called with 0; that result goes to myOK and is not part
        ' of the mask.
        veltazo_realCommon.myOK = chDEALnumber(0)

        If chDEALnumber(1) = 1 Then
            eindResult = eindResult + 2
        End If

        If chDEALnumber(2) = 2 Then
            eindResult = eindResult + 4
        End If

        If chDEALnumber(3) = 3 Then
            eindResult = eindResult + 8
        End If

        If chDEALnumber(4) = 4 Then
            eindResult = eindResult + 16
        End If

        If chDEALnumber(5) = 5 Then
            eindResult = eindResult + 32
        End If

        veltazo_realCommon.myOK = chSingleDEAL(0)

        If chSingleDEAL(1) = 1 Then
            eindResult = eindResult + 64
        End If

        If chSingleDEAL(2) = 2 Then
            eindResult = eindResult + 128
        End If

        If chSingleDEAL(3) = 3 Then
            eindResult = eindResult + 256
        End If

        If chSingleDEAL(4) = 4 Then
            eindResult = eindResult + 512
        End If

        If chSingleDEAL(5) = 5 Then
            eindResult = eindResult + 1024
        End If


        If chSingleDEAL(6) = 6 Then
            eindResult = eindResult + 2048
        End If

        ' This is the only assignment to the result, so an error raised earlier makes the function
        ' return 0, the same value as when nothing is flagged.
        myDoPBNcheck = eindResult

        Exit Function
L0:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "myDoPBNcheck")

        Return myDoPBNcheck

    End Function

End Module
