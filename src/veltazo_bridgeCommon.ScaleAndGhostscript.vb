Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Module veltazo_bridgeCommon

    Private Declare Function gsapi_new_instance Lib "gsdll64.dll" (ByRef pinstance As IntPtr, ByVal caller_handle As IntPtr) As Integer
    Private Declare Function gsapi_init_with_args Lib "gsdll64.dll" (ByVal instance As IntPtr, ByVal argc As Integer,
                            <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPStr)> ByVal argv() As String) As Integer
    Private Declare Function gsapi_exit Lib "gsdll64.dll" (ByVal instance As IntPtr) As Integer
    Private Declare Sub gsapi_delete_instance Lib "gsdll64.dll" (ByVal instance As IntPtr)

    ''' <summary>
    ''' usedPrintData is stdPrintData, the 4.5 cm cell, scaled to the cell in print: x values by
    ''' dScaleX, y values by dScaleY, fonts and lines by the smaller of the two. maxPerA4 and
    ''' selPerA4 are kept. The curtain cards take their cell from the 4 x 4 grid of the page.
    ''' </summary>
    Public Function stdScale(ByVal dScaleX As Double, ByVal dScaleY As Double, ByVal bCurtain As Boolean) As Boolean
        Dim dScale As Double = Math.Min(dScaleX, dScaleY)
        Dim iMax As Integer = usedPrintData.maxPerA4
        Dim iSel As Integer = usedPrintData.selPerA4
        usedPrintData = stdPrintData
        With usedPrintData
            .maxPerA4 = iMax
            .selPerA4 = iSel
            If bCurtain Then
                .SizeX = mXmaxA4 / 4
                .SizeY = mYmaxA4 / 4
            Else
                .SizeX = stdPrintData.Size * dScaleX
                .SizeY = stdPrintData.Size * dScaleY
            End If
            .FontTxSz = stdPrintData.FontTxSz * dScale
            .FontSySz = stdPrintData.FontSySz * dScale
            .lW = stdPrintData.lW * dScale
            .Indent_1 = stdPrintData.Indent_1 * dScaleX
            .Indent_2 = stdPrintData.Indent_2 * dScaleX
            .Indent_3 = stdPrintData.Indent_3 * dScaleX
            .StSyToTx = stdPrintData.StSyToTx * dScaleX
            .HpointWx = stdPrintData.HpointWx * dScaleX
            .HpointNSx = stdPrintData.HpointNSx * dScaleX
            .HpointEx = stdPrintData.HpointEx * dScaleX
            .MpointXbeg = stdPrintData.MpointXbeg * dScaleX
            .MpointXstep1 = stdPrintData.MpointXstep1 * dScaleX
            .MpointXstep2 = stdPrintData.MpointXstep2 * dScaleX
            .OpointXcent = stdPrintData.OpointXcent * dScaleX
            .Margin = stdPrintData.Margin * dScaleY
            .RowStep = stdPrintData.RowStep * dScaleY
            .HpointNy = stdPrintData.HpointNy * dScaleY
            .HpointEWy = stdPrintData.HpointEWy * dScaleY
            .HpointSy = stdPrintData.HpointSy * dScaleY
            .MpointYoffs = stdPrintData.MpointYoffs * dScaleY
            .OpointYbeg = stdPrintData.OpointYbeg * dScaleY
        End With
        stdScale = True
    End Function

    ''' <summary>
    ''' The first and last deal number of each page (index 0 up) of the range iDealsToPrintBeg to
    ''' iDealsToPrintEnd: usedPrintData.selPerA4 deals a page for "DEALS", the four deals of a
    ''' curtain sheet for "CURTAIN".
    ''' </summary>
    Public Function fCalculateDealsOnPage(ByVal sWhat As String) As Boolean
        Dim iPerPage As Integer
        Dim iPage As Integer
        Dim iDealNo As Integer
        On Error GoTo fCDerr
        fCalculateDealsOnPage = False
        If sWhat = "CURTAIN" Then
            iPerPage = 4
        Else
            iPerPage = usedPrintData.selPerA4
        End If
        For iPage = 0 To UBound(iFirstDealOnPage)
            iFirstDealOnPage(iPage) = 0
            iLastDealOnPage(iPage) = 0
        Next iPage
        For iDealNo = iDealsToPrintBeg To iDealsToPrintEnd
            iPage = (iDealNo - iDealsToPrintBeg) \ iPerPage
            If iFirstDealOnPage(iPage) = 0 Then iFirstDealOnPage(iPage) = iDealNo
            iLastDealOnPage(iPage) = iDealNo
            iDealNoToPageNo(iDealNo) = iPage
        Next iDealNo
        fCalculateDealsOnPage = True
        Exit Function
fCDerr:
        MsgBox(Err.Description & vbCrLf & sWhat & " " & iDealNo, MsgBoxStyle.Critical, "error in fCalculateDealsOnPage")
    End Function

    ''' <summary>
    ''' Converts the PostScript file to PDF with the Ghostscript DLL beside the exe; True when the
    ''' PDF was written.
    ''' </summary>
    Public Function fRunGS64(ByVal sPsFile As String, ByVal sPdfFile As String) As Boolean
        Dim gsInstance As IntPtr = IntPtr.Zero
        Dim sPs As String = sPsFile.Replace("""", "").Replace("\"c, Path.DirectorySeparatorChar)
        Dim sPdf As String = sPdfFile.Replace("""", "").Replace("\"c, Path.DirectorySeparatorChar)
        Dim sArgs() As String = {"gs", "-q", "-dNOPAUSE", "-dBATCH", "-dSAFER", "-sDEVICE=pdfwrite",
                                 "-sOutputFile=" & sPdf, "-f", sPs}
        Dim iCode As Integer
        fRunGS64 = False
        myRoutine = "fRunGS64 " & sPs
        If gsapi_new_instance(gsInstance, IntPtr.Zero) < 0 Then
            bProblemWithGS = True
            Exit Function
        End If
        iCode = gsapi_init_with_args(gsInstance, sArgs.Length, sArgs)
        gsapi_exit(gsInstance)
        gsapi_delete_instance(gsInstance)
        bProblemWithGS = iCode < 0
        fRunGS64 = (Not bProblemWithGS) And File.Exists(sPdf)
    End Function

End Module
