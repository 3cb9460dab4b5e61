Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' Issue "Logo on the hand records": with PrintLogo=Yes in [LayoutTags] and &lt;FileName&gt;.jpg in
''' the event's data folder (the example's demo.jpg), fGetLogoFile finds the logo, fChangeLogoSize
''' has HandPrintJPG.exe beside the program turn it into demo.ps and fits it into the box above
''' the deals, and fReadImageCode gives the image code that fGenerateDealsPrintout puts on every
''' page. fMakePSfromJPG asks two questions in message boxes on every conversion, so the test
''' needs an X display (xvfb-run); a timer here answers the boxes.
''' </summary>
Public Class LogoTests
    Private Shared ReadOnly sQuestions() As String = {"good question! is there another way?", "answer is no?"}

    ''' <summary>
    ''' The example event as "logo", its data folder and file name set as Main sets them from the
    ''' ini's DataFolder and FileName.
    ''' </summary>
    Private Shared Sub UseEvent(bWithJpg As Boolean, sPrintLogoValue As String)
        MakeEvent("logo")
        If Not bWithJpg Then File.Delete(EventsRoot & "/logo/data/demo.jpg")
        FileInputPath = "\t\BOS\Events\logo\data"
        myFileFPin = "demo"
        sPrintLogo = sPrintLogoValue
    End Sub

    ''' <summary>
    ''' Runs f while a timer closes every message box that opens, and adds the boxes' captions to
    ''' sCaptions.
    ''' </summary>
    Private Shared Function AnsweringBoxes(Of T)(f As Func(Of T), sCaptions As List(Of String)) As T
        Dim seen As New List(Of Form)
        Using tm As New Timer With {.Interval = 200}
            AddHandler tm.Tick, Sub()
                                    For Each fm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If Not seen.Contains(fm) Then
                                            seen.Add(fm)
                                            sCaptions.Add(fm.Text)
                                            fm.Close()
                                        End If
                                    Next
                                End Sub
            tm.Start()
            Return f()
        End Using
    End Function

    <Fact>
    Public Sub NoLogoWhenTheLayoutAsksForNone()
        UseEvent(True, "No")
        Assert.False(fGetLogoFile(False))
    End Sub

    <Fact>
    Public Sub NoLogoWhenTheDataFolderHasNoJpg()
        UseEvent(False, "Yes")
        Assert.False(fGetLogoFile(False))
    End Sub

    <Fact>
    Public Sub LogoIsConvertedFittedAboveTheDealsAndRead()
        UseEvent(True, "Yes")
        ' fMakePSfromJPG joins the program's folder and HandPrintJPG.exe with a backslash
        Assert.True(Environment.GetEnvironmentVariable("MONO_IOMAP") = "all", "run the tests with MONO_IOMAP=all")
        ' The layout of 6 deals per portrait page as fGenerateDealsPrintout sets it: 2 x 3 cells
        ' of 9 x 9 cm, the grid's top line 28 cm above the page's bottom edge.
        bPortrait = True
        A4hight = A4HightPortrait
        mLeftM = (A4WidthPortrait - 2 * 9) / 2
        mUpperM = 1 + 3 * 9

        Assert.True(fGetLogoFile(False))
        Assert.Equal(EventsRoot & "/logo/data/demo.jpg", sLogoFile.Replace("\"c, "/"c))
        Assert.Equal(EventsRoot & "/logo/data/demo.ps", sLogoFilePS.Replace("\"c, "/"c))

        Dim sCaptions As New List(Of String)
        Assert.True(AnsweringBoxes(Function() fChangeLogoSize(False), sCaptions), String.Join("; ", sCaptions))
        Assert.Equal(sQuestions, sCaptions)
        Assert.True(File.Exists(EventsRoot & "/logo/data/demo.ps"))

        Dim sCode As String = AnsweringBoxes(Function() fReadImageCode(False), sCaptions)
        Assert.Equal(2, sCaptions.Count)
        Assert.StartsWith("/languagelevel", sCode)
        Assert.Contains("/DCTDecode filter", sCode)
        Assert.DoesNotContain("showpage", sCode)
        Assert.DoesNotContain("%%EOF", sCode)

        ' In points: in the header, between the grid's top line and the page's top edge, centred
        ' across the page, with the JPEG's own proportions.
        Dim mT As Match = Regex.Match(sCode, "([\d.]+) ([\d.]+) translate")
        Dim mS As Match = Regex.Match(sCode, "([\d.]+) ([\d.]+) scale")
        Dim dX As Double = Val(mT.Groups(1).Value), dY As Double = Val(mT.Groups(2).Value)
        Dim dW As Double = Val(mS.Groups(1).Value), dH As Double = Val(mS.Groups(2).Value)
        Dim dRatio As Double = Val(Regex.Match(sCode, "/Width (\d+)").Groups(1).Value) / Val(Regex.Match(sCode, "/Height (\d+)").Groups(1).Value)
        Assert.True(dH > 10, "logo height " & dH)
        Assert.True(dY >= mUpperM * 72 / 2.54, "logo bottom " & dY)
        Assert.True(dY + dH <= pHightPortrait, "logo top " & (dY + dH))
        Assert.InRange(dX + dW / 2, pWidthPortrait / 2 - 1, pWidthPortrait / 2 + 1)
        Assert.InRange(dW / dH, dRatio * 0.97, dRatio * 1.03)
    End Sub
End Class
