Partial Public Module veltazo_Postscript
    ''' <summary>
    ''' The logo is the JPG in the event's data folder named as the event's files, e.g. demo.jpg
    ''' beside demo.pbn. Returns False when the layout asks for no logo or there is no such file;
    ''' otherwise sets sLogoFile to the JPG and sLogoFilePS to the .ps the converter writes beside
    ''' it, and returns True.
    ''' </summary>
    Public Function fGetLogoFile(ByVal bdbg As Boolean) As Boolean
        myRoutine = "fGetLogoFile"
        fGetLogoFile = False
        If sPrintLogo <> sMyYes Then Exit Function
        ' In the system's own separators: Mono's Process.Start takes a backslash in the converter's
        ' argument for an escape and drops it.
        sLogoFile = Replace(myDelDouble(FileInputPath & "\" & myFileFPin & ".jpg"), "\", System.IO.Path.DirectorySeparatorChar)
        Debug.WriteLineIf(bdbg, myRoutine & " looks for " & sLogoFile)
        If Not System.IO.File.Exists(sLogoFile) Then Exit Function
        ' The same name as fMakePSfromJPG gives the converter's output: "demo.jpg" gives "demo.ps".
        sLogoFilePS = Left(sLogoFile, InStrRev(sLogoFile, ".")) & "ps"
        fGetLogoFile = True
    End Function

    ''' <summary>
    ''' Converts sLogoFile to PostScript and fits it into the box above the deals, centred between
    ''' the header texts: across the grid's width, from level with the top of the first header line
    ''' (0.5 cm below the page's top edge) down to below the second (1.5 cm), or to 0.2 cm above
    ''' the grid's top line at mUpperM where that is higher. The page's size, margins and
    ''' orientation must be set first. Returns True when sLogoFilePS is ready for fReadImageCode.
    ''' </summary>
    Public Function fChangeLogoSize(ByVal bdbg As Boolean) As Boolean
        myRoutine = "fChangeLogoSize"
        fChangeLogoSize = False
        If Not fMakePSfromJPG(sLogoFile) Then Exit Function
        Dim iLeft, jRight, kTop, nBottom As Integer
        ' In points from the page's lower left corner, as fScaleLogo takes them.
        iLeft = CInt(mLeftM * PointsInInch / InchInCm)
        jRight = IIf(bPortrait, pWidthPortrait, pWidthLandscape) - iLeft
        kTop = CInt((A4hight - 0.5) * PointsInInch / InchInCm)
        nBottom = CInt(Math.Max(mUpperM + 0.2, A4hight - 1.5) * PointsInInch / InchInCm)
        Debug.WriteLineIf(bdbg, myRoutine & " box " & iLeft & " " & jRight & " " & kTop & " " & nBottom)
        fChangeLogoSize = fScaleLogo(bdbg, iLeft, jRight, kTop, nBottom)
    End Function
End Module
