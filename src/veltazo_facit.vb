Imports System.IO

Partial Public Module veltazo_bridgeCommon

    ''' <summary>
    ''' This writes the facit card PostScript file for the deal range that was already chosen,
    ''' converts it to PDF with Ghostscript and opens the PDF. A sheet holds four cards: the front
    ''' page shows each deal, the back page the score rows of the PBN's score table (ArRe and ArSc).
    ''' It returns False only when the file could not be written.
    ''' </summary>
    Function fGenerateFacitStart(ByVal bdbg As Boolean) As Boolean
        Dim mFacitC As TextModel
        Dim iSheet, iSide, i, j, l, cHand, iDeal As Integer
        Dim x0, y0 As Double
        Dim mM, mIn As String
        Dim dbg As Boolean = bdbg
        ' When facit printing is off, the function returns True without writing anything.
        If Not bSaveFacit Then
            Return True
        End If
        fGenerateFacitStart = False
        On Error GoTo gFSErr

        bInFacitRoutine = True
        bPortrait = True
        myOK = fSetFiles()
        ' Every deal's score rows go to ArRe/ArSc(deal - 1, row); a deal without a score table
        ' keeps empty rows, so its back shows no scores.
        bOK = initSP_StandardScoreHeaderTag()
        bOK = fToResultArray(True, dbg)
        Debug.WriteLineIf(dbg, "after fToResultArray " & bOK.ToString())
        ' The deal is drawn as one cell of the deals printout, at the 9 cm size of entry 4.
        dScaleFactorX = dXsizeCM(4) / dXsizeCM(0)
        dScaleFactorY = dYsizeCM(4) / dYsizeCM(0)
        bOK = stdScale(dScaleFactorX, dScaleFactorY, False)

        myRoutine = "cmdgeneratefacit"
        If File.Exists(ps_FileFacit) Then
            Kill(ps_FileFacit)
        End If
        If File.Exists(pdfFileFacit) Then
            Kill(pdfFileFacit)
        End If
        myHdl = FreeFile()
        FileOpen(myHdl, ps_FileFacit, OpenMode.Output)
        mypageN = 0
        mIn = "Facit card print program,"
        mIn &= "HandprintPBN,"
        mIn &= Now() & ","
        mIn &= "Possible to use free of charge in public domain"
        myOK = myHeader(myHdl, False, mIn)
        ' Each sheet holds four deals in two rows of two cards, front page then back page.
        For iSheet = 1 To (3 + iDealsToPrint) \ 4
            For iSide = 0 To 1
                mypageN += 1
                mM = "%%Page: " & mypageN & " " & mypageN
                myOK = MyPrintOut(mM, myHdl)
                myOK = MyDrawLine(mXmaxA4 / 2, mMargin, mXmaxA4 / 2, mYmaxA4 - mMargin, myHdl)
                myOK = MyDrawLine(mMargin, mYmaxA4 / 2, mXmaxA4 - mMargin, mYmaxA4 / 2, myHdl)
                For i = 0 To 1
                    For j = 0 To 1
                        iDeal = iDealsToPrintBeg + (iSheet - 1) * 4 + i * 2 + j
                        If iDeal <= iDealsToPrintEnd Then
                            ' The back page swaps the columns, so each back lies behind its front
                            ' when the sheet is turned over its long edge.
                            x0 = IIf(iSide = 0, j, 1 - j) * mXmaxA4 / 2
                            y0 = i * mYmaxA4 / 2
                            mFacitC.Type = 2
                            mFacitC.Size = 0.3
                            mFacitC.bolD = False
                            mFacitC.lW = usedPrintData.lW
                            mFacitC.mXX = x0 + 0.75
                            mFacitC.mYY = y0 + mYmaxA4 / 2 - 0.5
                            mIn = "File " & FileCommon
                            If Len(mIn) > 34 Then
                                mIn = "File ..." & Right(FileCommon, 25)
                            End If
                            mFacitC.mTxt = cvAsciiToPsNotation(mIn)
                            myOK = myWrite(mFacitC, False)
                            If iSide = 0 Then
                                ' The front is the deal's cell as fGenerateDealsPrintout draws it:
                                ' suit symbols, then deal number, dealer/vulnerability and hands.
                                x0 += 0.75
                                y0 += 1.5
                                mFacitC.Type = 3
                                mFacitC.Size = usedPrintData.FontSySz
                                For l = 0 To 3
                                    If iBW <> -1 Then
                                        mM = fPrintInColor(l, iBW)
                                        myOK = MyPrintOut(mM, myHdl)
                                    End If
                                    mFacitC.mTxt = "\" & IIf(l = 3, 247, 252 - l)
                                    For cHand = 0 To 3
                                        mFacitC.mXX = x0 + Choose(cHand + 1, usedPrintData.Indent_2, usedPrintData.Indent_3,
                                                                  usedPrintData.Indent_2, usedPrintData.Indent_1)
                                        mFacitC.mYY = y0 + (Choose(cHand + 1, 1, 5, 9, 5) + l) * usedPrintData.RowStep +
                                            usedPrintData.Margin
                                        ' Without colour (iBW = -1) hearts and diamonds are outlines.
                                        If iBW = -1 And (l = 1 Or l = 2) Then
                                            mFacitC.lW = 0.02 * dScaleFactorY
                                            myOK = myWriteOutline(mFacitC, myHdl)
                                        Else
                                            mFacitC.lW = 0.0001
                                            myOK = myWrite(mFacitC, False)
                                        End If
                                    Next cHand
                                    If iBW <> -1 Then
                                        mM = fPrintInColor(-1, iBW)
                                        myOK = MyPrintOut(mM, myHdl)
                                    End If
                                Next l
                                mFacitC.Type = 2
                                mFacitC.Size = usedPrintData.FontTxSz
                                mFacitC.bolD = bBLDdeal
                                mFacitC.lW = usedPrintData.lW
                                mFacitC.mXX = x0 + usedPrintData.Indent_1
                                mFacitC.mYY = y0 + usedPrintData.RowStep + usedPrintData.Margin
                                mFacitC.mTxt = "# " & iDeal
                                myOK = myWrite(mFacitC, False)
                                mFacitC.mYY = y0 + 2 * usedPrintData.RowStep + usedPrintData.Margin
                                mFacitC.mTxt = dealNo2Dealer(iDeal) & "/" & dealNo2Vuln(iDeal)
                                myOK = myWrite(mFacitC, False)
                                ' Hand 0..3 (N, E, S, W) sits top, right, bottom, left, beside its
                                ' symbols; a void prints as "-".
                                For l = 0 To 3
                                    For cHand = 0 To 3
                                        mFacitC.mTxt = mCards(l, cHand, iDeal - 1)
                                        If mFacitC.mTxt.Trim = "" Then mFacitC.mTxt = "-"
                                        mFacitC.mXX = x0 + usedPrintData.StSyToTx +
                                            Choose(cHand + 1, usedPrintData.Indent_2, usedPrintData.Indent_3,
                                                   usedPrintData.Indent_2, usedPrintData.Indent_1)
                                        mFacitC.mYY = y0 + (Choose(cHand + 1, 1, 5, 9, 5) + l) * usedPrintData.RowStep +
                                            usedPrintData.Margin
                                        myOK = myWrite(mFacitC, False)
                                    Next cHand
                                Next l
                            Else
                                ' The back is the deal number, then the score rows as plain text in
                                ' Courier, so the columns of ArRe and ArSc line up.
                                mFacitC.Size = 0.5
                                mFacitC.bolD = True
                                mFacitC.mXX = x0 + 0.75
                                mFacitC.mYY = y0 + 1.2
                                mFacitC.mTxt = "Deal # " & iDeal
                                myOK = myWrite(mFacitC, False)
                                mFacitC.Type = 4
                                mFacitC.Size = 0.42
                                mFacitC.bolD = False
                                mFacitC.mXX = x0 + 2.5
                                For l = 0 To UBound(ArRe, 2)
                                    mFacitC.mYY = y0 + 2.2 + l * 0.45
                                    mFacitC.mTxt = ArRe(iDeal - 1, l) & ArSc(iDeal - 1, l)
                                    If mFacitC.mTxt <> "" Then
                                        myOK = myWrite(mFacitC, False)
                                    End If
                                Next l
                            End If
                        End If
                    Next j
                Next i
                mM = "showpage "
                myOK = MyPrintOut(mM, myHdl)
            Next iSide
        Next iSheet

        myOK = myFooter(myHdl, False)
        FileClose(myHdl)

        If Not File.Exists(ps_FileFacit) Then
            MsgBox("No file to convert, name should be" & vbCrLf &
                       ps_FileFacit, MsgBoxStyle.Critical, "Exiting")
            bInFacitRoutine = False
            Return fGenerateFacitStart
        End If
        myroutine2 = "fgeneratefacitstart"
        bOK = fRunGS64(ps_FileFacit, pdfFileFacit)
        Debug.WriteLineIf(dbg, "after call to fRunGS64 '" & ps_FileFacit & "' " & bOK.ToString())

        If bOK Then
            ' The PostScript file is only deleted after a successful conversion.
            If bDeletePostscript Then
                If File.Exists(ps_FileFacit) Then
                    Kill(ps_FileFacit)
                End If
            End If
            bOK = fLaunchAssociatedFile(pdfFileFacit, False, False)
        Else
            MsgBox("Ghostscript could not convert" & vbCrLf &
                           "Postscript to pdf. Please use" & vbCrLf &
                           "e.g. Adobe Acrobat Distiller " & vbCrLf &
                           "instead. Please read menu " & vbCrLf &
                           vbCrLf & "item 'Important information'" & vbCrLf & vbCrLf & "The file name is:" & vbCrLf & ps_FileFacit, MsgBoxStyle.Information,
                            "No pdf was generated")
        End If
        ' As for the curtain cards, a failed conversion is reported by the message box only.
        fGenerateFacitStart = True
        bInFacitRoutine = False
        Return fGenerateFacitStart
gFSErr:
        MsgBox("ERROR fGenerateFacitStart" & vbCrLf & Err.Description)
        bInFacitRoutine = False
        Return fGenerateFacitStart
    End Function

End Module
