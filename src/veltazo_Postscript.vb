''' <summary>
''' Writes PostScript page code to the open file numbered myHdl: a header with optional printer-job
''' wrapping and a font re-encoding prologue, then shapes, marks, logos and text, then a trailer.
''' Positions come in centimetres and pass through cmTostring, which turns them into points and,
''' when asked, measures y from the top of an A4 page chosen by bPortrait. Path pieces from
''' myBezier, myLine and myCircleArc chain through the shared currentX and currentY. setLineWidth
''' and the mtOld record skip writing a line width or font that has not changed. myHeader has to be
''' written before any text, because myMakeFonts calls the ReEncode procedure and the newcodes array
''' that it defines. A separate group converts a JPG logo to PostScript with an external program,
''' rescales that file in place and reads its image code back.
''' </summary>
Public Module veltazo_Postscript
    Public Const bDebugPS = False
    ''' <summary>
    ''' bgStr is the shared buffer that mkDiacriticPostCode and the text writers myWriteR,
    ''' myWriteOld, myWriteOutline and myWrite fill and print. The drawing functions declare their
    ''' own local bgStr, which hides this one inside them.
    ''' </summary>
    Public sJPGconv, bgStr As String ' bgStr is the string in all postscript code

    ''' <summary>
    ''' myPrgInfo, when not empty, is printed by myHeader as its own block right after the
    ''' page-setup lines.
    ''' </summary>
    Public myDir, myPrgInfo As String ' myDir is dir and info is to be picked up in myheader
    ''' <summary>
    ''' myHdl is the file number that the drawing, text and header routines print to, so it must be
    ''' open before any of them runs. myFooter and MyPrintOut print to the handle they are given
    ''' instead.
    ''' </summary>
    Public myHdl, myHdlPS As Integer ' main and temp postscript file here and there a parameter
    Public myFirst As Boolean
    ''' <summary>
    ''' currentX and currentY hold the pen position in centimetres between path pieces. myBezier,
    ''' myLine and myCircleArc read and advance them, so the order of those calls decides where each
    ''' piece starts.
    ''' </summary>
    Public currentX As Double   ' To be used in pathes
    Public currentY As Double

    ''' <summary>
    ''' JaHE, JaBeX and JaBeY are in the logo's own design units. JANNElogo multiplies every offset
    ''' by He / JaHE, so with He = 2.3 cm each design unit becomes 0.01 cm.
    ''' </summary>
    Public Const JaHE As Double = 230
    Public Const JaBeX As Double = 62
    Public Const JaWI As Double = 203
    Public Const JaBeY As Double = 170 ' compenzation in y

    ''' <summary>
    ''' A4 sizes in centimetres. cmTostring subtracts y from A4HightPortrait in portrait and from
    ''' A4WidthPortrait in landscape, so y measured from the top lands at the right height on either
    ''' page.
    ''' </summary>
    Public Const A4HightPortrait = 29.7301778
    Public Const A4WidthPortrait = 21.02241039
    Public Const A4WidthLandscape = 29.7301778
    Public Const A4HightLandscape = 21.02241039
    Public A4hight As Double
    ''' <summary>
    ''' Page size in points, used for the BoundingBox and setpagedevice lines in myHeader and for
    ''' the bounding box and horizontal centring in fScaleLogo.
    ''' </summary>
    Public Const pWidthPortrait = 595
    Public Const pHightPortrait = 842
    Public Const pWidthLandscape = 842
    Public Const pHightlandscape = 595
    ''' <summary>
    ''' True selects portrait. It decides the page size in myHeader and fScaleLogo and the height
    ''' that cmTostring flips y against.
    ''' </summary>
    Public bPortrait As Boolean  ' to be set when landscape shall be applied
    ''' <summary>
    ''' When True, myHeader adds the Clean7Bit, LanguageLevel 2 and empty prolog comment lines to
    ''' the header.
    ''' </summary>
    Public bHasJPG As Boolean ' set if a jpg has been added - or inserted in pdf after conversion- no header without background rectangle
    Public bJPG As Boolean

    Public mLeftM As Double 'left margin
    Public mUpperM As Double 'upper margin
    Public Const InchInCm = 2.54
    Public Const PointsInInch As Double = 72
    ''' <summary>
    ''' When True, myHeader and myFooter wrap the document in printer job language start and end
    ''' lines.
    ''' </summary>
    Public myDirPri As Boolean ' True if a printer shall be used

    ''' <summary>
    ''' myFooter writes this value into the %%Pages trailer line.
    ''' </summary>
    Public mypageN As Integer ' used to count the number of pages in printout

    Public sLogoFile As String ' logofile in  file format
    ''' <summary>
    ''' fReadImageCode reads this file. fScaleLogo waits for it, then deletes it and writes it again
    ''' with new values.
    ''' </summary>
    Public sLogoFilePS As String ' logo file in posstscript format
    Public sLogoFilePStemp As String ' logo file to be temp
    Public LineWidth As String ' used here to avoid repeating the linewidth again

    ''' <summary>
    ''' Shared scratch records. JANNElogo changes bEz and lnP field by field between calls, so any
    ''' field it does not reset keeps its previous value for the next piece.
    ''' </summary>
    Public bEz As BezModel
    Public lnP As LineModel
    Public ciP As circleModel
    Public myText As TextModel
    Public myTextWdata As TextModel
    ''' <summary>
    ''' mtOld holds the bold flag, size and type of the last font written by the text routines. They
    ''' compare against it to skip a font command that would repeat the current one.
    ''' </summary>
    Public mtOld As TextModel
    ''' <summary>
    ''' TrI is refilled by the KGBlogo routines for each of their triangles before it is passed to
    ''' makeTRI.
    ''' </summary>
    Public TrI As TRImodel
    Public JANlogo As JANmodel



    Public Structure CMYKmodel
        Dim fillCyan As Double
        Dim fillMagenta As Double
        Dim fillYellow As Double
        Dim fillBlack As Double
    End Structure
    ''' <summary>
    ''' JANNElogo clamps each component to 0..1. It uses fillGrey only when red, green and blue add
    ''' up to 0.
    ''' </summary>
    Public Structure RGBmodel
        Dim fillRed As Double
        Dim fillGreen As Double
        Dim fillBlue As Double
        Dim fillGrey As Double
    End Structure
    ''' <summary>
    ''' He is the logo height in cm. JANNElogo scales its design by He / JaHE and
    ''' JANNElogoFirstversion by He / 140. rot is in degrees; any non-zero value draws the logo
    ''' inside gsave, translate and rotate, and in that case center is not consulted.
    ''' </summary>
    Public Structure JANmodel
        Dim x_left As Double ' in cm
        Dim y_bott As Double ' in cm
        Dim He As Double ' in cm
        Dim LineW As Double
        Dim Colour As RGBmodel
        Dim rot As Integer
        Dim center As Boolean 'True is XL is center of logo
        Dim iHdl As Integer
    End Structure
    ''' <summary>
    ''' Describes one equilateral triangle for makeTRI: apex at x_top, y_top, height He, base
    ''' half-width He / sqrt(3). LineW goes into setlinewidth unconverted, so it is in points, not
    ''' cm. fillGrey and lineGrey are grey levels from 0 (black) to 1 (white).
    ''' </summary>
    Public Structure TRImodel
        Dim x_top As Double ' in cm
        Dim y_top As Double ' in cm
        Dim He As Double ' in cm
        Dim LineW As Double
        Dim fillGrey As Double
        Dim lineGrey As Double ' if no lineGrey fillGrey is used
        Dim top_up As Boolean ' true if TOP is up (i.e. at top of data)
    End Structure

    ''' <summary>
    ''' myCircleArc converts Xc, Yc and r with cmTostring without flipping y, so the centre is
    ''' measured from the page bottom.
    ''' </summary>
    Public Structure circleModel
        Dim Xc As Double ' in cm
        Dim Yc As Double ' in cm
        Dim r As Double ' in cm
        Dim lW As Double
        Dim frAn As Double ' in degrees
        Dim toAn As Double ' in degrees
        Dim newPath As Boolean ' True if data come with a moveto otherwise use presend point as start
        Dim iHdl As Integer
    End Structure
    ''' <summary>
    ''' x2r..x4r and y2r..y4r are all offsets from the curve's start point (the current point), not
    ''' from each other. x4r and y4r also move the current point to the curve's end.
    ''' </summary>
    Public Structure BezModel
        Dim X1 As Double ' in cm
        Dim x2r As Double ' relative x of second point
        Dim x3r As Double ' relative x of second point
        Dim x4r As Double ' relative x of second point
        Dim Y1 As Double ' in cm
        Dim y2r As Double ' relative y of second point
        Dim y3r As Double ' relative y of second point
        Dim y4r As Double ' relative y of second point
        Dim lW As Double
        Dim newPath As Boolean ' True if data come with a moveto otherwise use presend point as start
        Dim iHdl As Integer
    End Structure
    ''' <summary>
    ''' x2r and y2r offset the end point from the current point. X1 and Y1 are read only when
    ''' newPath is True.
    ''' </summary>
    Public Structure LineModel
        Dim X1 As Double ' in cm
        Dim x2r As Double ' relative x of second point
        Dim Y1 As Double ' in cm
        Dim y2r As Double ' relative y of second point
        Dim lW As Double
        Dim newPath As Boolean ' True if data come with a moveto otherwise use presend point as start
        Dim iHdl As Integer
    End Structure
    ''' <summary>
    ''' Size is in cm and becomes the scalefont size in points through cmTostring, so 0.4 cm gives
    ''' 11.3. rot is turned into text and compared with "0", "90", "180" and "270" for centred text.
    ''' bFromBottom is passed to cmTostring as its second argument, so False measures mYY from the
    ''' top of the page.
    ''' </summary>
    Public Structure TextModel
        'In this structure the text is handelled
        Dim mTxt As String ' in cm the text
        Dim mXX As Double ' in cm initial position
        Dim mYY As Double ' in cm
        Dim lW As Double ' linewidth
        Dim Size As Double ' in cm
        Dim rot As Integer ' from 0 to 180
        Dim bolD As Boolean ' boldface or not
        Dim center As Boolean ' if center of text in mXX - otherwise leftadjust
        Dim iHdl As Integer
        Dim iExpand As Integer ' used to print table backwards - arg
        Dim iEqualLength As Integer '  to beused to allign data of columns according to data.
        Dim Type As Integer ' font type
        Dim RGB_G As RGBmodel ' Colors - ex: 0,0,1 ( = Blue) Begin and End Color Chart, 0,0 Begin and End
        Dim bFromBottom As Boolean ' True if used from bottom(more secure)
    End Structure ' used when writing to postscript file

    ''' <summary>
    ''' Older outline of the same logo in a 140-unit design, scaled by He / 140, filled in one grey
    ''' and printed as one string. It takes no rotation or RGB colour, and its start is always
    ''' x_left + 42.5, y_bott + 100 design units. The function returns True, which as an Integer is
    ''' -1.
    ''' </summary>
    Function JANNElogoFirstversion(ByRef iNp As JANmodel, ByRef ihdlJA As Integer) As Integer
        Dim bgStr As String = ""
        Dim wJa As String
        Dim iHdl As Integer
        Dim jplace As Integer
        bEz.newPath = False
        lnP.newPath = False
        lnP.lW = 0.0001
        bEz.lW = 0.0001

        ' The grey becomes text and any comma is changed to a dot, so a locale that writes
        ' decimals with a comma still produces a valid PostScript number.
        wJa = iNp.Colour.fillGrey
        If Len(wJa) = 0 Then
            wJa = 0.9
        End If
        jplace = InStr(wJa, ",")
        If jplace > 0 Then
            Mid(wJa, jplace, 1) = "." '
        End If
        bgStr = "newpath " & vbCrLf
        iHdl = ihdlJA
        ' first circle arc to 138,18
        bEz.X1 = iNp.x_left + 42.5 * iNp.He / 140 ' Startpoints left-up
        bEz.Y1 = iNp.y_bott + 100 * iNp.He / 140
        ' lnP.X1 and lnP.Y1 are set here, but lnP.newPath stays False. The lines therefore start
        ' from the current point left by the last curve, not from these values.
        lnP.X1 = bEz.X1
        lnP.Y1 = bEz.Y1
        bEz.x2r = 9.6649875 * iNp.He / 140
        bEz.y2r = 0
        bEz.x3r = 17.5 * iNp.He / 140
        bEz.y3r = 8.9543 * iNp.He / 140
        bEz.x4r = 17.5 * iNp.He / 140
        bEz.y4r = 20 * iNp.He / 140
        ' Only this first piece sets newPath, which resets currentX and currentY to X1, Y1 and
        ' emits moveto. Every later piece continues from where the previous one ended.
        bEz.newPath = True
        bgStr = bgStr & myBezier(bEz)
        bEz.newPath = False
        ' second circle arc to 80,176
        bEz.y2r = 11.0457 * iNp.He / 140
        bEz.x2r = 0
        bEz.y3r = 20 * iNp.He / 140
        bEz.x3r = -7.8350124999999995 * iNp.He / 140
        bEz.x4r = -17.5 * iNp.He / 140
        bEz.y4r = 20 * iNp.He / 140
        bgStr = bgStr & myBezier(bEz) & vbCrLf
        ' third circle arc to end point 10,162
        bEz.x2r = -9.6649875 * iNp.He / 140
        bEz.y2r = 0
        bEz.x3r = -17.5 * iNp.He / 140
        bEz.y3r = -8.9543 * iNp.He / 140
        bEz.x4r = -17.5 * iNp.He / 140
        bEz.y4r = -20 * iNp.He / 140
        bgStr = bgStr & myBezier(bEz)
        ' fourth circle arc back to start point 48,10
        bEz.y2r = -9.6649875 * iNp.He / 140
        bEz.x2r = 0
        bEz.y3r = -20 * iNp.He / 140
        bEz.x3r = 7.8350124999999995 * iNp.He / 140
        bEz.x4r = 17.5 * iNp.He / 140
        bEz.y4r = -20 * iNp.He / 140
        bgStr = bgStr & myBezier(bEz) & vbCrLf
        ' For the Center rectangle outside start at 48,10
        lnP.x2r = -34.5 * iNp.He / 140
        lnP.y2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.newPath = False
        lnP.y2r = -35 * iNp.He / 140
        lnP.x2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = 17 * iNp.He / 140
        lnP.y2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = -30 * iNp.He / 140
        lnP.x2r = 0 ' End point 13,105
        bgStr = bgStr & myLine(lnP) & vbCrLf
        ' For the Center rectangle inner to start at 28,55
        lnP.x2r = -15 * iNp.He / 140
        lnP.y2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = -35 * iNp.He / 140
        lnP.x2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = 35 * iNp.He / 140
        lnP.y2r = 0 ' End point 63,20
        bgStr = bgStr & myLine(lnP)
        ' following circle arc to 100,70
        bEz.x2r = 7.5 * iNp.He / 140
        bEz.y2r = 0
        bEz.x3r = 15 * iNp.He / 140
        bEz.y3r = 7.5 * iNp.He / 140
        bEz.x4r = 15 * iNp.He / 140
        bEz.y4r = 15 * iNp.He / 140
        bgStr = bgStr & myBezier(bEz)
        lnP.y2r = 50 * iNp.He / 140
        lnP.x2r = 0 ' end 100,85
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = 15 * iNp.He / 140
        lnP.y2r = 0 ' end 115,85
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = -65 * iNp.He / 140
        lnP.x2r = 0 ' end 115,20
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = 35 * iNp.He / 140
        lnP.y2r = 0 ' end 150,20
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = 65 * iNp.He / 140
        lnP.x2r = 0 ' end 150,85
        bgStr = bgStr & myLine(lnP) & vbCrLf
        lnP.x2r = 15 * iNp.He / 140
        lnP.y2r = 0 ' end 165.85
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = 35 * iNp.He / 140
        lnP.x2r = 0 ' end 165,120
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = -15 * iNp.He / 140
        lnP.y2r = 0 ' end 150,120
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = 4 * iNp.He / 140
        lnP.x2r = 0 ' end 150,124
        bgStr = bgStr & myLine(lnP) & vbCrLf
        ' following circle arc to 110,135
        bEz.x2r = 0
        bEz.y2r = 0.5 * iNp.He / 140
        bEz.x3r = 0.5 * iNp.He / 140
        bEz.y3r = 1 * iNp.He / 140
        bEz.x4r = 1 * iNp.He / 140
        bEz.y4r = 1 * iNp.He / 140
        bgStr = bgStr & myBezier(bEz)
        lnP.x2r = 14 * iNp.He / 140
        lnP.y2r = 0 ' end 124,136
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = 35 * iNp.He / 140
        lnP.x2r = 0 ' end 124,171
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = -35 * iNp.He / 140
        lnP.y2r = 0 ' end 89,171
        bgStr = bgStr & myLine(lnP)
        ' following circle arc to 80,140
        bEz.x2r = -7.5 * iNp.He / 140
        bEz.y2r = 0
        bEz.x3r = -15 * iNp.He / 140
        bEz.y3r = -7.5 * iNp.He / 140
        bEz.x4r = -15 * iNp.He / 140
        bEz.y4r = -15 * iNp.He / 140
        bgStr = bgStr & myBezier(bEz)
        lnP.y2r = -25 * iNp.He / 140
        lnP.x2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = -32.5 * iNp.He / 140
        lnP.y2r = 0
        bgStr = bgStr & myLine(lnP) ' end 32,115
        ' Finished open path and first complete filling
        bgStr = bgStr & " closepath " & wJa & " setgray fill "
        bgStr = bgStr & "0.0 setgray"
        PrintLine(myHdl, bgStr)
        Return True
    End Function

    ''' <summary>
    ''' Draws the filled logo outline. Any rotation set-up and the fill colour are printed first.
    ''' Then the whole path is printed with closepath fill; it is built from chained myBezier and
    ''' myLine pieces scaled by He / JaHE. The four opening curves form a full circle of radius 30
    ''' design units, because each control offset 16.56855 is 0.5523 times 30. The function returns
    ''' True, which is -1 as an Integer.
    ''' </summary>
    Function JANNElogo(ByRef iNp As JANmodel, ByRef ihdlJA As Integer) As Integer
        Dim bgStr As String = ""
        Dim wJa As String
        Dim iHdl As Integer
        Dim bRGB As Boolean
        bEz.newPath = False
        lnP.newPath = False
        lnP.lW = 0.0001
        bEz.lW = 0.0001

        ' With rot set, the origin moves to the start point and the axes turn by rot degrees, so
        ' the path below starts at 0,0. For example, with He = 2.3 the translate is by x_left -
        ' 0.395 cm and y_bott + 0.55 cm.
        If iNp.rot <> 0 Then
            bgStr = "gsave "
            bgStr = bgStr & cmTostring(iNp.x_left - 39.5 * iNp.He / JaHE, True) & " "
            bgStr = bgStr & cmTostring(iNp.y_bott + 55 * iNp.He / JaHE, True) & " translate "
            bgStr = bgStr & iNp.rot & " rotate " & vbCrLf
        End If
        ' If the RGB parts sum to 0, grey is used. A fillGrey of 0 then means the default 0.9, not
        ' black. bRGB True selects setrgbcolor.
        If iNp.Colour.fillBlue + iNp.Colour.fillGreen + iNp.Colour.fillRed = 0 Then
            If iNp.Colour.fillGrey = 0 Then
                bRGB = False
                wJa = "0.9"
            Else
                ' Grey is clamped to 0..1 and written with four decimals, so 0.5 gives 0.5000.
                If iNp.Colour.fillGrey > 1 Then iNp.Colour.fillGrey = 1
                If iNp.Colour.fillGrey <= 0 Then iNp.Colour.fillGrey = 0
                bRGB = False
                wJa = MyNumTostring(iNp.Colour.fillGrey, 4)
            End If
        Else
            ' Any non-zero sum selects RGB. Each part is clamped to 0..1, so (0.2, 0, 1.5) is
            ' written as 0.2000 0.0000 1.0000 setrgbcolor.
            bRGB = True
            If iNp.Colour.fillRed > 1 Then iNp.Colour.fillRed = 1
            If iNp.Colour.fillRed <= 0 Then iNp.Colour.fillRed = 0
            If iNp.Colour.fillGreen > 1 Then iNp.Colour.fillGreen = 1
            If iNp.Colour.fillGreen <= 0 Then iNp.Colour.fillGreen = 0
            If iNp.Colour.fillBlue > 1 Then iNp.Colour.fillBlue = 1
            If iNp.Colour.fillBlue <= 0 Then iNp.Colour.fillBlue = 0

            wJa = MyNumTostring(iNp.Colour.fillRed, 4) & " " & MyNumTostring(iNp.Colour.fillGreen, 4) &
                  " " & MyNumTostring(iNp.Colour.fillBlue, 4)
        End If
        If bRGB Then
            bgStr = bgStr & wJa & " setrgbcolor "
        Else
            bgStr = bgStr & wJa & " setgray "
        End If
        ' Printed on its own so that the colour and any rotation are in force before the path is
        ' drawn.
        PrintLine(myHdl, bgStr)

        bgStr = "newpath " & vbCrLf
        iHdl = ihdlJA
        ' first circle arc to 138,18
        If iNp.rot <> 0 Then
            bEz.X1 = 0
            bEz.Y1 = 0
        Else
            If iNp.center Then
                bEz.X1 = iNp.x_left - 39.5 * iNp.He / JaHE ' Startpoints left-up
                bEz.Y1 = iNp.y_bott + 55 * iNp.He / JaHE
            Else
                bEz.X1 = iNp.x_left + JaBeX * iNp.He / JaHE ' Startpoints left-up
                bEz.Y1 = iNp.y_bott + JaBeY * iNp.He / JaHE
            End If
        End If
        lnP.X1 = bEz.X1
        lnP.Y1 = bEz.Y1
        ' The four quarters move +30,+30, then -30,+30, then -30,-30, then +30,-30 design units,
        ' so the circle returns exactly to its start.
        bEz.x2r = 16.568550000000002 * iNp.He / JaHE
        bEz.y2r = 0
        bEz.x3r = 30 * iNp.He / JaHE
        bEz.y3r = 13.43145 * iNp.He / JaHE
        bEz.x4r = 30 * iNp.He / JaHE
        bEz.y4r = 30 * iNp.He / JaHE
        bEz.newPath = True
        bgStr = bgStr & myBezier(bEz)
        bEz.newPath = False
        ' second circle arc to 80,176
        bEz.y2r = 16.568550000000002 * iNp.He / JaHE
        bEz.x2r = 0
        bEz.y3r = 30 * iNp.He / JaHE
        bEz.x3r = -13.43145 * iNp.He / JaHE
        bEz.x4r = -30 * iNp.He / JaHE
        bEz.y4r = 30 * iNp.He / JaHE
        bgStr = bgStr & myBezier(bEz) & vbCrLf
        ' third circle arc to end point 10,162
        bEz.x2r = -16.568550000000002 * iNp.He / JaHE
        bEz.y2r = 0
        bEz.x3r = -30 * iNp.He / JaHE
        bEz.y3r = -13.43145 * iNp.He / JaHE
        bEz.x4r = -30 * iNp.He / JaHE
        bEz.y4r = -30 * iNp.He / JaHE
        bgStr = bgStr & myBezier(bEz)
        ' fourth circle arc back to start point 48,10
        bEz.y2r = -16.568550000000002 * iNp.He / JaHE
        bEz.x2r = 0
        bEz.y3r = -30 * iNp.He / JaHE
        bEz.x3r = 13.43145 * iNp.He / JaHE
        bEz.x4r = 30 * iNp.He / JaHE
        bEz.y4r = -30 * iNp.He / JaHE
        bgStr = bgStr & myBezier(bEz) & vbCrLf
        ' For the Center rectangle outside start at 48,10
        lnP.x2r = -62 * iNp.He / JaHE
        lnP.y2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.newPath = False
        lnP.y2r = -60 * iNp.He / JaHE
        lnP.x2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = 31 * iNp.He / JaHE
        lnP.y2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = -47 * iNp.He / JaHE
        lnP.x2r = 0 ' End point 13,105
        bgStr = bgStr & myLine(lnP) & vbCrLf
        ' For the Center rectangle inner to start at 28,55
        lnP.x2r = -28 * iNp.He / JaHE
        lnP.y2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = -63 * iNp.He / JaHE
        lnP.x2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = 60 * iNp.He / JaHE
        lnP.y2r = 0 ' End point 63,20
        bgStr = bgStr & myLine(lnP)
        ' following circle arc to 100,70
        bEz.x2r = 15 * iNp.He / JaHE
        bEz.y2r = 0
        bEz.x3r = 30 * iNp.He / JaHE
        bEz.y3r = 12.5 * iNp.He / JaHE
        bEz.x4r = 30 * iNp.He / JaHE
        bEz.y4r = 25 * iNp.He / JaHE
        bgStr = bgStr & myBezier(bEz)
        lnP.y2r = 85 * iNp.He / JaHE
        lnP.x2r = 0 ' end 100,85
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = 23 * iNp.He / JaHE
        lnP.y2r = 0 ' end 115,85
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = -110 * iNp.He / JaHE
        lnP.x2r = 0 ' end 115,20
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = 60 * iNp.He / JaHE
        lnP.y2r = 0 ' end 150,20
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = 110 * iNp.He / JaHE
        lnP.x2r = 0 ' end 150,85
        bgStr = bgStr & myLine(lnP) & vbCrLf
        lnP.x2r = 27 * iNp.He / JaHE
        lnP.y2r = 0 ' end 165.85
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = 60 * iNp.He / JaHE
        lnP.x2r = 0 ' end 165,120
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = -27 * iNp.He / JaHE
        lnP.y2r = 0 ' end 150,120
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = 6.5 * iNp.He / JaHE
        lnP.x2r = 0 ' end 150,124
        bgStr = bgStr & myLine(lnP) & vbCrLf
        ' following circle arc to 110,135
        bEz.x2r = 0
        bEz.y2r = 1 * iNp.He / JaHE
        bEz.x3r = 1 * iNp.He / JaHE
        bEz.y3r = 2 * iNp.He / JaHE
        bEz.x4r = 2 * iNp.He / JaHE
        bEz.y4r = 2 * iNp.He / JaHE
        bgStr = bgStr & myBezier(bEz)
        lnP.x2r = 24 * iNp.He / JaHE
        lnP.y2r = 0 ' end 124,136
        bgStr = bgStr & myLine(lnP)
        lnP.y2r = 51.5 * iNp.He / JaHE
        lnP.x2r = 0 ' end 124,171
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = -53 * iNp.He / JaHE
        lnP.y2r = 0 ' end 89,171
        bgStr = bgStr & myLine(lnP)
        ' following circle arc to 80,140
        bEz.x2r = -16.5 * iNp.He / JaHE
        bEz.y2r = 0
        bEz.x3r = -33 * iNp.He / JaHE
        bEz.y3r = -12.5 * iNp.He / JaHE
        bEz.x4r = -33 * iNp.He / JaHE
        bEz.y4r = -25 * iNp.He / JaHE
        bgStr = bgStr & myBezier(bEz)
        lnP.y2r = -35 * iNp.He / JaHE
        lnP.x2r = 0
        bgStr = bgStr & myLine(lnP)
        lnP.x2r = -54 * iNp.He / JaHE
        lnP.y2r = 0
        bgStr = bgStr & myLine(lnP) ' end 32,115
        ' Finished open path and first complete filling
        bgStr = bgStr & " closepath fill "
        If iNp.rot <> 0 Then
            bgStr = bgStr & " grestore "
        End If
        bgStr = bgStr & "0.0 setgray"
        PrintLine(myHdl, bgStr)
        Return True
    End Function

    ''' <summary>
    ''' Builds one curveto from the current point. The three control and end points are the current
    ''' point plus the offsets, converted without flipping y, and the current point then moves to
    ''' the end point. Example: current point 1,1 cm with offsets (1,0), (2,1), (2,2) gives 56.7
    ''' 28.3 85.0 56.7 85.0 85.0 curveto and leaves currentX, currentY at 3,3.
    ''' </summary>
    Function myBezier(ByRef posB As BezModel) As String
        Dim myX1, myY1, impBx1, impBy1, impBx2, impBy2, impBx3, impBy3 As String
        Dim bgStr As String
        'Bezier curve with absolute points back in page.
        If posB.newPath Then
            currentX = posB.X1
            currentY = posB.Y1
        End If
        myX1 = cmTostring(currentX, True)
        myY1 = cmTostring(currentY, True)
        impBx1 = cmTostring(currentX + posB.x2r, True)
        impBy1 = cmTostring(currentY + posB.y2r, True)
        impBx2 = cmTostring(currentX + posB.x3r, True)
        impBy2 = cmTostring(currentY + posB.y3r, True)
        impBx3 = cmTostring(currentX + posB.x4r, True)
        impBy3 = cmTostring(currentY + posB.y4r, True)
        currentX = currentX + posB.x4r ' Next first point given point in file
        currentY = currentY + posB.y4r
        ' A width equal to the last one emitted returns an empty string. So in a run of pieces
        ' with the same lW, such as the 0.0001 set by JANNElogo, only the first piece writes
        ' setlinewidth.
        bgStr = setLineWidth(posB.lW) ' Replace -1; when widths shall be adjusted
        If posB.newPath Then bgStr = bgStr & myX1 & " " & myY1 & " moveto "
        bgStr = bgStr & impBx1 & " " & impBy1 & " " & impBx2 & " " & impBy2 & " " & impBx3 & " " & impBy3
        bgStr = bgStr & " curveto "
        Return bgStr
    End Function

    ''' <summary>
    ''' Same scheme as myBezier for a straight segment: lineto the current point plus x2r, y2r,
    ''' after which that end becomes the current point. Example: current point 3,3 cm with x2r = -1
    ''' gives 56.7 85.0 lineto and moves the current point to 2,3.
    ''' </summary>
    Function myLine(ByRef posL As LineModel) As String
        Dim myX1, myY1, myx2, myy2 As String
        Dim bgStr As String
        If posL.newPath Then
            currentX = posL.X1
            currentY = posL.Y1
        End If
        bgStr = setLineWidth(posL.lW) ' Replace -1; when widths shall be adjusted
        myX1 = cmTostring(currentX, True)
        myY1 = cmTostring(currentY, True)
        myx2 = cmTostring(currentX + posL.x2r, True)
        myy2 = cmTostring(currentY + posL.y2r, True)
        currentX = posL.x2r + currentX
        currentY = posL.y2r + currentY
        If posL.newPath Then bgStr = bgStr & myX1 & " " & myY1 & " moveto "
        bgStr = bgStr & myx2 & " " & myy2 & " lineto "
        Return bgStr
    End Function

    ''' <summary>
    ''' Emits an arc around Xc, Yc from frAn to toAn degrees. It then sets currentX and currentY to
    ''' the arc's end point, so a following myLine or myBezier continues from there; with toAn = 0
    ''' that end is Xc + r, Yc. If a current point already exists in the PostScript path, arc adds a
    ''' straight line from it to the arc's start.
    ''' </summary>
    Function myCircleArc(ByRef ciL As circleModel) As String
        'If after previous path i.e. beziericurve - is used then octagon module can't be used
        '(Needs current point as in this routine)
        Dim bgStr As String
        Dim xC, yC, radie As String
        xC = cmTostring(ciL.Xc, True)
        yC = cmTostring(ciL.Yc, True)
        radie = cmTostring(ciL.r, True)
        currentX = ciL.Xc + ciL.r * Math.Cos(mPiD180 * ciL.toAn)
        currentY = ciL.Yc + ciL.r * Math.Sin(mPiD180 * ciL.toAn)
        bgStr = ""
        ' newPath prefixes newpath, which drops any path still being built before the arc.
        If ciL.newPath Then bgStr = " newpath "
        bgStr = bgStr & setLineWidth(ciL.lW) ' Replace -1; when widths shall be adjusted
        bgStr = bgStr & xC & " " & yC & " " & radie & " "
        bgStr = bgStr & ciL.frAn & " " & ciL.toAn & " arc "
        Return bgStr

    End Function
    ''' <summary>
    ''' Builds the mark from four triangles painted in order, each later one covering part of the
    ''' earlier ones. First comes a black upward triangle of height H with its base at yL, then a
    ''' 0.92 grey one inset 2t at the apex and t at the base. Then a black downward triangle is
    ''' drawn, with a 0.85 grey one inside it using the same inset. Example H = 6, t = 0.2: the
    ''' downward apexes are at yL - 0.3 and yL + 0.1, and the bases at yL + 3.15 and yL + 2.95.
    ''' </summary>
    Function KGBlogoToLineCenter(ByRef xL As Double, ByRef yL As Double, ByRef H As Double, ByRef t As Double, ByRef ihdlLO As Integer) As Integer
        'Starts at top-up
        TrI.x_top = xL + Math.Sqrt(3) * H / 2
        TrI.y_top = yL + H
        TrI.He = H
        TrI.LineW = 0.001
        TrI.fillGrey = 0
        TrI.lineGrey = TrI.fillGrey
        TrI.top_up = True
        myOK = makeTRI(TrI, ihdlLO)
        'Top-up smaller black
        TrI.y_top = yL + H - 2 * t
        TrI.He = H - 3 * t
        TrI.fillGrey = 0.92
        TrI.lineGrey = TrI.fillGrey
        myOK = makeTRI(TrI, ihdlLO)
        'top down dark
        TrI.y_top = yL - t * 1.5
        TrI.He = H / 2 + 9 * t / 4
        TrI.fillGrey = 0
        TrI.lineGrey = TrI.fillGrey
        TrI.top_up = False
        myOK = makeTRI(TrI, ihdlLO)
        'top down light
        TrI.y_top = yL + t / 2
        TrI.He = H / 2 - 3 * t / 4
        TrI.fillGrey = 0.85
        TrI.lineGrey = TrI.fillGrey
        myOK = makeTRI(TrI, ihdlLO)
        Return True
    End Function
    ''' <summary>
    ''' Same layout as KGBlogoToLineCenter with the greys changed. The downward triangle is filled
    ''' white; its lineGrey differs from fillGrey, so makeTRI also strokes it in black with LineW
    ''' 0.2. LineW is then set back to 0.001 for the last triangle.
    ''' </summary>
    Function KGBlogoToLineCenterWhite(ByRef xL As Double, ByRef yL As Double, ByRef H As Double, ByRef t As Double, ByRef ihdlLO As Integer) As Integer
        'Starts at top-up
        TrI.x_top = xL + Math.Sqrt(3) * H / 2
        TrI.y_top = yL + H
        TrI.He = H
        TrI.LineW = 0.001
        TrI.fillGrey = 0
        TrI.lineGrey = TrI.fillGrey
        TrI.top_up = True
        myOK = makeTRI(TrI, ihdlLO)
        'Top-up smaller dark
        TrI.y_top = yL + H - 2 * t
        TrI.He = H - 3 * t
        TrI.fillGrey = 0.85
        TrI.lineGrey = TrI.fillGrey
        myOK = makeTRI(TrI, ihdlLO)
        'top down white
        TrI.y_top = yL - t * 1.5
        TrI.He = H / 2 + 9 * t / 4
        TrI.LineW = 0.2
        TrI.fillGrey = 1
        TrI.lineGrey = 0
        TrI.top_up = False
        myOK = makeTRI(TrI, ihdlLO)
        'top down light
        TrI.y_top = yL + t / 2
        TrI.He = H / 2 - 3 * t / 4
        TrI.LineW = 0.001
        TrI.fillGrey = 0.92
        TrI.lineGrey = TrI.fillGrey
        myOK = makeTRI(TrI, ihdlLO)
        Return True
    End Function
    ''' <summary>
    ''' Variant with the same 2t apex and t base inset, but with the downward triangles placed
    ''' differently. With H = 6 and t = 0.2, the black one runs from apex yL - 0.2 to base yL + 3.1,
    ''' and the 0.85 grey one from yL + 0.2 to yL + 2.9.
    ''' </summary>
    Function KGBlogoToInnerLine(ByRef xL As Double, ByRef yL As Double, ByRef H As Double, ByRef t As Double, ByRef ihdlLO As Integer) As Integer
        'Starts at top-up
        TrI.x_top = xL + Math.Sqrt(3) * H / 2
        TrI.y_top = yL + H
        TrI.He = H
        TrI.LineW = 0.001
        TrI.fillGrey = 0
        TrI.lineGrey = TrI.fillGrey
        TrI.top_up = True
        myOK = makeTRI(TrI, ihdlLO)
        'Top-up smaller dark
        TrI.y_top = yL + H - 2 * t
        TrI.He = H - 3 * t
        TrI.fillGrey = 0.92
        TrI.lineGrey = TrI.fillGrey
        myOK = makeTRI(TrI, ihdlLO)
        'top down black
        TrI.y_top = yL - t
        TrI.He = (H + 3 * t) / 2
        TrI.fillGrey = 0
        TrI.lineGrey = TrI.fillGrey
        TrI.top_up = False
        myOK = makeTRI(TrI, ihdlLO)
        'top down dark
        TrI.y_top = yL + t
        TrI.He = (H - 3 * t) / 2
        TrI.fillGrey = 0.85
        TrI.lineGrey = TrI.fillGrey
        myOK = makeTRI(TrI, ihdlLO)
        Return True
    End Function
    ''' <summary>
    ''' Writes one filled triangle. The apex is at x_top, y_top, and the base is He below it (top_up
    ''' True) or He above it. The base corners sit He / sqrt(3) to either side, which makes the
    ''' triangle equilateral; He = 3 gives sides of 3.464. y is not flipped. When fill and line grey
    ''' match, only a fill is printed. Otherwise a thin fill is followed by a second path stroked in
    ''' lineGrey at LineW.
    ''' </summary>
    Function makeTRI(ByRef inData As TRImodel, ByRef ihdlTRI As Integer) As Integer
        Dim txt, wTxt, fillString, lineString, xString, yString, x1String, y1String, x2String, y3String As String
        Dim jplace As Integer
        ' LineW, fillGrey and lineGrey become text with any comma turned into a dot, so a locale
        ' that writes decimal commas still produces valid PostScript numbers.
        wTxt = inData.LineW
        If Len(wTxt) = 0 Then
            wTxt = 0.5
        End If
        jplace = InStr(wTxt, ",")
        If jplace > 0 Then
            Mid(wTxt, jplace, 1) = "."
        End If
        fillString = inData.fillGrey
        If Len(fillString) = 0 Then
            fillString = 0.9
        End If
        jplace = InStr(fillString, ",")
        If jplace > 0 Then
            Mid(fillString, jplace, 1) = "."
        End If
        lineString = inData.lineGrey
        If Len(lineString) = 0 Then
            lineString = 0.9
        End If
        jplace = InStr(lineString, ",")
        If jplace > 0 Then
            Mid(lineString, jplace, 1) = "."
        End If
        xString = cmTostring(inData.x_top, True)
        yString = cmTostring(inData.y_top, True)
        If inData.top_up Then
            y1String = cmTostring(inData.y_top - inData.He, True)
            y3String = cmTostring(inData.y_top - inData.He, True)
        Else
            y1String = cmTostring(inData.y_top + inData.He, True)
            y3String = cmTostring(inData.y_top + inData.He, True)
        End If
        x2String = cmTostring(inData.x_top + inData.He / Math.Sqrt(3), True)
        x1String = cmTostring(inData.x_top - inData.He / Math.Sqrt(3), True)

        'Obs Y top up
        If (lineString = fillString) Then
            txt = "newpath " & wTxt & " setlinewidth " & lineString & " setgray "
        Else
            txt = "newpath 0.001 setlinewidth " & lineString & " setgray "
        End If
        txt = txt & xString & " " & yString & " moveto "
        txt = txt & x2String & " " & y1String & " lineto "
        txt = txt & x1String & " " & y3String & " lineto "
        ' The fill grey is set just before fill and overrides the line grey set earlier. Black is
        ' restored afterwards.
        txt = txt & "closepath " & fillString & " setgray fill 0.0 setgray"
        PrintLine(myHdl, txt)
        If (lineString <> fillString) Then
            txt = "newpath " & wTxt & " setlinewidth " & lineString & " setgray "
            txt = txt & xString & " " & yString & " moveto "
            txt = txt & x2String & " " & y1String & " lineto "
            txt = txt & x1String & " " & y3String & " lineto "
            txt = txt & "closepath stroke 0.0 setgray"
            PrintLine(myHdl, txt)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes the PostScript that myMakeFonts relies on: line cap and join, a ReEncode procedure
    ''' that copies a base font with a changed Encoding under a new name, and the newcodes array of
    ''' code and glyph-name pairs. It prints to myHdl. It must appear once, before the first font
    ''' command, because every font command calls ReEncode with newcodes.
    ''' </summary>
    Function mkDiacriticPostCode(ByRef iHdl As Integer) As Integer

        bgStr = ""
        bgStr = bgStr & "2 setlinecap 0 setlinejoin " & vbCrLf 'setlinecap (round=1 ends)
        PrintLine(myHdl, bgStr)
        ' ReEncode takes basename, newname and newcodes from the stack. It copies every entry of
        ' the base font except FID, copying the Encoding array instead of sharing it. It then puts
        ' each code and name pair into the copy's Encoding and defines the result as newname.
        bgStr = "/reencdict 12 dict def % copied from cookbook page 211" & vbCrLf
        bgStr = bgStr & "/ReEncode % reencodes a font" & vbCrLf
        bgStr = bgStr & "{reencdict begin /newcodes exch def" & vbCrLf
        bgStr = bgStr & "/newname exch def /basename exch def" & vbCrLf
        bgStr = bgStr & "/basedict basename findfont def" & vbCrLf
        bgStr = bgStr & "/newfont basedict maxlength dict def" & vbCrLf
        PrintLine(myHdl, bgStr)

        bgStr = "basedict" & vbCrLf
        bgStr = bgStr & "{ exch dup /FID ne" & vbCrLf
        bgStr = bgStr & "  { dup /Encoding eq" & vbCrLf
        bgStr = bgStr & "  { exch dup length array copy newfont 3 1 roll put }" & vbCrLf
        bgStr = bgStr & "  { exch newfont 3 1 roll put } ifelse" & vbCrLf
        bgStr = bgStr & " }{ pop pop }ifelse" & vbCrLf
        bgStr = bgStr & "  } forall" & vbCrLf
        PrintLine(myHdl, bgStr)

        bgStr = "newfont /FontName newname put" & vbCrLf
        ' newcodes is a flat list of pairs, so length 2 idiv gives the pair count. The 35 pairs
        ' below make the repeat run 35 times, each time storing one glyph name at one code.
        bgStr = bgStr & "newcodes aload pop newcodes length 2 idiv" & vbCrLf
        bgStr = bgStr & "{ newfont /Encoding get 3 1 roll put } repeat" & vbCrLf
        bgStr = bgStr & "newname newfont definefont pop" & vbCrLf
        bgStr = bgStr & " end  % of reencdict" & vbCrLf
        bgStr = bgStr & "} def" & vbCrLf & vbCrLf
        PrintLine(myHdl, bgStr)
        bgStr = "% PScriptDict begin" & vbCrLf
        ' Codes 128 to 158 and four codes from 247 to 252 get accented letters and card suits. All
        ' other codes keep the base font's encoding.
        bgStr = bgStr & "/newcodes [ % foreign char encodings" & vbCrLf
        bgStr = bgStr & "128 /Adieresis 129 /Aring 130 /Ccedilla 131 /Eacute" & vbCrLf
        bgStr = bgStr & "132 /Ntilde 133 /Odieresis 134 /Udieresis 135 /aacute" & vbCrLf
        bgStr = bgStr & "136 /acircumflex 137 /adieresis 138 /agrave 139 /aring" & vbCrLf
        bgStr = bgStr & "140 /ccedilla 141 /eacute 142 /ecircumflex 143 /edieresis" & vbCrLf
        bgStr = bgStr & "144 /egrave 145 /iacute 146 /icircumflex 147 /idieresis" & vbCrLf
        bgStr = bgStr & "148 /igrave 149 /ntilde 150 /oacute 151 /ocircumflex" & vbCrLf
        bgStr = bgStr & "152 /odieresis 153 /ograve 154 /uacute 155 /ucircumflex" & vbCrLf
        bgStr = bgStr & "156 /udieresis 157 /ugrave 158 /ydieresis" & vbCrLf
        bgStr = bgStr & "247 /club 250 /diamond 251 /heart 252 /spade" & vbCrLf
        bgStr = bgStr & "] def" & vbCrLf
        PrintLine(myHdl, bgStr)
        Return 1
    End Function
    ''' <summary>
    ''' Rewrites text for a PostScript string literal. Each backslash becomes \134, and each listed
    ''' accented letter and three further characters become a three-digit octal escape. Backslashes
    ''' are handled first, so the backslashes that the later escapes insert are not doubled again.
    ''' When the error handler runs, it first sets the result to an empty string.
    ''' </summary>
    Function cvAsciiToPsNotation(ByRef MyInStr As String) As String
        ' This function changes characters to fit the Postscript \276 notation i.e.
        ' backslash first and then octal code no in text string to show e.g \n (newline)
        ' This is all back slashes and others like ä or ö and the octals code
        ' must be in 3 digit notation - i e leading zeros if necessary
        '
        On Error GoTo L0
        Const myRoutineDefault = "cvAsciiToPsNotation="
        Dim wTxt As String
        Dim jplace, kplace, tplace As Integer ' j and k-, t place keep track of where found
        myRoutine = myRoutineDefault

        wTxt = MyInStr
        BugPlace = "001" 'Bug search const
        'Start in first place
        jplace = 2 ' start searching after place of first backslash
        kplace = 1 ' where to start search
        ' kplace moves past each inserted escape, so the new \134 is not searched again. For
        ' example, a\b\c becomes a\134b\134c.
        jplace = InStr(kplace, wTxt, "\")
        While jplace <> 0
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\134" & Mid(wTxt, jplace + 1)
            End If
            kplace = jplace + 1
            jplace = InStr(kplace, wTxt, "\")
        End While
        BugPlace = "002" 'Bug search const
        ' tplace starts non-zero only so that the loop is entered. Each pass replaces at most the
        ' first occurrence of each character, and the loop repeats while any replacement was made.
        ' For example, "ää" needs two passes to become \211\211, and a third pass that finds
        ' nothing ends the loop.
        tplace = 2
        kplace = 1
        While tplace <> 0
            jplace = 0
            tplace = 0
            jplace = InStr(kplace, wTxt, "å")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\213" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "ä")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\211" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "ö")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\230" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "é")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\215" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "è")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\220" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "ü")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\234" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "Å")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\201" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "Ä")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\200" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "Ö")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\205" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "É")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\203" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, "Ü")
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\206" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, Chr(176)) ' (character ° - tegnet) which is lower raised ring. Did not work on ANSI set, had to use \370 PS-code
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\312" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, Chr(146)) ' (character ' - tegnet)
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\302" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If
            jplace = InStr(kplace, wTxt, Chr(148)) ' (character " - tegnet)
            If jplace <> 0 Then
                wTxt = Left(wTxt, jplace - 1) & "\315" & Mid(wTxt, jplace + 1)
                tplace = tplace + jplace
            End If ' (character " - tegnet)
            ' Clearing jplace does not end the loop. Only a pass with no replacements, which
            ' leaves tplace at 0, does.
            jplace = 0 ' break while
        End While
        cvAsciiToPsNotation = wTxt

        myRoutine = "successfully out of cvAsciiToPsNotation"
        Exit Function
' Answers 3, 4 and 5 are Abort, Retry and Ignore. Abort leaves with the empty result, Retry runs
' the failing statement again, and Ignore continues with the next one.
L0:
        cvAsciiToPsNotation = ""
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & BugPlace, myBTN,
                              "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case 3 : Exit Function  ' global cancel
            Case 4 : Resume  ' retry with same parameters
            Case 5 : Resume Next
        End Select
    End Function
    ''' <summary>
    ''' Strokes one segment from x, Y to Xm, Ym, with both y values measured from the top of the
    ''' page. The width defaults to 0.5 points; a given width is turned to text, its delimiter is
    ''' normalised by toPrgP, and it is passed to setLineWidth. Example in portrait: 2,3 to 6,3 cm
    ''' gives 56.7 757.7 moveto 170.1 757.7 lineto.
    ''' </summary>
    Function MyDrawLine(ByRef x As Double, ByRef Y As Double, ByRef Xm As Double, ByRef Ym As Double, ByRef iHdl As Integer, Optional ByRef LWpointX As Object = Nothing) As Integer
        Dim xString, yString, xMString, yMString, widthString As String
        Dim bgStr As String
        xString = cmTostring(x, True)
        yString = cmTostring(Y, False)
        xMString = cmTostring(Xm, True)
        yMString = cmTostring(Ym, False)
        If IsNothing(LWpointX) Then
            widthString = "0.5"
        Else
            widthString = LWpointX.ToString  '
        End If
        bgStr = setLineWidth(toPrgP(widthString)) & " newpath " ' Replace -1; when widths shall be adjusted
        bgStr = bgStr & xString & " " & yString & " moveto "
        bgStr = bgStr & xMString & " " & yMString & " lineto stroke"
        PrintLine(myHdl, bgStr)
        ' DoEvents lets the window process its messages between writes during long drawings.
        System.Windows.Forms.Application.DoEvents()
        Return 1
    End Function

    ''' <summary>
    ''' Only moves the PostScript current point, with y measured from the top. It does not change
    ''' currentX or currentY, which myLine and myBezier use.
    ''' </summary>
    Function MyMoveToPoint(ByRef x As Double, ByRef Y As Double, ByRef iHdl As Integer) As Integer
        Dim xString, yString As String
        Dim bgStr As String
        xString = cmTostring(x, True)
        yString = cmTostring(Y, False)
        System.Windows.Forms.Application.DoEvents()
        bgStr = ""
        bgStr = bgStr & xString & " " & yString & " moveto "
        PrintLine(myHdl, bgStr)
        Return 1

    End Function
    ''' <summary>
    ''' Fills a rectangle whose top-left corner is XRin, YRin (y from the top) and which extends
    ''' XSin to the right and YSin downward. Example in portrait, 2, 3, 4, 1 cm: 56.7 757.7 moveto
    ''' 113.4 0.0 rlineto 0.0 -28.3 rlineto -113.4 0.0 rlineto closepath 0.9 setgray fill. Nothing
    ''' is stroked, so the line width only changes state.
    ''' </summary>
    Function MyFillRectangle(ByRef XRin As Double, ByRef YRin As Double, ByRef XSin As Double, ByRef YSin As Double,
                              ByRef iHdl As Integer, Optional ByRef LWpointX As Object = Nothing, Optional ByRef myFillx As Object = Nothing) As Boolean
        Dim jplace As Integer
        Dim wTxt As String
        Dim YH, xString, yString, XSstring As String
        Dim bgStr, wLw As String ' wlw is linewidth
        If IsNothing(LWpointX) Then
            wLw = "0.5"
        Else
            wLw = LWpointX.ToString  '
        End If
        bgStr = setLineWidth(toPrgP(wLw)) & " newpath " ' Replace -1; when widths shall be adjusted
        ' Fill grey as text: an absent or empty value gives 0.9, and a decimal comma becomes a
        ' dot.
        If IsNothing(myFillx) Then
            wTxt = "0.9"
        Else
            wTxt = myFillx
        End If
        If Len(wTxt) = 0 Then
            wTxt = "0.9"
        End If
        jplace = InStr(wTxt, ",")
        If jplace > 0 Then
            Mid(wTxt, jplace, 1) = "."
        End If
        xString = cmTostring(XRin, True)
        yString = cmTostring(YRin, False)
        XSstring = cmTostring(XSin, True)
        YH = cmTostring(YSin, True)
        bgStr = bgStr & xString & " " & yString & " moveto "
        bgStr = bgStr & XSstring & " 0.0 rlineto "
        ' The minus signs are typed in front of the converted width and height, so XSin and YSin
        ' are expected to be positive.
        bgStr = bgStr & "0.0 -" & YH & " rlineto "
        bgStr = bgStr & "-" & XSstring & " 0.0 rlineto "
        bgStr = bgStr & "closepath " & wTxt & " setgray fill "
        bgStr = bgStr & "0.0 setgray"
        PrintLine(myHdl, bgStr)
        Return True
    End Function

    ''' <summary>
    ''' Formats with a fixed number of decimals, clamped to 1..9, plus one optional digit. The
    ''' pattern is the first decimals + 3 characters of #0.0000000000000 followed by #. So 4
    ''' decimals gives #0.0000#, which turns 0.9 into 0.9000 and 0.12345 into 0.12345. A comma
    ''' decimal separator is replaced by PS_Delim.
    ''' </summary>
    Function MyNumTostring(ByRef adouble As Double, ByRef decimals As Integer) As String
        If decimals > 9 Then decimals = 9
        If decimals < 1 Then decimals = 1
        Dim myUs, xx As String ' used for fract
        myUs = "#0.0000000000000"
        myUs = Left(myUs, decimals + 3) & "#"
        xx = Format(adouble, myUs)
        Dim jplace As Integer
        jplace = InStr(xx, ",")
        If jplace > 0 Then
            Mid(xx, jplace, 1) = PS_Delim '
        End If
        MyNumTostring = xx
    End Function
    ''' <summary>
    ''' Converts millimetres to points rounded to a tenth. myMM * 72 / 2.54 gives tenths of a point,
    ''' which are rounded with Int(0.5 + ...) and then scaled by 0.1. For example, 10 mm gives
    ''' 283.46, then 283, then 28.3. The header's 0.009 mm gives 0.26, then 0, then "0.0".
    ''' </summary>
    Function mmToPS(ByRef myMM As Double) As String
        myRoutine = "mmToPS"
        On Error GoTo L0
        Dim PointNo As Double
        Dim jplace As Integer
        Dim bgStr As String
        'Postscript has points indifferent dimension (72/inch)
        'mm are referenced to inches i.e. 25.4 mm is on inch and then 72 points
        PointNo = 0.1 * Int(0.5 + myMM * PointsInInch / InchInCm)
        bgStr = Format(PointNo, "#0.0#")
        jplace = InStr(bgStr, DecDeLim)
        If jplace > 0 Then
            Mid(bgStr, jplace, 1) = PS_Delim '
        End If
        mmToPS = bgStr
        myRoutine = "successfully out of mmToPS"
        Exit Function
L0:
        mmToPS = ""
        theAns = MsgBox(Err.Description & myErrPr, myBTN,
                              "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case 3 : Exit Function  ' global cancel
            Case 4 : Resume  ' retry with same parameters
            Case 5 : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Strokes a ten-corner arrow outline centred on x, Y (y from the top), XW wide and YH tall.
    ''' The tip is at Y + YH/2, with wings at x plus or minus XW/2 and Y + 0.15 YH; since y is
    ''' measured from the top, the tip is the lower end on the page. The shaft is XW/2 wide. The
    ''' tail ends in a notch at Y - 0.4 YH between two corners at Y - YH/2.
    ''' </summary>
    Function myCompassArrow(ByRef x As Double, ByRef Y As Double,
                            ByRef XW As Double, ByRef YH As Double,
                            ByRef iHdl As Integer, Optional ByRef LWpointX As Object = Nothing) As Integer
        Dim xString, xB1String, xb2string, xc2string As String

        Dim xwPostring, yA1String, yA2String, yH1String, yH2String, yB1String, yC1string As String
        Dim bgStr, wLw As String
        On Error GoTo 0
        If IsNothing(LWpointX) Then
            wLw = "0.5"
        Else
            wLw = LWpointX.ToString  '
        End If
        bgStr = setLineWidth(toPrgP(wLw)) & " newpath " ' Replace -1; when widths shall be adjusted

        xString = cmTostring(x, True)
        xwPostring = cmTostring(x + XW / 2, True)
        xB1String = cmTostring(x + XW / 4, True)
        xb2string = cmTostring(x - XW / 4, True)
        xc2string = cmTostring(x - XW / 2, True)
        yA2String = cmTostring(Y + 10 * YH / 20, False)
        yA1String = cmTostring(Y + 3 * YH / 20, False)
        yB1String = cmTostring(Y + 4 * YH / 20, False)
        yC1string = cmTostring(Y - 6 * YH / 20, False)
        yH1String = cmTostring(Y - 10 * YH / 20, False)
        yH2String = cmTostring(Y - 8 * YH / 20, False)
        System.Windows.Forms.Application.DoEvents()
        bgStr = bgStr & xString & " " & yA2String & " moveto "
        bgStr = bgStr & xwPostring & " " & yA1String & " lineto "
        bgStr = bgStr & xB1String & " " & yB1String & " lineto "
        bgStr = bgStr & xB1String & " " & yC1string & " lineto "
        bgStr = bgStr & xwPostring & " " & yH1String & " lineto "
        bgStr = bgStr & xString & " " & yH2String & " lineto "
        bgStr = bgStr & xc2string & " " & yH1String & " lineto "
        bgStr = bgStr & xb2string & " " & yC1string & " lineto "
        bgStr = bgStr & xb2string & " " & yB1String & " lineto "
        bgStr = bgStr & xc2string & " " & yA1String & " lineto "
        bgStr = bgStr & xString & " " & yA2String & " lineto "
        bgStr = bgStr & "closepath stroke "
        PrintLine(myHdl, bgStr)
        Return 1
    End Function

    ''' <summary>
    ''' Strokes a rectangle from corner x, Y (y from the top). A positive Xm goes right and a
    ''' positive Ym goes down the page; zero or a negative value goes the other way. Xm and Ym are
    ''' ByRef, so a caller's negative variable is positive after the call. Three rlineto sides are
    ''' drawn and closepath adds the fourth.
    ''' </summary>
    Function MyEmptyRectangle(ByRef x As Double, ByRef Y As Double, ByRef Xm As Double, ByRef Ym As Double, ByRef iHdl As Integer, Optional ByRef LWpointX As Object = Nothing) As Integer
        Dim xString, yString, xMString, yMString, widthString As String
        Dim bgStr As String
        Dim bMx, bMY As Boolean
        On Error GoTo 0
        ' Example Xm = -3: bMx becomes True and Xm becomes 3. The horizontal sides are then
        ' written as -85.0 0.0 rlineto and later 85.0 0.0 rlineto.
        If Xm > 0 Then
            bMx = False
        Else
            bMx = True
            Xm = -Xm
        End If
        If Ym > 0 Then
            bMY = False
        Else
            bMY = True
            Ym = -Ym
        End If
        If IsNothing(LWpointX) Then
            widthString = "0.5"
        Else
            widthString = LWpointX.ToString  '
        End If
        bgStr = setLineWidth(toPrgP(widthString)) & " newpath " ' Replace -1; when widths shall be adjusted
        xString = cmTostring(x, True)
        yString = cmTostring(Y, False)
        xMString = cmTostring(Xm, True)
        yMString = cmTostring(Ym, True)
        System.Windows.Forms.Application.DoEvents()
        bgStr = bgStr & xString & " " & yString & " moveto "
        If bMx = True Then
            bgStr = bgStr & "-" & xMString & " 0.0 rlineto "
        Else
            bgStr = bgStr & xMString & " 0.0 rlineto "
        End If
        If bMY = True Then
            bgStr = bgStr & "0.0 " & yMString & " rlineto "
        Else
            bgStr = bgStr & "0.0 -" & yMString & " rlineto "
        End If
        If bMx = True Then
            bgStr = bgStr & xMString & " 0.0 rlineto "
        Else
            bgStr = bgStr & "-" & xMString & " 0.0 rlineto "
        End If
        bgStr = bgStr & "closepath stroke "
        PrintLine(myHdl, bgStr)
        Return 1
    End Function
    ''' <summary>
    ''' Writes mTxt so that it ends at mXX. After the moveto, phrase pushes the string S and
    ''' currentpoint gives S x y. exch gives S y x, and stringwidth pop neg add gives S y x-w. exch
    ''' and moveto then leave S for show at x - w.
    ''' </summary>
    Function myWriteR(ByRef mT As TextModel, Optional ByRef iHdl As Integer = 0) As Integer
        ' mytext.bfromBottom is to be set false if called from relative positioning
        Dim xString, yString, lwString, SizeString, wRot As String
        Dim OldRoutine As String

        OldRoutine = myRoutine
        myRoutine = "mywriteR"

        Dim wTxt As String
        wTxt = mT.mTxt
        xString = cmTostring(mT.mXX, True)
        yString = cmTostring(mT.mYY, mT.bFromBottom)
        lwString = cmTostring(mT.lW, True)
        SizeString = cmTostring(mT.Size, True)
        wRot = Trim(mT.rot) ' Trim since it normally is a number
        bgStr = setLineWidth(toPrgP(lwString)) ' Replace -1; when widths shall be adjusted
        ' The font command is written only when bold, size or type differ from the last text
        ' written. mtOld records the new values here and again at the end.
        If mtOld.bolD = mT.bolD And mtOld.Size = mT.Size And mtOld.Type = mT.Type Then
        Else
            mtOld.bolD = mT.bolD
            mtOld.Size = mT.Size
            mtOld.Type = mT.Type
            bgStr = bgStr & myMakeFonts(mT.Type, SizeString, mT.bolD)
        End If

        bgStr = bgStr & xString & " " & yString & " moveto "

        ' mTxt goes between the parentheses unchanged, so it must already be valid inside a
        ' PostScript string, for example after cvAsciiToPsNotation.
        bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase currentpoint exch phrase stringwidth pop neg add exch moveto show "
        PrintLine(myHdl, bgStr)
        mtOld = mT
        myRoutine = "successfully out of " & myRoutine & "called by " & OldRoutine
        Return True
    End Function


    ''' <summary>
    ''' Single-line text writer. Left-adjusted text is shown rotated by rot around its start point.
    ''' Centred text is shifted by half its width along its reading direction, for 0, 90, 180 and
    ''' 270 only. Example: centred, rot 0, x = 100 points and string width 40, so the string starts
    ''' at 80. The function returns -1.
    ''' </summary>
    Function myWriteOld(ByRef mT As TextModel, Optional ByRef iHdl As Integer = 0)
        Dim wTxt, xString, yString, lwString, SizeString, wRot As String
        'Left(wTxt,jplace) = string from left to the del char
        'Mid(wTxt,jplace) = string from del and the rest
        myRoutine = "mywriteold"
        wTxt = mT.mTxt
        xString = cmTostring(mT.mXX, True)
        yString = cmTostring(mT.mYY, mT.bFromBottom)
        lwString = cmTostring(mT.lW, True)
        SizeString = cmTostring(mT.Size, True)
        wRot = Trim(mT.rot) ' Trim since it normally is a number
        bgStr = setLineWidth(toPrgP(lwString)) ' Replace -1; when widths shall be adjusted
        If mtOld.bolD = mT.bolD And mtOld.Size = mT.Size And mtOld.Type = mT.Type Then
        Else
            mtOld.bolD = mT.bolD
            mtOld.Size = mT.Size
            mtOld.Type = mT.Type
            bgStr = bgStr & myMakeFonts(mT.Type, SizeString, mT.bolD)
        End If

        bgStr = bgStr & xString & " " & yString & " moveto "
        ' For 90, half the width is subtracted from y, so text reading upward is centred on mYY.
        ' For 180 and 270, half the width is added to x or y, matching the reversed reading
        ' direction. Any other angle shows a message, and nothing follows the moveto.
        If mT.center Then
            If wRot = "0" Then
                bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase currentpoint pop phrase stringwidth pop 2 div "
                bgStr = bgStr & "neg add currentpoint exch pop moveto show"
            ElseIf wRot = "180" Then
                bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase currentpoint pop phrase stringwidth pop 2 div "
                bgStr = bgStr & "add currentpoint exch pop moveto gsave " & "180 rotate show grestore"
            ElseIf wRot = "90" Then
                bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase currentpoint exch pop phrase stringwidth pop 2 div "
                bgStr = bgStr & "neg add currentpoint pop exch moveto gsave " & "90 rotate show grestore"
            ElseIf wRot = "270" Then
                bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase currentpoint exch pop phrase stringwidth pop 2 div "
                bgStr = bgStr & "add currentpoint pop exch moveto gsave " & "270 rotate show grestore"
            Else
                MsgBox("error in rotation")
            End If
        Else
            ' gsave and grestore keep the rotation from affecting later drawing.
            bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase gsave " & wRot & " rotate show grestore "
        End If
        PrintLine(myHdl, bgStr)
        mtOld = mT
        Return -1
    End Function
    ''' <summary>
    ''' Like myWriteOld, but strokes the glyph outlines: charpath adds them to the path and stroke
    ''' draws them. lW is converted from cm to points and written directly, so 0.02 cm gives 0.6.
    ''' This bypasses setLineWidth's record of the last width.
    ''' </summary>
    Function myWriteOutline(ByRef mT As TextModel, Optional ByRef iHdl As Integer = 0)

        ' lw = linewidth of text

        Dim wTxt, xString, yString, lwString, SizeString, wRot As String
        Dim wLineW As String ' For linewidth and params to Postscript
        Dim OldRoutine As String

        OldRoutine = myRoutine
        myRoutine = "mywriteoutline"

        'Left(wTxt,jplace) = String from left to the del char
        ' Mid(wTxt,jplace) = String from del and the rest
        On Error GoTo 0
        wTxt = mT.mTxt
        xString = cmTostring(mT.mXX, True)
        yString = cmTostring(mT.mYY, mT.bFromBottom)
        lwString = cmTostring(mT.lW, True)
        SizeString = cmTostring(mT.Size, True)
        wRot = Trim(mT.rot) ' Trim since it normally is a number
        wLineW = lwString & " setlinewidth "
        bgStr = ""
        If mtOld.bolD = mT.bolD And mtOld.Size = mT.Size And mtOld.Type = mT.Type Then
        Else
            mtOld.bolD = mT.bolD
            mtOld.Size = mT.Size
            mtOld.Type = mT.Type
            bgStr = bgStr & myMakeFonts(mT.Type, SizeString, mT.bolD)
        End If
        ' newpath comes first, so only the outline is stroked and it is not joined to a path left
        ' open by earlier drawing.
        bgStr = bgStr & "newpath " & xString & " " & yString & " moveto "
        If mT.center Then
            If wRot = "0" Then
                bgStr = bgStr & "/phrase {(" & wTxt & ")} def currentpoint pop phrase stringwidth pop 2 div "
                bgStr = bgStr & "neg add currentpoint exch pop moveto phrase true charpath " & wLineW & " stroke"
            ElseIf wRot = "180" Then
                bgStr = bgStr & "/phrase {(" & wTxt & ")} def currentpoint pop phrase stringwidth pop 2 div "
                bgStr = bgStr & "add currentpoint exch pop moveto gsave " & "180 rotate phrase true charpath " & wLineW & " stroke grestore"
            ElseIf wRot = "90" Then
                bgStr = bgStr & "/phrase {(" & wTxt & ")} def currentpoint exch pop phrase stringwidth pop 2 div "
                bgStr = bgStr & "neg add currentpoint pop exch moveto gsave " & "90 rotate phrase true charpath " & wLineW & " stroke grestore"
            ElseIf wRot = "270" Then
                bgStr = bgStr & "/phrase {(" & wTxt & ")} def currentpoint exch pop phrase stringwidth pop 2 div "
                bgStr = bgStr & "add currentpoint pop exch moveto gsave " & "270 rotate phrase true charpath " & wLineW & " stroke grestore"
            Else
                MsgBox("error in rotation")
            End If
        Else
            bgStr = bgStr & "/phrase {(" & wTxt & ")} def gsave " & wRot & " rotate phrase true charpath " & wLineW & " stroke grestore "
        End If
        PrintLine(myHdl, bgStr)
        mtOld = mT
        myRoutine = "successfully out of " & myRoutine & "called by " & OldRoutine
    End Function
    ''' <summary>
    ''' Multi-line text writer. mTxt is split at CR LF, and each line gets its own moveto and show.
    ''' All lines go out in one PrintLine at the end, and the function returns -1.
    ''' </summary>
    Function myWrite(ByRef mT As TextModel, ByRef bDebugMW As Boolean) As Integer
        Dim xString, yString, lwString, SizeString, wRot, wTxt As String
        Dim OldRoutine As String
        Dim i As Integer
        Dim aString() As String

        OldRoutine = myRoutine

        myRoutine = "myWrite " & OldRoutine

        'Left(wTxt,jplace) = string from left to the del char
        'Mid(wTxt,jplace) = string from del and the rest
        aString = Split(mT.mTxt, vbCrLf)
        xString = cmTostring(mT.mXX, True)
        lwString = cmTostring(mT.lW, True)
        SizeString = cmTostring(mT.Size, True)
        wRot = Trim(mT.rot) ' Trim since it normally is a number
        bgStr = setLineWidth(toPrgP(lwString)) ' Replace -1; when widths shall be adjusted
        If mtOld.bolD = mT.bolD And mtOld.Size = mT.Size And mtOld.Type = mT.Type Then
        Else
            mtOld.bolD = mT.bolD
            mtOld.Size = mT.Size
            mtOld.Type = mT.Type
            bgStr = bgStr & myMakeFonts(mT.Type, SizeString, mT.bolD)
            If bDebugMW Then Debug.Print(myMakeFonts(mT.Type, SizeString, mT.bolD))
            If bDebugMW Then Debug.Print("should return")
        End If
        For i = LBound(aString) To UBound(aString)
            ' Line i is placed at mYY + i * Size cm, so the lines step by the font size. For
            ' example, mYY 5 and Size 0.4 put three lines at 5.0, 5.4 and 5.8 cm, which go down
            ' the page when bFromBottom is False.
            yString = cmTostring((mT.mYY + i * mT.Size), mT.bFromBottom)
            bgStr = bgStr & xString & " " & yString & " moveto "
            ' iEqualLength pads or cuts each space-separated word to exactly that many characters
            ' and joins the words with no gap. For example, n = 5 turns "ab cdefgh" into "ab
            ' cdefg". Two spaces in a row produce an empty word and therefore a blank
            ' five-character field.
            If mT.iEqualLength > 0 Then
                Dim j As Integer
                Dim wTust() As String
                wTust = Split(aString(i), " ")
                For j = LBound(wTust) To UBound(wTust)
                    wTust(j) = Trim(wTust(j))
                    wTust(j) = Left(wTust(j) & Space(mT.iEqualLength), mT.iEqualLength)
                Next
                aString(i) = Join(wTust, "")
            End If
            ' iExpand replaces each single space with that many spaces and runs after
            ' iEqualLength. For example, n = 3 turns "a b" into "a   b".
            If mT.iExpand > 0 Then
                Dim wTust() As String
                wTust = Split(aString(i), " ")
                aString(i) = Join(wTust, Space(mT.iExpand))
            End If
            wTxt = aString(i)
            If mT.center Then
                If wRot = "0" Then
                    bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase currentpoint pop phrase stringwidth pop 2 div "
                    bgStr = bgStr & "neg add currentpoint exch pop moveto show"
                ElseIf wRot = "180" Then
                    bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase currentpoint pop phrase stringwidth pop 2 div "
                    bgStr = bgStr & "add currentpoint exch pop moveto gsave " & "180 rotate show grestore"
                ElseIf wRot = "90" Then
                    bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase currentpoint exch pop phrase stringwidth pop 2 div "
                    bgStr = bgStr & "neg add currentpoint pop exch moveto gsave " & "90 rotate show grestore"
                ElseIf wRot = "270" Then
                    bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase currentpoint exch pop phrase stringwidth pop 2 div "
                    bgStr = bgStr & "add currentpoint pop exch moveto gsave " & "270 rotate show grestore"
                Else
                    MsgBox("error in rotation")
                End If
            Else
                bgStr = bgStr & "/phrase {(" & wTxt & ")} def phrase gsave " & wRot & " rotate show grestore "
            End If
        Next
        mtOld = mT
        PrintLine(myHdl, bgStr)
        myWrite = -1
    End Function

    ''' <summary>
    ''' Writes a finished string to the given handle unchanged, for PostScript built elsewhere.
    ''' </summary>
    Function MyPrintOut(ByRef dumpit As String, ByRef iHdl As Integer) As Integer
        On Error GoTo 0
        PrintLine(iHdl, dumpit)
        MyPrintOut = 1
        myRoutine = "successfully out of myprintout"
        Exit Function
    End Function

    ''' <summary>
    ''' Central unit conversion from centimetres to PostScript points, rounded to a tenth. With myX
    ''' True the value is converted as it is. With False it is first subtracted from the page height
    ''' in cm, so y is measured from the top. For example, 1 cm gives 283.46 tenths, then
    ''' Fix(283.96) = 283, then "28.3". In portrait, y = 3 from the top gives 26.73 cm, then
    ''' "757.7". Fix truncates toward zero, so the +0.5 rounds to the nearest tenth only for values
    ''' that are not negative.
    ''' </summary>
    Function cmTostring(ByRef myCM As Double, ByRef myX As Boolean) As String
        ' This is a very important function
        Dim myPoTmp As Double
        ' Landscape subtracts from A4WidthPortrait, the short side, which is the landscape page
        ' height.
        If bPortrait Then
            myPoTmp = IIf(myX, myCM, A4HightPortrait - myCM)
        Else
            myPoTmp = IIf(myX, myCM, A4WidthPortrait - myCM)
        End If
        myPoTmp = 0.1 * Fix(0.5 + myPoTmp * (PointsInInch * 10) / InchInCm)

        Dim myTmp As String
        myTmp = Format(myPoTmp, "#0.0#")
        Dim jplace As Integer
        ' Format follows the current culture, so a decimal comma is turned into the dot that
        ' PostScript needs.
        jplace = InStr(myTmp, ",")
        If jplace > 0 Then
            Mid(myTmp, jplace, 1) = "." 'PS_Delim is better. Changed after decision 20110519
        End If
        cmTostring = myTmp
    End Function
    ''' <summary>
    ''' Ends the document with the DSC trailer, the page count from mypageN and %%EOF. With myDirPri
    ''' it adds printer job language lines that clear the panel message and end the job, each
    ''' preceded by the ESC %-12345X exit sequence. A final Ctrl-D (Chr 4) marks the end of the job
    ''' for PostScript devices. The function returns 1, or 0 if the error handler runs.
    ''' </summary>
    Function myFooter(ByRef iHdl As Integer, ByVal bdbg As Boolean) As Integer
        Dim wfooter As String
        Dim bDE As Boolean
        bDE = bdbg
        myRoutine = "myFooter"
        On Error GoTo L0
        wfooter = "%%PageTrailer" & vbCrLf
        wfooter = wfooter & "%%Trailer" & vbCrLf
        wfooter = wfooter & "%%Pages: " & mypageN & vbCrLf
        wfooter = wfooter & "%%EOF"

        If myDirPri = True Then
            wfooter = wfooter & vbCrLf & Chr(27) & "%-12345X@PJL RDYMSG DISPLAY=""""" & vbCrLf
            wfooter = wfooter & Chr(27) & "%-12345X@PJL EOJ " & vbCrLf
            wfooter = wfooter & Chr(27) & "%-12345X"
        End If
        wfooter = wfooter & vbCrLf & Chr(4)
        PrintLine(iHdl, wfooter)
        If bDE Then
            ' With bdbg set, a msg call prints after the trailer, using the /msg procedure that
            ' myHeader defines.
            PrintLine(iHdl, "(After made footer) msg ")
        End If
        myFooter = 1
        myRoutine = "successfully out of myfooter"
        Exit Function
L0:
        myFooter = 0
        theAns = MsgBox(Err.Description & myErrPr, myBTN,
                              "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case 3 : Exit Function  ' global cancel
            Case 4 : Resume  ' retry with same parameters
            Case 5 : Resume Next
        End Select
    End Function
    ''' <summary>
    ''' Writes the optional printer job lines, the file header, page setup and the font
    ''' re-encoding code. Call it once before any drawing.
    ''' </summary>
    Function myHeader(ByRef iHdl As Integer, ByVal bdbg As Boolean, Optional ByRef txt_csvX As String = "") As Integer
        Dim wFT As String
        Dim wTxt As String ' While cvs
        Dim aTXT() As String
        Dim bFromCalledProgram As Boolean
        Dim bDE As Boolean
        bDE = bdbg
        'tbt list 0 = data in file
        myRoutine = "myHeader"
        On Error GoTo L0

        ' A non-empty txt_csvX selects the fixed title, creator and date lines and sets aTXT to
        ' placeholder texts. Only an empty txt_csvX reaches the comma split below, which then
        ' works on the built-in fallback list.
        bFromCalledProgram = IIf(txt_csvX = "", False, True)

        If bFromCalledProgram = False Then
            ' The split fills aTXT from index 1. The fallback list gives aTXT(1) = "No data given
            ' 1" and aTXT(2) to aTXT(4) with a leading space, because fields are not trimmed.
            ' UBound ends at 4.
            ReDim Preserve aTXT(1)
            wTxt = txt_csvX
            If Len(wTxt) < 10 Then
                wTxt = "No data given 1, No data given 2, No data given 3, No data given 4"
            End If

            Dim jPlace As Integer ' used to find text in txt - first part
            Const aDel = "," ' used as delimiter if cvs text
            jPlace = InStr(wTxt, aDel)

            While jPlace > 0
                aTXT(UBound(aTXT)) = Left(wTxt, jPlace - 1)
                ReDim Preserve aTXT(1 + UBound(aTXT))
                wTxt = Mid(wTxt, jPlace + 1)
                jPlace = InStr(wTxt, aDel)
            End While

            aTXT(UBound(aTXT)) = wTxt
        Else
            ReDim aTXT(4)
            aTXT(1) = " No data given by starting program"
            aTXT(2) = " No data given by starting program"
            aTXT(3) = " No data given by starting program"
            aTXT(4) = " No data given by starting program"
        End If
        wFT = ""
        ' The printer job starts before the PostScript, so the job holds the whole document.
        If myDirPri = True Then
            wFT = wFT & Chr(27) & "%-12345X@PJL JOB" & vbCrLf
            wFT = wFT & "@PJL SET RESOLUTION = 1200" & vbCrLf
            wFT = wFT & "@PJL RDYMSG DISPLAY = ""Selsatra G Welbenix is printing!!!""" & vbCrLf
            wFT = wFT & "@PJL ENTER LANGUAGE = Postscript" & vbCrLf
        End If
        wFT = wFT & "%!PS-Adobe-3.0" & vbCrLf

        If bFromCalledProgram Then
            wFT = wFT & "%%Title: Guidecard document" & vbCrLf
            wFT = wFT & "%%Creator: SPECIAL DRAWING PROGRAM" & vbCrLf
            wFT = wFT & "%%CreationDate: 10/26/99 22:17:49" & vbCrLf
        Else
            wFT = wFT & "%%Title: " & aTXT(1) & vbCrLf
            wFT = wFT & "%%Creator: " & aTXT(2) & vbCrLf
            wFT = wFT & "%%CreationDate: " & aTXT(3) & vbCrLf
        End If
        ' (atend) defers the page count to the %%Pages line that myFooter writes.
        wFT = wFT & "%%Pages: (atend)" & vbCrLf
        If bPortrait Then
            wFT = wFT & "%%BoundingBox: 0 0 " & pWidthPortrait & " " & pHightPortrait & vbCrLf
        Else
            wFT = wFT & "%%BoundingBox: 0 0 " & pWidthLandscape & " " & pHightlandscape & vbCrLf
        End If

        If bHasJPG Then
            wFT = wFT & "%%DocumentData: Clean7Bit " & vbCrLf
            wFT = wFT & "%%LanguageLevel: 2 " & vbCrLf
        End If
        If bPortrait Then
            wFT = wFT & "%%Orientation: Portrait" & vbCrLf
        Else
            wFT = wFT & "%%Orientation: Landscape" & vbCrLf
        End If
        wFT = wFT & "%%DocumentNeededRecources:" & vbCrLf
        wFT = wFT & "%%+ font Times-Roman" & vbCrLf
        wFT = wFT & "%%+ font Times-Bold" & vbCrLf
        wFT = wFT & "%%+ font Helvetica" & vbCrLf
        wFT = wFT & "%%+ font Helvetica-Bold" & vbCrLf
        wFT = wFT & "%%+ font Symbol" & vbCrLf
        wFT = wFT & "%%+ font Symbol-Bold" & vbCrLf
        wFT = wFT & "%%+ font Courier-Bold" & vbCrLf
        If bHasJPG Then
            wFT = wFT & "%%EndComments " & vbCrLf
            wFT = wFT & "%%BeginProlog " & vbCrLf
            wFT = wFT & "%%EndProlog " & vbCrLf
        End If
        ' setpagedevice requests the page size in points: Orientation 0 for portrait, and
        ' Orientation 1 with the sizes swapped for landscape.
        If bPortrait Then
            wFT = wFT & "<</PageSize [" & pWidthPortrait & " " & pHightPortrait & "] /Orientation 0>>setpagedevice" & vbCrLf
        Else
            wFT = wFT & "<</PageSize [" & pWidthLandscape & " " & pHightlandscape & "] /Orientation 1>>setpagedevice" & vbCrLf
        End If
        PrintLine(myHdl, wFT)
        If Len(myPrgInfo) > 0 Then
            PrintLine(myHdl, myPrgInfo)
        End If
        wFT = "% PostScript code by veltazo " & vbCrLf
        ' The fourth field becomes a comment line only in the split case. If there are fewer than
        ' four fields, the fixed text is used instead.
        If bFromCalledProgram Or UBound(aTXT) < 4 Then
            wFT = wFT & "% For bridge guidecards & optread" & vbCrLf
        Else
            wFT = wFT & "% " & aTXT(4) & vbCrLf
        End If
        wFT = wFT & "2 setlinecap 0 setlinejoin "
        wFT = wFT & "0 setgray " & vbCrLf
        PrintLine(myHdl, wFT)

        ' /msg prints its argument and a newline to the interpreter's output and flushes. The
        ' debug lines in header and footer use it.
        PrintLine(myHdl, "/msg { print (\n) print flush } bind def ")

        ' mmToPS(0.009) rounds to "0.0", so the starting width is zero, the thinnest line the
        ' device can draw.
        PrintLine(myHdl, mmToPS(0.009) & " setlinewidth ")
        PrintLine(myHdl, "0.0 0.0 0.0 setrgbcolor ")

        If bDE Then PrintLine(myHdl, "(Before diacritic redefinition) msg ")
        ' Written after the page setup and before any text, because myMakeFonts calls the ReEncode
        ' procedure and newcodes array defined here.
        myOK = mkDiacriticPostCode(iHdl)
        If bDE Then PrintLine(myHdl, "(After diacritic redefinition) msg ")
        myHeader = 1
        myRoutine = "successfully out of myheader"
        Exit Function
L0:
        myHeader = 0
        theAns = MsgBox(Err.Description & myErrPr, myBTN,
                              "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case 3 : Exit Function  ' global cancel
            Case 4 : Resume  ' retry with same parameters
            Case 5 : Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Strokes a mark of type mty, 1 to 10, centred on Xc, Yc. The centre is converted straight to
    ''' points (times 72 / 2.54, rounded to 0.01) without flipping, so Yc is measured from the page
    ''' bottom. All sizes come from radie: tmpD is radie in points and tmpX is half of that, so mark
    ''' 1 is a circle of diameter radie. For example, sizF = 0.5 cm gives tdx 7.09 and rdx2l 14.17.
    ''' Types 9 and 10 use 0.7 times sizF.
    ''' </summary>
    Function MyDrawMark(ByRef Xc As Double, ByRef Yc As Double, ByRef mty As Integer, ByRef sizF As Double) As Integer
        Dim k, ikolim As Integer '
        Dim radie, gradfak, SQ, DEG As Double
        Dim x0, y0, tmpX, tmpD, tmpSq, tmpSt, tmpCi, tmpDy, tmpDx, tmpSL As Double
        Dim xP(16), yP(16) As Double '
        Dim xS(16), yS(16) As String '
        Dim txo, tyo, tdx, rdx2l, rSqr, rStp, rCir, rdy2Sqr, rdx2Sqr, rSL As String
        Dim sLW, bgStr As String

        ' Type 9 is a five-point star with outer corners every 72 degrees starting at 18 (k = 1,
        ' 3, ..., 11, where k = 11 repeats k = 1) and inner corners between them. Type 10 is a
        ' seven-point star with corners every 360/7 degrees, where k = 15 repeats k = 1.
        If mty = 9 Then
            SQ = 18
            DEG = 18 ' Original
            ikolim = 11
            radie = 0.7 * sizF
        ElseIf mty = 10 Then
            SQ = 360 / 28
            DEG = 360 / 28
            ikolim = 15
            radie = 0.7 * sizF
        Else
            radie = sizF
        End If
        ' Inner radius of the star: radie / (4 cos² DEG - 1). For DEG = 18 degrees this is radie /
        ' 2.618 = 0.382 radie. For DEG = 360/28 degrees it is radie / 2.802 = 0.357 radie.
        gradfak = radie / (-1 + 4 * Math.Pow(Math.Cos(DEG * mPiD180), 2))
        x0 = 0.01 * Fix(0.5 + Xc * 7200 / InchInCm)
        y0 = 0.01 * Fix(0.5 + Yc * 7200 / InchInCm)
        tmpX = 0.01 * Fix(0.5 + radie * 3600 / InchInCm) ' radius
        tmpD = 0.01 * Fix(0.5 + radie * 7200 / InchInCm) ' diameter
        ' In points, tmpSq is half of radie times sqrt(2) and tmpSt is radie / sqrt(3). tmpCi is
        ' half of radie times sqrt(3), tmpDy is radie / (2 sqrt(3)), tmpDx is radie / 6 and tmpSL
        ' is radie / 3. These are the offsets and edge lengths for the diamond, the triangles and
        ' the six-point star.
        tmpSq = 0.01 * Fix(0.5 + radie * 3600 * Math.Sqrt(2) / InchInCm) ' diagonal
        tmpSt = 0.01 * Fix(0.5 + radie * 7200 / (Math.Sqrt(3) * InchInCm))
        tmpCi = 0.01 * Fix(0.5 + radie * 3600 * Math.Sqrt(3) / InchInCm)
        tmpDy = 0.01 * Fix(0.5 + radie * 3600 / (Math.Sqrt(3) * InchInCm))
        tmpDx = 0.01 * Fix(0.5 + radie * 1200 / InchInCm)
        tmpSL = 0.01 * Fix(0.5 + radie * 2400 / InchInCm)
        xP(0) = 0
        yP(0) = 0
        For k = 1 To ikolim Step 2 ' step 2 since every second is out
            xP(k) = radie * Math.Cos((SQ + 2 * (k - 1) * DEG) * mPiD180)
            yP(k) = radie * Math.Sin((SQ + 2 * (k - 1) * DEG) * mPiD180)
        Next
        For k = 2 To ikolim - 1 Step 2 ' step 2 since every second is out
            xP(k) = gradfak * Math.Cos((SQ + 2 * (k - 1) * DEG) * mPiD180)
            yP(k) = gradfak * Math.Sin((SQ + 2 * (k - 1) * DEG) * mPiD180)
        Next
        ' The loop runs downward so that xP(k - 1) is still an absolute corner when xP(k) is
        ' turned into the step from it. Because xP(0) = 0, step 1 becomes the offset from the
        ' centre to the first outer corner. Steps are in points, rounded to 0.01.
        For k = ikolim To 1 Step -1
            xP(k) = 0.01 * Int(0.5 + (xP(k) - xP(k - 1)) * 7200 / InchInCm) 'interval is every second
            yP(k) = 0.01 * Int(0.5 + (yP(k) - yP(k - 1)) * 7200 / InchInCm)
            xS(k) = MyNumTostring(xP(k), 2)
            yS(k) = MyNumTostring(yP(k), 2)
        Next
        txo = MyNumTostring(x0, 2)
        tyo = MyNumTostring(y0, 2)
        tdx = MyNumTostring(tmpX, 2)
        rdx2l = MyNumTostring(tmpD, 2)
        rSqr = MyNumTostring(tmpSq, 2)
        rStp = MyNumTostring(tmpSt, 2)
        rCir = MyNumTostring(tmpCi, 2)
        rdy2Sqr = MyNumTostring(tmpDy, 2)
        rdx2Sqr = MyNumTostring(tmpDx, 2)
        rSL = MyNumTostring(tmpSL, 2)
        Dim sLineW As Double
        sLW = "0.5"
        sLineW = toPrgP(sLW)
        bgStr = setLineWidth(sLineW)
        If mty = 1 Then
            bgStr = bgStr & "newpath "
            bgStr = bgStr & txo & " " & tyo & " " & tdx & " 0 360 arc closepath stroke"
            PrintLine(myHdl, bgStr)
        ElseIf mty = 2 Then
            bgStr = bgStr & "newpath "
            bgStr = bgStr & txo & " " & tyo & " moveto "
            bgStr = bgStr & tdx & " " & tdx & " rmoveto "
            bgStr = bgStr & "-" & rdx2l & " 0 rlineto "
            bgStr = bgStr & "0 -" & rdx2l & " rlineto "
            bgStr = bgStr & rdx2l & " 0 rlineto "
            bgStr = bgStr & "0 " & rdx2l & " rlineto closepath stroke"
            PrintLine(myHdl, bgStr)
        ElseIf mty = 3 Then

            ' Diamond: start at the top corner, tmpSq above the centre, and step diagonally by
            ' tmpSq on each side.
            bgStr = bgStr & "newpath "
            bgStr = bgStr & txo & " " & tyo & " moveto "
            bgStr = bgStr & "0 " & rSqr & " rmoveto "
            bgStr = bgStr & "-" & rSqr & " -" & rSqr & " rlineto "
            bgStr = bgStr & rSqr & " -" & rSqr & " rlineto "
            bgStr = bgStr & rSqr & " " & rSqr & " rlineto "
            bgStr = bgStr & "-" & rSqr & " " & rSqr & " rlineto closepath stroke "
            PrintLine(myHdl, bgStr)
        ElseIf mty = 4 Then
            ' Type 4 is an X made of the two diagonals of a square of side tmpD. Type 5 is a plus
            ' whose arms reach tmpSq each way from the centre.
            bgStr = txo & " " & tyo & " moveto "
            bgStr = bgStr & " -" & tdx & " -" & tdx & " rmoveto "
            bgStr = bgStr & rdx2l & " " & rdx2l & " rlineto stroke "
            bgStr = bgStr & txo & " " & tyo & " moveto "
            bgStr = bgStr & " -" & tdx & " " & tdx & " rmoveto "
            bgStr = bgStr & rdx2l & " -" & rdx2l & " rlineto stroke "
            PrintLine(myHdl, bgStr)
        ElseIf mty = 5 Then
            bgStr = txo & " " & tyo & " moveto "
            bgStr = bgStr & "0 -" & rSqr & " rmoveto "
            bgStr = bgStr & "0 " & rSqr & " rlineto "
            bgStr = bgStr & "0 " & rSqr & " rlineto stroke "
            bgStr = bgStr & txo & " " & tyo & " moveto "
            bgStr = bgStr & "-" & rSqr & " 0 rmoveto "
            bgStr = bgStr & rSqr & " 0 rlineto "
            bgStr = bgStr & rSqr & " 0 rlineto stroke "
            PrintLine(myHdl, bgStr)
        ElseIf mty = 6 Then
            ' Types 6 (pointing down) and 7 (pointing up) are equilateral triangles of side tmpD.
            ' Their apex is tmpSt from the centre, which is the circumradius, so the centre is the
            ' centroid.
            bgStr = bgStr & "newpath "
            bgStr = bgStr & txo & " " & tyo & " moveto "
            bgStr = bgStr & "0 -" & rStp & " rmoveto "
            bgStr = bgStr & "-" & tdx & " " & rCir & " rlineto "
            bgStr = bgStr & rdx2l & " 0 rlineto "
            bgStr = bgStr & "-" & tdx & " -" & rCir & " rlineto closepath stroke"
            PrintLine(myHdl, bgStr)

        ElseIf mty = 7 Then
            bgStr = bgStr & "newpath "
            bgStr = bgStr & txo & " " & tyo & " moveto "
            bgStr = bgStr & "0 " & rStp & " rmoveto "
            bgStr = bgStr & "-" & tdx & " -" & rCir & " rlineto "
            bgStr = bgStr & rdx2l & " 0 rlineto "
            bgStr = bgStr & "-" & tdx & " " & rCir & " rlineto closepath stroke"
            PrintLine(myHdl, bgStr)
        ElseIf mty = 8 Then
            bgStr = bgStr & "newpath "
            bgStr = bgStr & txo & " " & tyo & " moveto "
            ' currentpoint leaves the start corner on the operand stack. The final lineto uses it
            ' to return there after eleven relative steps, made of 60-degree and horizontal edges,
            ' that outline a six-point star.
            bgStr = bgStr & "0 " & rStp & " rmoveto currentpoint "
            bgStr = bgStr & "-" & rdx2Sqr & " -" & rdy2Sqr & " rlineto "
            bgStr = bgStr & "-" & rSL & " 0 rlineto "  '10
            bgStr = bgStr & rdx2Sqr & " -" & rdy2Sqr & " rlineto "
            bgStr = bgStr & "-" & rdx2Sqr & " -" & rdy2Sqr & " rlineto "
            bgStr = bgStr & rSL & " 0 rlineto "
            bgStr = bgStr & rdx2Sqr & " -" & rdy2Sqr & " rlineto "
            bgStr = bgStr & rdx2Sqr & " " & rdy2Sqr & " rlineto "
            bgStr = bgStr & rSL & " 0 rlineto "   '20
            bgStr = bgStr & "-" & rdx2Sqr & " " & rdy2Sqr & " rlineto "
            bgStr = bgStr & rdx2Sqr & " " & rdy2Sqr & " rlineto "
            bgStr = bgStr & "-" & rSL & " 0 rlineto "
            bgStr = bgStr & "lineto closepath stroke "
            PrintLine(myHdl, bgStr)
        ElseIf mty = 9 Or mty = 10 Then
            bgStr = bgStr & "newpath "
            bgStr = bgStr & txo & " " & tyo & " moveto "
            ' Types 9 and 10 use the same stack trick: currentpoint saves the first outer corner,
            ' and the closing lineto returns to it after steps 2 to ikolim - 1.
            bgStr = bgStr & xS(1) & " " & yS(1) & " rmoveto currentpoint "
            For k = 2 To ikolim - 1
                bgStr = bgStr & xS(k) & " " & yS(k) & " rlineto "
            Next
            bgStr = bgStr & "lineto  closepath stroke "
            PrintLine(myHdl, bgStr)
        Else
            MsgBox("Only ten marks are yet implemented", MsgBoxStyle.Information, "VELTAZO informs of limitations")
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Returns "w setlinewidth " only when the width text differs from the last one this function
    ''' returned, and an empty string otherwise. The last value lives in the Static AmLineW and is
    ''' shared by every caller. It does not see widths written directly by makeTRI or
    ''' myWriteOutline, or state restored by grestore. WI is used as points without conversion: 0.5
    ''' twice in a row gives "0.5 setlinewidth " and then "".
    ''' </summary>
    Function setLineWidth(ByRef WI As Double) As String
        Static AmLineW As String
        Static aWig As String
        Dim bgStr As String

        Dim jplace As Integer
        aWig = WI ' convert to string
        If Len(aWig) = 0 Then
            aWig = 0.5
        End If
        jplace = InStr(aWig, ",")
        If jplace > 0 Then
            Mid(aWig, jplace, 1) = PS_Delim '
        End If
        If AmLineW <> aWig Then
            bgStr = aWig & " setlinewidth "
            AmLineW = aWig
        Else
            bgStr = ""
        End If
        setLineWidth = bgStr
    End Function
    ''' <summary>
    ''' Replaces the first wroDelim in the text with DecDeLim and returns the result. Callers pass
    ''' it to setLineWidth, whose Double parameter converts the text using the current culture.
    ''' </summary>
    Public Function toPrgP(ByRef inS As String) As String 'toPrgP
        Dim jplace As Integer
        Dim wTxt As String
        wTxt = inS

        jplace = InStr(wTxt, wroDelim)
        If jplace > 0 Then
            Mid(wTxt, jplace) = DecDeLim
        End If
        toPrgP = wTxt

    End Function

    ''' <summary>
    ''' Returns PostScript that re-encodes one of four base fonts under a name such as KGBbold_1 and
    ''' sets it at sSize points. Type 1 is Times, 2 Helvetica, 3 Symbol and 4 Courier; type 3 uses
    ''' plain Symbol even when bold. The ReEncode runs again on every call, and callers limit the
    ''' calls through mtOld. Any other type returns an error text, which callers append to the
    ''' output.
    ''' </summary>
    Function myMakeFonts(ByRef iType As Integer, ByRef sSize As String, ByRef bBold As Boolean) As String
        Dim wTxt As String = ""
        ' actually calls should not include myMakeFont but myScaleFont
        If bBold Then
            If iType = 1 Then
                wTxt = wTxt & "/Times-Bold /KGBbold_1 newcodes ReEncode /KGBbold_1 findfont " & sSize & " scalefont setfont" & vbCrLf
            ElseIf iType = 2 Then
                wTxt = wTxt & "/Helvetica-Bold /KGBbold_2 newcodes ReEncode /KGBbold_2 findfont " & sSize & " scalefont setfont" & vbCrLf
            ElseIf iType = 3 Then
                wTxt = wTxt & "/Symbol /KGBbold_3 newcodes ReEncode /KGBbold_3 findfont " & sSize & " scalefont setfont" & vbCrLf
            ElseIf iType = 4 Then
                wTxt = wTxt & "/Courier-Bold /KGBbold_4 newcodes ReEncode /KGBbold_4 findfont " & sSize & " scalefont setfont" & vbCrLf
            End If
        Else
            If iType = 1 Then
                wTxt = wTxt & "/Times-Roman /KGBnorm_1 newcodes ReEncode /KGBnorm_1 findfont " & sSize & " scalefont setfont" & vbCrLf
            ElseIf iType = 2 Then
                wTxt = wTxt & "/Helvetica /KGBnorm_2 newcodes ReEncode /KGBnorm_2 findfont " & sSize & " scalefont setfont" & vbCrLf
            ElseIf iType = 3 Then
                wTxt = wTxt & "/Symbol /KGBnorm_3 newcodes ReEncode /KGBnorm_3 findfont " & sSize & " scalefont setfont" & vbCrLf
            ElseIf iType = 4 Then
                wTxt = wTxt & "/Courier /KGBnorm_4 newcodes ReEncode /KGBnorm_4 findfont " & sSize & " scalefont setfont" & vbCrLf
            End If
        End If
        If wTxt = "" Then
            myMakeFonts = "ERROR in myMakeFonts ERROR"
        Else
            myMakeFonts = wTxt
        End If
    End Function
    ''' <summary>
    ''' Converts a .jpg file to a .ps file at the same path by running a converter program from the
    ''' application folder and waiting for it to exit. Two message boxes are shown on every call
    ''' before any work. It checks that the name ends in JPG in any case and that the converter and
    ''' the source exist, and it deletes an old target first. It returns True once the converter has
    ''' finished, without examining the file it wrote.
    ''' </summary>
    Function fMakePSfromJPG(ByRef sSourceFileWithPath As String) As Boolean
        On Error GoTo L0
        fMakePSfromJPG = False ' set to true when finished
        MsgBox("check should function fMakePSfromJPG be used??",
                   MsgBoxStyle.Exclamation, "good question! is there another way?")
        MsgBox("handprint has an own runction....",
               MsgBoxStyle.Exclamation, "answer is no?")

        myRoutine = "fMakePSfromJPG start"
        Dim sTmp, sDir As String
        Dim jPlace As Integer
        Dim bFe As Boolean

        sDir = My.Application.Info.DirectoryPath & "\HandPrintJPG.exe"
        sTmp = myDelDouble(sDir)

        If UCase(Right(sSourceFileWithPath, 3)) <> "JPG" Then
            MsgBox("Source file must be JPG ", MsgBoxStyle.Critical, "Exiting")
            Exit Function
        End If
        bFe = System.IO.File.Exists(sTmp)
        If bFe = False Then
            MsgBox("Converter not found", MsgBoxStyle.Critical, "Exiting")
            Exit Function
        End If
        bFe = System.IO.File.Exists(sSourceFileWithPath)
        If bFe = False Then
            MsgBox("Source JPG not found", MsgBoxStyle.Critical, "Exiting")
            Exit Function
        End If
        jPlace = InStrRev(sSourceFileWithPath, ".")
        Dim sTarget As String

        If jPlace > 0 Then
            ' Left keeps the dot, so logo.jpg becomes logo.ps. A source path that contains a space
            ' is then quoted for the command line.
            sTarget = Left(sSourceFileWithPath, jPlace) & "ps"
            If System.IO.File.Exists(sTarget) Then
                Kill(sTarget)
            End If
            If InStr(sSourceFileWithPath, " ") > 0 Then ' space after EMB if space in filename
                sSourceFileWithPath = """" & sSourceFileWithPath & """"
            End If
            Dim p1 As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo()
            p1.FileName = sTmp
            p1.Arguments = sSourceFileWithPath
            ' Waits for the converter to end, so the .ps is written whole before fScaleLogo reads it.
            System.Diagnostics.Process.Start(p1).WaitForExit()
        Else
            MsgBox("No extension in source file", MsgBoxStyle.Critical, "Exiting")
            Exit Function
        End If

        fMakePSfromJPG = True ' temporary fix
        myRoutine = "fMakePSfromJPG succcessfully to end"
        '
        Exit Function
L0:
        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & Morder, myBTN,
                              "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case 3 : Exit Function  ' global cancel
            Case 4 : Resume  ' retry with same parameters
            Case 5 : Resume Next
            Case Else
                fMakePSfromJPG = False ' need the info in main function? Check paranthesis for err
                Exit Function
        End Select
    End Function

    ''' <summary>
    ''' Returns the image program from the converted logo file: everything from the first
    ''' /languagelevel up to, but not including, %%EOF. The result is trimmed of spaces and then of
    ''' one trailing LF and one trailing CR. A missing file gives an empty string after a message,
    ''' and so does a file with no %%EOF after that point.
    ''' </summary>
    Public Function fReadImageCode(ByRef bDebugRIC As Boolean) As String
        'Openfile to get image data - since it is to be shown as temp
        myRoutine = "fReadImageCode"
        On Error GoTo L0
        Dim sTmp, sTemp As String
        Dim iHdl, iFLen As Integer
        Dim jplace As Integer
        Dim tPlace As Integer
        Dim lPlace As Integer
        Dim sSearch As String
        If System.IO.File.Exists(sLogoFilePS) = True Then
            myRoutine = "fReadImageCode and file exists"
        Else

            MsgBox("No Postscript image code was found, file:" & vbCrLf &
                   sLogoFilePS & vbCrLf & vbCrLf & "Will print without logo!", MsgBoxStyle.Critical,
                   "Error here: " & myRoutine)
            Return ""
        End If
        If bDebugRIC Then
            Debug.WriteLine(myRoutine & " file " & sLogoFilePS)
        End If
        iFLen = FileLen(sLogoFilePS)
        If bDebugRIC Then
            Debug.WriteLine(myRoutine & " fileLen " & iFLen)
        End If
        sTemp = Space(iFLen)
        iHdl = FreeFile()
        If bDebugRIC Then
            Debug.WriteLine(myRoutine & " file iHdl " & iHdl)
        End If
        FileOpen(iHdl, sLogoFilePS, OpenMode.Binary)
        FileGet(iHdl, sTemp)
        FileClose(iHdl)

        sSearch = "/languagelevel"
        sTmp = "%%EOF"
        ' The search is case sensitive. If /languagelevel is absent, lPlace is 0, and InStr with a
        ' start of 0 raises an error that goes to the handler.
        lPlace = InStr(sTemp, sSearch)
        If bDebugRIC Then
            Debug.WriteLine(myRoutine & " iPlace-->" & lPlace)
        End If
        tPlace = InStr(lPlace, sTemp, sTmp)

        If tPlace <> 0 Then
            If bDebugRIC Then
                Debug.WriteLine(myRoutine & " jPlace-->" & tPlace)
            End If


            'could end with two empty rows - max one row empty - pick one before final %%EOF
            fReadImageCode = Trim(Mid(sTemp, lPlace, tPlace - lPlace))
            ' Trim removes only spaces, so a final CR LF is removed here in two steps, LF first.
            If Right(fReadImageCode, 1) = vbLf Then
                jplace = Len(fReadImageCode)
                fReadImageCode = Left(fReadImageCode, jplace - 1)
            End If
            If Right(fReadImageCode, 1) = vbCr Then
                jplace = Len(fReadImageCode)
                fReadImageCode = Left(fReadImageCode, jplace - 1)
            End If
            If bDebugRIC Then
                Debug.WriteLine(myRoutine & " begin-->" & Left(fReadImageCode, 20) & "<---")
            End If
            If bDebugRIC Then
                Debug.WriteLine(myRoutine & " end---->" & Right(fReadImageCode, 20) & "<---")
            End If
        Else
            If bDebugRIC Then
                Debug.WriteLine(myRoutine & " jPlace-->" & tPlace)
            End If
            fReadImageCode = ""
        End If
        myRoutine = "fReadImagecode succcessfully to end"
        Exit Function
L0:

        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & Morder, myBTN,
                              "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case 3 : Exit Function  ' global cancel
            Case 4 : Resume  ' retry with same parameters
            Case 5 : Resume Next
            Case Else
                fReadImageCode = "" ' need the info in main function? Check paranthesis for err
                Exit Function
        End Select

    End Function

    ''' <summary>
    ''' Rewrites the converted logo file so that the image fits the box given in points by iLeft,
    ''' jRight, kTop and nBottom. It sets the bounding box to the full page and reads the image's
    ''' /Width and /Height. It takes the smaller of the two box-to-image ratios and replaces the
    ''' operands of the translate and scale lines. Unless debugging, showpage is removed, so the
    ''' code can sit inside another page. The old file is deleted and written again.
    ''' </summary>
    Function fScaleLogo(ByRef bDebugCLS As Boolean, ByRef iLeft As Integer, ByRef jRight As Integer, ByRef kTop As Integer,
                        ByRef nBottom As Integer) As Boolean
        myRoutine = "fScaleLogo start"
        On Error GoTo L0
        fScaleLogo = False ' set to true when ok
        ' Polls until the converter has created the file and written something into it. The
        ' function continues only then, and DoEvents keeps the window responding in the meantime.
        While System.IO.File.Exists(sLogoFilePS) = False
            Application.DoEvents()

        End While
        While FileLen(sLogoFilePS) = 0
            Application.DoEvents()

        End While
        Dim sTemp, setP As String
        Dim iHdl, iFLen As Integer

        Dim lPlace As Integer
        Dim w1Place, w2Place As Integer 'place in file
        Dim sSearch As String
        Dim iOrigwidth, iOrighight As Integer
        Dim sOrigBoxUr, sTmp As String
        'Openfile to get image data - since it is to be shown as temp
        'if mirrow down fliped an dnow write new postscript file
        'Search for "/width" get value
        ' Search for "/hight" get value

        iFLen = FileLen(sLogoFilePS)

        sTemp = Space(iFLen)
        iHdl = FreeFile()
        FileOpen(iHdl, sLogoFilePS, OpenMode.Binary)
        FileGet(iHdl, sTemp)
        FileClose(iHdl)
        sSearch = "%%BoundingBox:"
        setP = vbLf
        w1Place = InStr(sTemp, sSearch)
        ' The operands run from just after the keyword to the next LF. Replace changes every place
        ' where that exact text appears, not only the bounding box line.
        w2Place = InStr(w1Place, sTemp, setP) '
        sOrigBoxUr = Trim(Mid(sTemp, w1Place + Len(sSearch), _
         w2Place - w1Place - Len(sSearch)))

        sOrigBoxUr = Replace(sOrigBoxUr, vbLf, "")
        sOrigBoxUr = Replace(sOrigBoxUr, vbCr, "")
        If bPortrait Then
            sTemp = Replace(sTemp, sOrigBoxUr, " 0 0 " & pWidthPortrait & " " & pHightPortrait & " ")
        Else
            sTemp = Replace(sTemp, sOrigBoxUr, " 0 0 " & pWidthLandscape & " " & pHightlandscape & " ")
        End If

        sSearch = "/Width"
        setP = vbLf
        w1Place = InStr(sTemp, sSearch)
        w2Place = InStr(w1Place, sTemp, setP) '
        ' CShort limits the width and height read from the file to 32767.
        iOrigwidth = CShort(Trim(Mid(sTemp, w1Place + Len(sSearch), w2Place - w1Place - Len(sSearch))))
        If bDebugCLS Then Debug.Print("iOrigWidth " & iOrigwidth)

        sSearch = "/Height"
        setP = vbLf
        w1Place = InStr(sTemp, sSearch)
        w2Place = InStr(w1Place, sTemp, setP) '
        iOrighight = CShort(Trim(Mid(sTemp, w1Place + Len(sSearch), w2Place - w1Place - Len(sSearch))))
        If bDebugCLS Then Debug.Print("iOrigHeight " & iOrighight)
        Dim iUseW, iUseH As Integer
        iUseW = CShort(Math.Abs(jRight - iLeft)) ' test to pick up all
        iUseH = CShort(Math.Abs(kTop - nBottom)) ' and do manipulations on all

        If bDebugCLS Then Debug.Print("original iUseH " & CStr(iUseH) & " iUseW " & CStr(iUseW))

        Dim dnewScale As Double
        Dim sTmpScale As String
        Dim dScaleH, dScaleW As Double
        Dim sScaleH As String

        ' This part calculate the scale
        'Wich is less iH or iW - then use it and scale
        dScaleH = iUseH / iOrighight
        dScaleW = iUseW / iOrigwidth
        If dScaleH < dScaleW Then
            dnewScale = dScaleH
        Else
            dnewScale = dScaleW
        End If
        iUseW = Int(dnewScale * iOrigwidth)
        iUseH = Int(dnewScale * iOrighight)

        If bDebugCLS Then Debug.Print("new      iUseH " & CStr(iUseH) & " iUseW " & CStr(iUseW))
        'Can not be more than 3 decimal or can crash and with two could be 4.44400000x
        dnewScale = Int(dnewScale * 10000)
        dnewScale = dnewScale / 10000

        Dim sUseW, sUseH As String
        sTmpScale = dnewScale
        sScaleH = Replace(sTmpScale, ",", ".")
        Dim wTmp, wTxt As String
        ' The image's lower edge is placed iUseH below kTop, and the image is centred across the
        ' page. In the example, y = kTop - 50 and x = (595 - 200) / 2 = 197.5 in portrait.
        wTxt = CStr(kTop - iUseH)
        If bPortrait Then
            wTmp = CShort(pWidthPortrait - dnewScale * iOrigwidth) / 2 ' changed 500 to 595
        Else
            wTmp = CShort(pWidthLandscape - dnewScale * iOrigwidth) / 2
        End If
        wTxt = Replace(wTxt, ",", ".")
        wTmp = Replace(wTmp, ",", ".")
        sUseH = CShort(iOrighight * dnewScale)
        sUseW = CShort(iOrigwidth * dnewScale)
        '
        If bDebugCLS Then
            Debug.Print(myRoutine & " she: " & sUseH & " swi: " & sUseW)
        End If
        ' The translate operands are the text between the previous LF and the word translate.
        ' Replace then swaps every identical occurrence of that text.
        sSearch = vbLf
        setP = "translate"
        w2Place = InStr(sTemp, setP)
        w1Place = InStrRev(sTemp, sSearch, w2Place)
        lPlace = w2Place
        If bDebugCLS Then
            Debug.Print(myRoutine & " iplace " & CStr(w1Place) & " jplace " & CStr(w2Place))
        End If

        sTmp = Trim(Mid(sTemp, w1Place + Len(sSearch), w2Place - w1Place - Len(sSearch)))
        If bDebugCLS Then
            Debug.Print("OrigTranslate " & (sTmp))
        End If
        sTemp = Replace(sTemp, sTmp, wTmp & " " & wTxt)
        If bDebugCLS Then
            Debug.Print(" NEWTranslate " & wTmp & " " & wTxt)
        End If
        ' Jplace1 points to 0.0 in "4.44400000x 3.44400000 scale" i.e 3.444
        sSearch = vbLf
        ' The search starts at the translate position found earlier, so the first scale after it
        ' is changed. Its operands become the scaled image size in points, 200 50 in the example.
        setP = "scale"
        w2Place = InStr(lPlace, sTemp, setP)
        w1Place = InStrRev(sTemp, sSearch, w2Place)

        sTmp = Trim(Mid(sTemp, w1Place + Len(sSearch), w2Place - w1Place - Len(sSearch)))
        If bDebugCLS Then
            Debug.Print("sOrigScale " & sTmp)
        End If
        sTemp = Replace(sTemp, sTmp, sUseW & " " & sUseH)
        If bDebugCLS Then
        Else
            ' showpage is kept only when debugging, so the rewritten file can then be viewed on
            ' its own. Otherwise it is blanked out.
            sTemp = Replace(sTemp, "showpage", " ")
        End If
        If System.IO.File.Exists(sLogoFilePS) = True Then
            Kill(sLogoFilePS)
        End If
        iHdl = FreeFile()

        FileOpen(iHdl, sLogoFilePS, OpenMode.Binary)
        FilePut(iHdl, sTemp)
        FileClose(iHdl)
        fScaleLogo = True
        myRoutine = "fscalelogo succcessfully to end"
        Exit Function
L0:

        theAns = MsgBox(Err.Description & myErrPr & vbCrLf & Morder, myBTN,
                              "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case 3 : Exit Function  ' global cancel
            Case 4 : Resume  ' retry with same parameters
            Case 5 : Resume Next
            Case Else
                fScaleLogo = False ' need the info in main function? Check paranthesis for err
                Exit Function
        End Select
    End Function

    ''' <summary>
    ''' Repairs accented letters that arrive as two-character sequences, as happens when UTF-8 text
    ''' is read with a single-byte Windows code page, and turns each pair back into one character.
    ''' This has to happen before cvAsciiToPsNotation for those letters to be escaped, because that
    ''' function recognises only the single characters.
    ''' </summary>
    Public Function fChangeScandicUnicodeToAcsii(ByVal sIn As String) As String
        Dim ssOut As String
        Dim bDebug As Boolean = False
        Debug.WriteLineIf(bDebug, "sin:  " & sIn)
        ssOut = sIn
        ssOut = ssOut.Replace("Ã¥", "å")
        ssOut = ssOut.Replace("Ã¤", "ä")
        ssOut = ssOut.Replace("Ã¶", "ö")
        ssOut = ssOut.Replace("Ã©", "é")
        ssOut = ssOut.Replace("Ã¨", "è")
        ssOut = ssOut.Replace("Ã¼", "ü")
        ssOut = ssOut.Replace("Ã…", "Å")
        ssOut = ssOut.Replace("Ã„", "Ä")
        ssOut = ssOut.Replace("Ã–", "Ö")
        ssOut = ssOut.Replace("Ã‰", "É")
        ssOut = ssOut.Replace("Ãˆ", "È")
        ssOut = ssOut.Replace("Ãœ", "Ü")
        fChangeScandicUnicodeToAcsii = ssOut
        Debug.WriteLineIf(bDebug, "ste:  " & ssOut)
    End Function
End Module
