' Builds curtain-card sheets as a PostScript file, converts it to PDF and opens the result, and
' sets the shared path variables that this and the other print routines read.
' fGenerateCurtainStart first calls fSetFiles, which fills module-level names such as
' ps_FileCurtain, pdfFileCurtain and FileCommon from FileInputPath, myFileFPin and Params(5). It
' then draws a 4 by 4 grid on every page, one deal per grid row and one player per column, with a
' front and a back page for each sheet. fPrintInColor supplies the PostScript colour command
' written before each suit symbol, and black is written after the symbol to restore the colour.
Imports System.IO

Partial Public Module veltazo_bridgeCommon

    ''' <summary>
    ''' Returns True at once when bSaveCurtain is off; otherwise it writes the PostScript, converts
    ''' it and launches the PDF. Once drawing has started it ends with True even if conversion
    ''' fails. It returns False only when the PostScript file is missing after closing, or when an
    ''' error reaches gCSErr.
    ''' </summary>
    Function fGenerateCurtainStart(ByVal bdbg As Boolean) As Boolean
        On Error GoTo gCSErr

        fGenerateCurtainStart = False
        Dim mCurtainC As TextModel
        Dim iSheet, iSide, i, j, l As Integer
        Dim iCount, cRow As Integer
        Dim mM, mIn As String
        Dim dbg As Boolean = bdbg
        If bSaveCurtain Then
            ' mIn is only sent to the debug output here, and is reused later for the header,
            ' file-name and version text.
            mIn = ""
            mIn &= "Note: Curtain card printing " & vbCrLf
            mIn &= "prints the same deals as those" & vbCrLf
            mIn &= "for deals print.  Now we" & vbCrLf
            mIn &= "start with " & sDealInfoArr(3) & vbCrLf
            mIn &= "and last deal is " & sDealInfoArr(4) & vbCrLf
            If dbg Then
                Debug.WriteLine(mIn)
            End If
        Else
            Return True
        End If
        fGenerateCurtainStart = False
        ' The gCSErr handler covers only the steps before this line. After On Error GoTo 0, any
        ' runtime error in the drawing, file or conversion calls goes up to the caller instead of
        ' to the message box.
        On Error GoTo 0

        bOK = fCalculateDealsOnPage("CURTAIN")
        If dbg Then
            Debug.WriteLine("after fCalculateDealsOnPage " & bOK.ToString())
        End If

        bInFacitRoutine = False
        bPortrait = True

        ' fSetFiles must run before the Kill calls and the drawing, because it sets
        ' ps_FileCurtain, pdfFileCurtain and FileCommon, which they read.
        myOK = fSetFiles()
        If dbg Then
            Debug.WriteLine("after fsetfiles " & bOK.ToString())
        End If
        dScaleFactorX = 1 : dScaleFactorY = 1
        bOK = stdScale(dScaleFactorX, dScaleFactorY, True)

        myRoutine = "cmdgeneratecurtain"
        ' Old curtain PostScript and PDF files are removed first, so the existence check after
        ' FileClose and the launched PDF reflect only this run.
        If File.Exists(ps_FileCurtain) Then
            Kill(ps_FileCurtain)
        End If
        If File.Exists(pdfFileCurtain) Then
            Kill(pdfFileCurtain)
        End If
        myHdl = FreeFile()

        FileOpen(myHdl, ps_FileCurtain, OpenMode.Output)
        mypageN = 0
        l = 0
        mIn = "Curtain card print program,"
        mIn &= "Programmed by Lars P Holm,"
        mIn &= Now() & ","
        mIn &= "Possible to use free of charge in public domain"
        ' The header gets a single comma-joined string that carries the credit text, the current
        ' date and time, and the usage note.
        myOK = myHeader(myHdl, False, mIn)
        lnP.iHdl = myHdl
        If dbg Then
            Debug.WriteLine("before loop in fgeneratecurtainstart")
        End If
        ' Each sheet holds four deals, one per grid row, so the count is rounded up. With 10
        ' deals, (3 + 10) \ 4 = 3 sheets, which is six PostScript pages, and the last sheet has
        ' unused rows.
        For iSheet = 1 To (3 + sDealInfoArr(2)) \ 4
            For iSide = 0 To 1
                mypageN += 1
                ' l counts sheets and only advances on the front page, so the back page (iSide = 1)
                ' reuses the same deals as its front.
                If iSide = 0 Then l += 1 'flipped card should be generated after non f card
                lnP.lW = 0.5
                ' The DSC page comment is numbered by mypageN, which counts front and back pages
                ' separately, so the back of sheet 2 is page 4.
                mM = "%%Page: " & mypageN & " " & mypageN
                myOK = MyPrintOut(mM, myHdl)
                ' Three vertical and three horizontal lines at quarter widths and heights cut the
                ' page into 16 cells. For the vertical lines x2r is zero and y2r is the page
                ' height less both margins; the horizontal lines do the reverse.
                For i = 1 To 3
                    lnP.newPath = True
                    lnP.X1 = i * mXmaxA4 / 4
                    lnP.x2r = 0
                    lnP.Y1 = mMargin
                    lnP.y2r = mYmaxA4 - 2 * mMargin
                    mM = "newpath " & myLine(lnP) & " stroke"
                    myOK = MyPrintOut(mM, myHdl)
                Next i
                For i = 1 To 3
                    lnP.newPath = True
                    lnP.X1 = mMargin
                    lnP.x2r = mXmaxA4 - 2 * mMargin
                    lnP.Y1 = i * mYmaxA4 / 4
                    lnP.y2r = 0
                    mM = "newpath " & myLine(lnP) & " stroke"
                    myOK = MyPrintOut(mM, myHdl)

                Next i

                mCurtainC.iExpand = 0
                mCurtainC.iEqualLength = 0
                mCurtainC.Type = 1
                mCurtainC.Size = 1
                mCurtainC.rot = 0
                mCurtainC.lW = usedPrintData.lW
                mCurtainC.bolD = False
                mCurtainC.center = False
                mCurtainC.iHdl = myHdl
                ' i picks the grid row and j the column. iCount depends only on i and l, so all
                ' four cells in a row carry the same deal.
                For i = 0 To 3

                    ' On the back page, iSide * 2 moves the card text by 2 units.
                    mCurtainC.mYY = 0.5 + 0.7 + i * mYmaxA4 / 4 + iSide * 2
                    For j = 0 To 3

                        mCurtainC.mXX = 0.6 + j * mxmaxa4 / 4
                        ' Example: on the second sheet l = 2, so row i = 1 gives iCount = 5; with
                        ' iDealsToPrintBeg = 1 the label is Right("006", 2) = "06". Rows whose
                        ' iCount exceeds iDealsToPrint get no label, but the logo is still drawn.
                        iCount = i + (l - 1) * 4
                        If iCount <= iDealsToPrint Then
                            mCurtainC.mTxt = "Deal #" & Right("00" & iDealsToPrintBeg + iCount, 2)
                            myOK = myWrite(mCurtainC, False)
                        End If
                        mCurtainC.mXX = -0.4 + (j + 1) * mxmaxa4 / 4
                        myOK = KGBlogoToLineCenter(mCurtainC.mXX, mCurtainC.mYY - 0.8, 0.16, 0.015, myHdl)

                    Next j
                    mCurtainC.mYY = 2.1 + i * mYmaxA4 / 4 + iSide * 2
                    For j = 0 To 3
                        mCurtainC.mXX = 0.6 + j * mxmaxa4 / 4
                        ' On the back page the player names are written in reverse column order,
                        ' so column 0 shows mPl(3).
                        If iSide = 0 Then
                            mCurtainC.mTxt = mPl(j)
                        Else
                            mCurtainC.mTxt = mPl(3 - j)
                        End If

                        myOK = myWrite(mCurtainC, False)
                    Next j
                Next i
                mCurtainC.Size = 0.3

                mCurtainC.bolD = True
                For i = 0 To 3

                    mCurtainC.mYY = 0.5 + 2.1 + i * mYmaxA4 / 4 + iSide * 2
                    For j = 0 To 3
                        mCurtainC.mXX = 0.6 + j * mxmaxa4 / 4
                        ' Example: a 40-character FileCommon gives "File " plus 40 = 45
                        ' characters, which is over 34, so the text becomes "File ..." plus the
                        ' last 25 characters, 33 in all. The same text is written in every cell.
                        mIn = "File " & FileCommon
                        If Len(mIn) > 34 Then
                            mIn = "File ..." & Right(FileCommon, 25)
                        End If
                        mCurtainC.mTxt = cvAsciiToPsNotation(mIn)
                        myOK = myWrite(mCurtainC, False)
                    Next j
                Next i


                ' Suit symbols and card holdings are drawn only on the front page, rotated 90
                ' degrees. The back page keeps just the labels, names, file line and footer.
                If iSide = 0 Then
                    mCurtainC.Type = 3 ' Symbol
                    mCurtainC.rot = 90
                    mCurtainC.Size = usedPrintData.FontSySz

                    For i = 0 To 3 'cards
                        mCurtainC.mYY = 0.5 + 6.5 + i * mYmaxA4 / 4

                        For j = 0 To 3
                            ' cRow picks one of four suit columns, spaced 1 unit apart in x. cRow
                            ' 0 to 2 give the Symbol-font escapes \252, \251 and \250, and cRow 3
                            ' gives \247.
                            For cRow = 0 To 3
                                mCurtainC.mXX = 0.6 + 0.6 + j * mxmaxa4 / 4 + cRow * 1
                                mCurtainC.mTxt = "\" & IIf(cRow = 3, 247, 252 - cRow)
                                ' lW is reset on every pass because the outline branch raises it
                                ' to 0.05.
                                mCurtainC.lW = 0.0001
                                ' When iBW is not -1, the colour for this cRow is written before
                                ' the symbol and fPrintInColor(-1, iBW) after it; that call yields
                                ' black for schemes 1 and 2, so later text is not tinted. With iBW
                                ' = -1 no colour is written, and cRow 1 and 2 are drawn as
                                ' outlines instead of filled.
                                If iBW <> -1 Then
                                    mM = fPrintInColor(cRow, iBW)
                                    myOK = MyPrintOut(mM, myHdl)
                                End If
                                If iBW = -1 And (cRow = 1 Or cRow = 2) Then
                                    mCurtainC.lW = 0.05
                                    myOK = myWriteOutline(mCurtainC, myHdl)
                                Else
                                    myOK = myWrite(mCurtainC, False)
                                End If
                                If iBW <> -1 Then
                                    mM = fPrintInColor(-1, iBW)
                                    myOK = MyPrintOut(mM, myHdl)
                                End If
                            Next cRow

                        Next j
                    Next i
                    mCurtainC.Type = 2 'Helvetica-Bold
                    mCurtainC.Size = usedPrintData.FontTxSz
                    For i = 0 To 3
                        mCurtainC.mYY = 0.5 + 5.6 + i * mYmaxA4 / 4
                        For j = 0 To 3

                            For cRow = 0 To 3
                                mCurtainC.mXX = 0.6 + 0.6 + j * mxmaxa4 / 4 + cRow * 1
                                ' The card index is one below the shown deal number. With
                                ' iDealsToPrintBeg = 1 and iCount = 0, the cell labelled "Deal
                                ' #01" reads mCards(cRow, j, 0), indexed by suit row, player
                                ' column and deal.
                                iCount = i + (l - 1) * 4
                                If iCount <= iDealsToPrint Then
                                    mCurtainC.mTxt = mCards(cRow, j,
                                                                           iCount + iDealsToPrintBeg - 1)
                                    myOK = myWrite(mCurtainC, False)
                                End If
                            Next cRow

                        Next j
                    Next i


                End If
                ' The footer goes on every page, front and back, rotated 90 degrees at a fixed y.
                ' It places a Symbol character and the author credit near the first quarter line,
                ' then the file name and the application's major.minor.revision version at
                ' mid-width.
                mCurtainC.Size = 0.1
                mCurtainC.center = False
                mCurtainC.rot = 90
                mCurtainC.mTxt = "\343"
                mCurtainC.Type = 3
                mCurtainC.bolD = True
                mCurtainC.mXX = mXmaxA4 / 4 - 0.2
                mCurtainC.mYY = 6.83254445

                myOK = myWrite(mCurtainC, False)
                mCurtainC.mTxt = "   Lars P Holm"
                mCurtainC.Type = 2
                mCurtainC.bolD = False
                myOK = myWrite(mCurtainC, False)

                mCurtainC.mXX = mXmaxA4 / 2 - 0.2
                mIn = FileCommon & " Generated by HandPrint version " & My.Application.Info.Version.Major & "." &
                    My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision
                mCurtainC.mTxt = cvAsciiToPsNotation(mIn)
                myOK = myWrite(mCurtainC, False)

                mM = "showpage "
                myOK = MyPrintOut(mM, myHdl)
            Next iSide
        Next iSheet

        myOK = myFooter(myHdl, False)
        FileClose(myHdl)
        If dbg Then
            Debug.WriteLine("after fileclose in fgeneratecurtainstart")
        End If

        ' The result has not yet been set to True at this point, so a missing PostScript file
        ' returns False.
        If Not File.Exists(ps_FileCurtain) Then
            MsgBox("No file to convert, name should be" & vbCrLf &
                       ps_FileCurtain, MsgBoxStyle.Critical, "Exiting")
            Return fGenerateCurtainStart
        End If
        myroutine2 = "fgeneratecurtainstart"
        ' fRunGS64 turns the PostScript into the PDF, and its failure branch tells the user that
        ' Ghostscript could not convert. On success the PostScript is deleted only when
        ' bDeletePostscript is set, and the PDF is opened through fLaunchAssociatedFile.
        bOK = fRunGS64(ps_FileCurtain, pdfFileCurtain)

        Debug.WriteLineIf(dbg, "after call to fRunGS64 '" & ps_FileCurtain & "' " & bOK.ToString())
        If dbg Then
            Debug.WriteLine(bOK.ToString() & " " & pdfFileCurtain & " after conversion")
        End If

        If bOK Then
            If dbg Then
                Debug.WriteLine("before exists & kill")
            End If
            If bDeletePostscript Then
                If System.IO.File.Exists(ps_FileCurtain) Then
                    Kill(ps_FileCurtain)
                End If
            End If

            If dbg Then
                Debug.WriteLine("after exists & kill")
            End If
            fGenerateCurtainStart = True

            If dbg Then
                Debug.WriteLine("before launchassociated")
            End If
            If dbg Then
                Debug.WriteLine(pdfFileCurtain)
            End If
            bOK = fLaunchAssociatedFile(pdfFileCurtain, False, False)

        Else
            MsgBox("Ghostscipt could not convert" & vbCrLf &
                           "Postscript to pdf. Please use" & vbCrLf &
                           "e.g. Adobe Acrobat Distiller " & vbCrLf &
                           "instead. Please read menu " & vbCrLf &
                           vbCrLf & "item 'Important information'" & vbCrLf & vbCrLf & "The file name is:" & vbCrLf & ps_FileCurtain, MsgBoxStyle.Information,
                            "No pdf was generated")
        End If

        If dbg Then
            Debug.WriteLine(myroutine2 & " almost done")
        End If
        ' This line is reached whether or not conversion succeeded, so callers see True after a
        ' failed conversion too; the failure is shown only in the message box.
        fGenerateCurtainStart = True
        bInFacitRoutine = False

        Return fGenerateCurtainStart
gCSErr:
        MsgBox("ERROR fGenerateCurtainStart")
        Return fGenerateCurtainStart

    End Function
    ''' <summary>
    ''' Builds every print path from FileInputPath plus either myFileFPin (PostScript and PDF
    ''' outputs) or Params(5) (PBN, DLM and desktop copies). Each path passes through myDelDouble
    ''' and then addQuotes. The Integer result holds True as -1, or 0 if the error handler exits
    ''' first.
    ''' </summary>
    Public Function fSetFiles() As Integer
        myRoutine = "my_Setfiles"
        On Error GoTo mSetF
        Dim mW As String
        Dim mZ As String

        Dim DesktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

        mZ = FileInputPath & "\" & myFileFPin & "_facit.ps"
        mW = myDelDouble(mZ)
        ps_FileFacit = addQuotes(mW, bIsOSnt4, False)

        mZ = FileInputPath & "\" & myFileFPin & ".ps"
        mW = myDelDouble(mZ)
        ps_FileTEMP = addQuotes(mW, bIsOSnt4, False)

        mZ = FileInputPath & "\" & myFileFPin & "_facit.pdf"
        mW = myDelDouble(mZ)
        pdfFileFacit = addQuotes(mW, bIsOSnt4, False)

        mZ = FileInputPath & "\" & myFileFPin & "_curtain.ps"
        mW = myDelDouble(mZ)
        ps_FileCurtain = addQuotes(mW, bIsOSnt4, False)
        mZ = FileInputPath & "\" & myFileFPin & "_curtain.pdf"
        mW = myDelDouble(mZ)
        pdfFileCurtain = addQuotes(mW, bIsOSnt4, False)

        mZ = FileInputPath & "\" & myFileFPin & "_deal.ps"
        mW = myDelDouble(mZ)
        ps_FileDeals = addQuotes(mW, bIsOSnt4, False)
        mZ = FileInputPath & "\" & myFileFPin & "_deal.pdf"
        mW = myDelDouble(mZ)
        pdfFileDeals = addQuotes(mW, bIsOSnt4, False)
        mZ = FileInputPath & "\" & myFileFPin & "_dealx.pdf"
        mW = myDelDouble(mZ)
        pdfFileDealsX = addQuotes(mW, bIsOSnt4, False)

        ' The "#1#1" to "#1" replacement runs only on the eight myFileFPin-based names, and only
        ' after quoting; the Params(5)-based names are left as built.
        ps_FileFacit = ps_FileFacit.Replace("#1#1", "#1")
        pdfFileFacit = pdfFileFacit.Replace("#1#1", "#1")
        ps_FileCurtain = ps_FileCurtain.Replace("#1#1", "#1")
        ps_FileTEMP = ps_FileTEMP.Replace("#1#1", "#1")
        pdfFileCurtain = pdfFileCurtain.Replace("#1#1", "#1")
        ps_FileDeals = ps_FileDeals.Replace("#1#1", "#1")
        pdfFileDeals = pdfFileDeals.Replace("#1#1", "#1")
        pdfFileDealsX = pdfFileDealsX.Replace("#1#1", "#1")

        ' The desktop PDF and PBN copies go to the user's DesktopDirectory special folder rather
        ' than FileInputPath.
        mZ = DesktopPath & "\" & Params(5) & "_deal.pdf"
        mW = myDelDouble(mZ)
        pdfdeToDesktop = addQuotes(mW, bIsOSnt4, False)
        mZ = DesktopPath & "\" & Params(5) & sModifiedPBN
        mW = myDelDouble(mZ)
        PBNdeToDesktop = addQuotes(mW, bIsOSnt4, False)

        mZ = FileInputPath & "\" & Params(5) & "_raw.pbn"
        mW = myDelDouble(mZ)
        FileRawPBN = addQuotes(mW, bIsOSnt4, False)
        mZ = FileInputPath & "\" & Params(5) & sStandardPBN
        mW = myDelDouble(mZ)
        FileStdPBN = addQuotes(mW, bIsOSnt4, False)

        mZ = FileInputPath & "\" & Params(5) & sJannerstenDLM
        mW = myDelDouble(mZ)
        FileDLM = addQuotes(mW, bIsOSnt4, False)
        ' FileCommon takes the standard PBN path; the curtain cards print it in their "File" line
        ' and in the version footer.
        FileCommon = FileStdPBN

        myRoutine = "successfully out of " & myRoutine
        fSetFiles = True
        Exit Function
mSetF:
        ' myBTN sets which buttons appear, and the answer is a MsgBoxResult code. 3 (Abort) leaves
        ' the function, 4 (Retry) reruns the failing statement and 5 (Ignore) continues with the
        ' next one; any other answer also leaves.
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case 3
                Exit Function
            Case 4
                Resume
            Case 5
                Resume Next
        End Select

        Exit Function
    End Function
    ''' <summary>
    ''' Returns a PostScript setrgbcolor command for suit index mCard in colour scheme mcType, and
    ''' changes neither argument despite ByRef. Scheme 1 gives dark blue, red, orange and green for
    ''' 0 to 3; scheme 2 uses black for 0 and grey for 3. -1, or an out-of-range mCard in schemes 1
    ''' and 2, gives black, and any other mcType returns an empty string. Example: fPrintInColor(2,
    ''' 1) returns " 1 0.38 0 setrgbcolor ".
    ''' </summary>
    Function fPrintInColor(ByRef mCard As Integer, ByRef mcType As Integer) As String
        Dim mM As String
        fPrintInColor = ""
        mM = ""
        If mcType = 1 Then
            'Suits in color
            If mCard = 0 Then
                mM = " 0 0 0.75 setrgbcolor "
            ElseIf mCard = 1 Then
                mM = " 0.9 0 0 setrgbcolor "
            ElseIf mCard = 2 Then
                mM = " 1 0.38 0 setrgbcolor "
            ElseIf mCard = 3 Then
                mM = " 0 0.6 0 setrgbcolor "
            Else
                mM = " 0 0 0 setrgbcolor "
            End If
        ElseIf mcType = 2 Then
            'Suits black & white
            If mCard = 0 Then
                mM = " 0 0 0 setrgbcolor "
            ElseIf mCard = 1 Then
                mM = " 0.9 0 0 setrgbcolor "
            ElseIf mCard = 2 Then
                mM = " 1 0.38 0 setrgbcolor "
            ElseIf mCard = 3 Then
                mM = " 0.6 0.6 0.6 setrgbcolor "
            Else
                mM = " 0 0 0 setrgbcolor "
            End If
        ElseIf mcType = -1 Then
            mM = " 0 0 0 setrgbcolor "
        End If
        fPrintInColor = mM
    End Function

End Module
