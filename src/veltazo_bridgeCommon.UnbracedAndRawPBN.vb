' Two PBN text passes share module-level state. myDelCurly reads the file named by myFileIn into
' one string, turns every line break into CRLF, removes semicolon comment lines and brace spans
' found after the first SPevent tag, and writes the text to a "_nobrace.pbn" file. svPBNraw walks
' nPBNco, calls myGetData for each item, reorders the four hands of nPBNty.PBNdeal by the dealer's
' offset, and prints one deal line per item to a "_raw.pbn" file.
Option Explicit On

Imports System.IO

Partial Public Module veltazo_bridgeCommon

    Public Function myDelCurly() As Integer
        ' Every early exit returns -1, including the error handler; only a completed write returns
        ' 1.
        myDelCurly = -1
        MsgBox("Should not be in use any more" + vbCrLf + "data written in rdPBN-routine", vbInformation, "INFO delcurly")
        Dim myStart1, myStart2, myStartCurl, myStartCurlEnd As Integer
        On Error GoTo ERRMETH
        Dim myLen As Int64 = 100000
        If IO.File.Exists(myFileIn) Then
            myLen = FileLen(myFileIn)
        Else
            MsgBox("does not exist" + vbCrLf + myFileIn, vbOKOnly, "click on ok")
        End If
        If myLen > 300000000 Then
            MsgBox("Too big file, probably with over one" + vbCrLf +
            "million deals. Split it manually in" + vbCrLf +
            "smaller parts.",
            vbOKOnly + vbCritical, "Error exiting")
            Exit Function
        End If

        Dim myFileInNr As Integer
        Dim myDealStartPos, maxL As Integer
        Dim myCmtStart As String
        Dim myFnr As Integer = FreeFile()
        Dim mySourceStr As String = ""
        ' If the input is missing, myLen stays 100000 only until this call, which raises and jumps
        ' to ERRMETH.
        myLen = FileLen(myFileIn)
        mySourceStr = Space(CInt(myLen))
        FileOpen(myFnr, myFileIn, OpenMode.Binary)
        FileGet(myFnr, mySourceStr)
        FileClose(myFnr)

        ' CRLF is first swapped for a marker so that lone CR and lone LF can become CRLF without
        ' doubling existing pairs; "a\r\nb\rc\nd" ends as four CRLF-separated lines.
        mySourceStr = mySourceStr.Replace("" + vbCrLf, "zwxcyqhq")
        mySourceStr = mySourceStr.Replace("" + vbCr, "" + vbCrLf)
        mySourceStr = mySourceStr.Replace("" + vbCrLf, "zwxcyqhq")
        mySourceStr = mySourceStr.Replace("" + vbLf, "" + vbCrLf)
        mySourceStr = mySourceStr.Replace("zwxcyqhq", "" + vbCrLf)
        ' One pass of Replace removes only one space beside each break, so "x  \r\n" keeps a
        ' single trailing space.
        mySourceStr = mySourceStr.Replace("" + " " + vbCrLf, "" + vbCrLf)
        mySourceStr = mySourceStr.Replace("" + vbCrLf + " ", "" + vbCrLf)
        myDealStartPos = InStr(mySourceStr, SPevent)
        If myDealStartPos <> 0 Then
            ' Searches start just before the line break after the event tag, so earlier header
            ' text is not scanned.
            myStart1 = -1 + InStr(myDealStartPos, mySourceStr, vbCrLf)
            If myStart1 < 1 Then
                myStart1 = 1
            End If
            myStart2 = InStr(myStart1, mySourceStr, vbCrLf + ";")
            Do Until myStart2 = 0
                myDealStartPos = InStr(myStart2 + 2, mySourceStr, vbCrLf)
                If myDealStartPos > 0 Then
                    ' The span runs from the CRLF before ";" up to the next CRLF, and Replace
                    ' deletes every identical copy anywhere in the string.
                    myCmtStart = Mid(mySourceStr, myStart2, myDealStartPos - myStart2)
                    mySourceStr = mySourceStr.Replace(myCmtStart, "")
                End If
                myStart2 = InStr(myStart2 + 2, mySourceStr, vbCrLf + ";")
            Loop
            myStartCurl = InStr(myStart1, mySourceStr, "{")
            Do Until myStartCurl = 0
                myStartCurlEnd = InStr(myStartCurl, mySourceStr, "}")
                If myStartCurlEnd > 0 Then
                    ' The first "}" after "{" closes the span, so braces are not matched by
                    ' nesting.
                    myCmtStart = Mid(mySourceStr, myStartCurl, 1 + myStartCurlEnd - myStartCurl)
                    mySourceStr = mySourceStr.Replace(myCmtStart, "")
                End If
                myStartCurl = InStr(myStartCurl + 1, mySourceStr, "{")
            Loop
            mySourceStr = mySourceStr.Replace(" " + vbCrLf, vbCrLf)
            mySourceStr = mySourceStr.Replace(vbCrLf + " ", vbCrLf)

            ' When the event tag exists but MyStarted is False, nothing is written and -1 is
            ' returned.
            If Not MyStarted Then
                Exit Function
            End If
        End If

        Dim myFullFNnobrace As String = addQuotes(myDelDouble(FileInputPath + "\" + myFileFPin + "_nobrace.pbn"),
        veltazo_OSinfo.bIsOSnt4,
        False)
        ' An existing file is deleted because opening in Binary mode does not truncate, so a
        ' shorter write would leave old trailing bytes.
        If IO.File.Exists(myFullFNnobrace) Then
            Kill(myFullFNnobrace)
        End If
        maxL = Len(mySourceStr)
        myFileInNr = FreeFile()
        FileOpen(myFileInNr, myFullFNnobrace, OpenMode.Binary)
        FilePut(myFileInNr, mySourceStr)
        FileClose(myFileInNr)
        myDelCurly = 1
        mySourceStr = ""
        Exit Function
ERRMETH:
        MsgBox("error in mydelCurly", vbCritical, "informs VELTAZO")
        Exit Function

    End Function


    Public Function svPBNraw() As Integer
        Dim myReturnval As Integer = -1
        Dim myFileOutNr, mySTART, myPos, myFnr, myDim As Integer
        Dim myDeal As String
        Dim myHandStr(4) As String
        Dim myDealTorg As String
        On Error GoTo 0
        Debug.Print("in svPBNraw*********************************")
        myFileOutNr = FreeFile()
        myFileOut = addQuotes(myDelDouble(FileInputPath + "\" + myFileFPout + "_raw.pbn"),
        veltazo_OSinfo.bIsOSnt4,
        False)
        If IO.File.Exists(myFileOut) Then
            Kill(myFileOut)
        End If
        FileOpen(myFileOutNr, myFileOut, OpenMode.Output)
        For Each nPBNcls In nPBNco
            myFnr = myGetData()
            ' Mid from 3 drops the two-character prefix before the hands, and the added space ends
            ' the third hand for the splits below.
            myDealTorg = Mid(nPBNty.PBNdeal, 3) + " "
            myDeal = myDealTorg
            ' myDim is the dealer letter's zero-based position in myHands, or -1 if absent.
            myDim = -1 + InStr(myHands, Left(nPBNty.PBNdealer, 1))
            mySTART = 1
            myPos = InStr(mySTART, myDeal, " ")
            myHandStr(0) = Mid(myDeal, mySTART, myPos - mySTART)
            mySTART = myPos
            myPos = InStr(mySTART + 1, myDeal, " ")
            myHandStr(1) = Mid(myDeal, mySTART + 1, myPos - mySTART - 1)
            mySTART = myPos
            myPos = InStr(mySTART + 1, myDeal, " ")
            myHandStr(2) = Mid(myDeal, mySTART + 1, myPos - mySTART - 1)
            myHandStr(3) = Mid(myDeal, myPos + 1).Trim()
            ' With myDim = 2 the hands are written in order 2, 3, 0, 1, each index taken Mod 4.
            nPBNty.PBNdeal = nPBNty.PBNdealer & ":" & myHandStr((0 + myDim) Mod 4) & " " _
                & myHandStr((1 + myDim) Mod 4) & " " _
                & myHandStr((2 + myDim) Mod 4) & " " _
                & myHandStr((3 + myDim) Mod 4)
            PrintLine(myFileOutNr, SPdeal & nPBNty.PBNdeal & ControlChars.Quote & "]")
            ' An empty nPBNco leaves -1, with the output file created but empty.
            myReturnval = 1
        Next
        FileClose(myFileOutNr)
        Return myReturnval
    End Function

End Module
