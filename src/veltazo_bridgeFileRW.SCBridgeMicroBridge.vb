' Two readers turn the text deal file named by the shared myFileIn into board records. For each
' board they fill the shared nPBNty fields, store the record with mySetPBNclsData(0), and clear
' nPBNty with myZeroPBNty before the next board. rdSCBridge reads a comma header giving event,
' date and count, then numbered-card HAND lines; it builds suit strings in MyCrdN and converts
' them with myCRDn2PBN. rdMicroBridge picks one of three line layouts from the first eight lines
' and slices the file into fixed-size records whose suit lines hold four hands in columns; it then
' passes a matching results file to rdMicroHand. Both clear the PBN stores first and return the
' board count, or -1.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Partial Public Module veltazo_bridgeFileRW

    ''' <summary>
    ''' Returns the number of HAND lines, which must equal the header count or the result is -1
    ''' after a message box; each hand's board number, dealer and vulnerability follow from its
    ''' position alone.
    ''' </summary>
    Public Function rdSCBridge(ByRef myExt As String) As Integer
        Dim s, i, x, int1, j As Integer
        Dim FirstPos, SecondPos As Integer
        Dim MyCard(52) As Integer
        Dim MyFile As Integer
        Dim n As Integer
        Dim myArray(1) As String
        Dim myDeal As String
        Dim myEvent As String
        Dim myDateField As String
        Dim x1, nDealsInHeader As Integer
        Dim myDate, myDealsDate, myAns As String
        rdSCBridge = -1
        binLength = FileLen(myFileIn)
        n = myZeroOldPBN()
        n = myZeroPBNty()
        n = myZeroPBN()
        MyFile = FreeFile()
        s = 0
        ReDim myArray(1)
        FileOpen(MyFile, myFileIn, OpenMode.Input)
        myDeal = LineInput(MyFile)
        myDeal = Trim(myDeal)
        ' The header needs at least two commas, since a missing one makes Left get length -1 and
        ' throw; "Pairs,x,24" gives event Pairs, a rejected date field "x" and count 24.
        s = InStr(myDeal, ",")
        myEvent = Left(myDeal, s - 1)
        myDeal = Mid(myDeal, s + 1)
        s = InStr(myDeal, ",")
        myDateField = Left(myDeal, s - 1)
        ' InStr runs again on the unchanged myDeal, so s still marks the second comma and the
        ' count is everything after it.
        s = InStr(myDeal, ",")
        myDeal = Mid(myDeal, s + 1)
        nDealsInHeader = CShort(myDeal)
        ' Only ten characters with "-" or "." at positions 5 and 8 are accepted; otherwise the
        ' first ten characters of Now as text are used, with up to two "-" turned into ".".
        If Len(myDateField) = 10 And (Mid(myDateField, 5, 1) = "-" Or Mid(myDateField, 5, 1) = ".") And (Mid(myDateField, 8, 1) = "-" Or Mid(myDateField, 8, 1) = ".") Then
            myDealsDate = myDateField
        Else
            myDate = Left(Now, 10)
            s = InStr(myDate, "-")
            If s > 0 Then Mid(myDate, s, 1) = "."
            s = InStr(myDate, "-")
            If s > 0 Then Mid(myDate, s, 1) = "."
            myDealsDate = myDate
        End If
        Do While Not EOF(MyFile)
            myDeal = LineInput(MyFile)

            ' Only lines over 20 characters containing "HAND" count; the first four characters are
            ' dropped and commas are added at both ends so every number sits between two commas.
            If Len(myDeal) > 20 And InStr(myDeal, "HAND") > 0 Then
                myArray(UBound(myArray)) = "," & Trim(Mid(myDeal, 5)) & ","
                ReDim Preserve myArray(UBound(myArray) + 1)
            End If
        Loop
        FileClose(MyFile)
        ' Slot 0 is unused and one empty slot always trails the last hand, so dropping it leaves
        ' UBound equal to the hand count.
        ReDim Preserve myArray(UBound(myArray) - 1)
        If UBound(myArray) <> nDealsInHeader Then
            MsgBox("Wrong amount of deals in SCBridgeDeal", MsgBoxStyle.Critical, "Exiting")
            rdSCBridge = -1
            Exit Function
        End If
        For x = 1 To UBound(myArray)
            FirstPos = 1
            bOK = myZeroCRDn()
            For int1 = 0 To 52
                MyCard(int1) = 0
            Next

            ' Fields 1 to 46 fill slots 0 to 45, field 47 overwrites slot 45, and fields 48 to 54
            ' fill slots 46 to 52. A hand with fewer fields makes SecondPos 0, and Mid then throws
            ' on the negative length.
            For s = 1 To 54
                SecondPos = InStr(FirstPos + 1, myArray(x), ",")
                myDeal = Trim(Mid(myArray(x), FirstPos + 1, SecondPos - FirstPos - 1))
                If s <= 46 Then
                    MyCard(s - 1) = CShort(myDeal)
                Else
                    MyCard(s - 2) = CShort(myDeal)
                End If
                FirstPos = SecondPos
            Next
            nPBNty.PBNdeal = CStr(MyCard(0))
            For s = 0 To 51
                ' Blocks of 13 cards go to hand slots 0, 3, 1 and 2 of MyCrdN in that order.
                int1 = s \ 13
                If int1 = 0 Then
                    i = 0
                ElseIf int1 = 1 Then
                    i = 3
                ElseIf int1 = 2 Then
                    i = 1
                ElseIf int1 = 3 Then
                    i = 2
                End If
                ' For card number v from 1 to 52, g = (v-1)\13 picks suit slot 3-g and rank
                ' position v-13g+1, with the leading x padding position 1. For example, v=26 gives
                ' suit slot 2 and "A", and v=1 gives suit slot 3 and "2".
                FirstPos = (MyCard(1 + s) - 1) \ 13
                SecondPos = 3 - FirstPos
                MyCrdN(i, SecondPos) = MyCrdN(i, SecondPos) & Mid("x23456789TJQKA", 1 - 13 * FirstPos + MyCard(1 + s), 1)
            Next
            nPBNty.PBNdate = myDealsDate
            nPBNty.PBNevent = myEvent
            nPBNty.PBNdeal = myCRDn2PBN()

            nPBNty.PBNdealer = dealNo2Dealer(x)
            nPBNty.PBNvulnerable = dealNo2Vuln(x)
            nPBNty.PBNboard = CStr(x)
            ' Stores the board, then clears nPBNty so no field carries into the next hand.
            bOK = mySetPBNclsData(0)
            myOK = myZeroPBNty()
        Next
        rdSCBridge = UBound(myArray)
    End Function

    ''' <summary>
    ''' Returns the record count, or -1 for an unknown layout or a failed results step; boards are
    ''' already stored by the time the results step runs.
    ''' </summary>
    Public Function rdMicroBridge() As Integer
        Dim n As Integer
        Dim myR(8) As String
        Dim i, x, MyDF, myLineOffset, myLine, j, k As Integer
        Dim x1 As Boolean
        Dim myPosition(8) As Integer
        Dim myPRS() As String
        Dim myPRSfile As String = ""
        Dim myPRSstr, myWanted, myDeal, myDealer As String
        Dim myVul As String = ""
        Dim myTab As Boolean
        myWanted = "This is not a MicroBridge string with" & vbCrLf
        myWanted = myWanted & "only card information! " & vbCrLf & vbCrLf
        ' Clears any active handler, so parsing errors reach the caller.
        On Error GoTo 0
        myHDLin = FreeFile()
        FileOpen(myHDLin, myFileIn, OpenMode.Input)
        For i = 1 To 8
            If EOF(myHDLin) = False Then

                myR(i) = LineInput(myHDLin)
            End If
        Next
        FileClose(myHDLin)
        myLineOffset = 0
        myR(1) = Left(Trim(myR(1)), 1)
        myR(2) = Left(Trim(myR(2)), 1)
        myR(3) = Left(Trim(myR(3)), 1)
        myR(4) = Left(Trim(myR(4)), 1)
        myDealer = myR(5)
        myDeal = myR(6)
        myR(5) = Left(Trim(myR(5)), 1)
        myR(6) = Left(Trim(myR(6)), 1)
        myR(7) = Left(Trim(myR(7)), 1)
        myR(8) = Left(Trim(myR(8)), 1)
        myTab = True
        MB8type = False
        MB9type = False
        If myR(1) = "*" And myR(3) = "*" And myR(4) = "*" Then
            MB8type = True
            MB8loop = 4
            MB8char = " "
            x1 = False
        ElseIf myR(1) <> "*" And myR(2) = "*" And myR(3) = "*" And myR(8) = "*" Then
            x1 = False
            MB9type = True
            MB8loop = 4
            MB8char = " "
        ElseIf myR(1) = "*" And myR(7) = "*" And myR(2) = "'" Then
            MB8loop = 2
            If InStr(myDealer, Chr(9)) > 0 Then myTab = False
            If InStr(myDeal, Chr(9)) > 0 Then myTab = False
            If myTab Then
                x1 = False
                MB8char = " "
            Else
                x1 = False
                MB8char = Chr(9)
            End If
        Else
            MsgBox(myWanted, MsgBoxStyle.Critical, "VELTAZO's error message, exiting")
            rdMicroBridge = -1
            MB8loop = 0
            MB8char = "Z"
            Exit Function
        End If

        myHDLin = FreeFile()
        ReDim myPRS(1)
        ' The leading blank entry shifts the file one line so the first record starts at slot 1
        ' like the rest.
        If MB9type = True Then
            myWanted = " "
            myPRS(UBound(myPRS)) = myWanted
            ReDim Preserve myPRS(UBound(myPRS) + 1)
        End If
        FileOpen(myHDLin, myFileIn, OpenMode.Input)
        Do While EOF(myHDLin) = False

            If EOF(myHDLin) = False Then myWanted = LineInput(myHDLin)
            myPRS(UBound(myPRS)) = myWanted
            ReDim Preserve myPRS(UBound(myPRS) + 1)
        Loop
        FileClose(myHDLin)
        ' This padding and the blank line below complete a last record whose trailing lines are
        ' missing.
        If MB8type = True Then
            myWanted = " "
            myPRS(UBound(myPRS)) = myWanted
            ReDim Preserve myPRS(UBound(myPRS) + 1)
        End If

        myWanted = " "
        myPRS(UBound(myPRS)) = myWanted
        ' In an eight-line layout, 16 file lines fill slots 1 to 16 and two blanks fill 17 and 18,
        ' so (18-1)\8 gives 2; an incomplete trailing record is dropped.
        k = (UBound(myPRS) - 1) \ (MB8loop + 4)
        myR(2) = Trim(myPRS(2 + (k - 1) * (MB8loop + 4)))
        If MB8type Or MB9type Then
            myR(2) = Left(myR(2), 4)
            myR(2) = Trim(myR(2))
        Else
            myR(2) = Mid(myR(2), 2)
            x = InStr(myR(2), MB8char)
            If x > 0 Then myR(2) = Left(myR(2), x - 1)
        End If
        x1 = False
        rdMicroBridge = k
        myOK = myZeroOldPBN()
        myOK = myZeroPBN()
        myOK = myZeroPBNty()
        For myLine = 1 To k
            For i = 1 To MB8loop + 4
                myR(i) = myPRS(myLineOffset + i)
            Next
            ' With tabs turned into spaces, the first three characters are the board and the rest
            ' splits at the first space, so "12 NS N" gives board 12, vulnerability NS and dealer
            ' N.
            myR(2) = Trim(myR(2))
            x = InStr(myR(2), Chr(9))
            Do While x > 0
                Mid(myR(2), x, 1) = " "
                x = InStr(myR(2), Chr(9))
            Loop
            nPBNty.PBNboard = Trim(Left(myR(2), 3))
            myR(2) = Trim(Mid(myR(2), 4))
            x = InStr(myR(2), " ")
            myDealer = ""
            If x > 0 Then
                myDealer = Trim(Mid(myR(2), x + 1))
                myVul = Trim(Left(myR(2), x - 1))
            End If
            nPBNty.PBNdealer = UCase(myDealer)
            ' Only None, EW, NS and Both are matched, case-insensitively; any other value leaves
            ' the field untouched.
            If UCase(myVul) = "NONE" Then
                nPBNty.PBNvulnerable = "None"
            ElseIf UCase(myVul) = "EW" Then
                nPBNty.PBNvulnerable = "EW"
            ElseIf UCase(myVul) = "NS" Then
                nPBNty.PBNvulnerable = "NS"
            ElseIf UCase(myVul) = "BOTH" Then
                nPBNty.PBNvulnerable = "All"
            End If

            ' Each suit line after the header lines is upper-cased, and every "10" becomes "T".
            For i = 1 + MB8loop To 4 + MB8loop
                myR(i) = UCase(Trim(myR(i)))
                Do
                    x = InStr(myR(i), "10")
                    If x > 0 Then myR(i) = Left(myR(i), x - 1) & "T" & Mid(myR(i), x + 2)
                Loop Until x = 0
                ' The six-line layout drops each line's first character; a blank right after it
                ' becomes "-", so an empty first column is not trimmed away.
                If Not (MB8type Or MB9type) Then
                    If Mid(myR(i), 2, 1) = " " Then Mid(myR(i), 2, 1) = "-"
                    myR(i) = Trim(Mid(myR(i), 2))
                End If
            Next


            myWanted = ""
            x1 = False
            ' Each pass cuts the text before the first separator from every suit line and joins
            ' the pieces with ".". For example, "AKQ 75 J2 T98" yields AKQ, 75 and J2 and leaves
            ' T98. The first three columns must end in a separator or Left throws.
            For i = 1 + MB8loop To 4 + MB8loop
                x1 = False
                myPosition(i) = InStr(1, myR(i), MB8char)

                If i <> 4 + MB8loop Then
                    myWanted = myWanted & Trim(Left(myR(i), myPosition(i) - 1)) & "."
                Else
                    myWanted = myWanted & Trim(Left(myR(i), myPosition(i) - 1))
                End If

                ' Trim strips only spaces, so a tab separator must be skipped with the +1 form;
                ' with spaces, either form works.
                If MB8type Or MB9type Then
                    myR(i) = Trim(Mid(myR(i), myPosition(i)))
                Else
                    myR(i) = Trim(Mid(myR(i), myPosition(i) + 1))
                End If
            Next
            ' Every "-" is removed, so an empty-suit placeholder leaves nothing between the dots.
            i = InStr(myWanted, "-")
            Do While i > 0
                If i = 1 Then
                    myWanted = Mid(myWanted, i + 1)
                Else
                    myWanted = Left(myWanted, i - 1) & Mid(myWanted, i + 1)
                End If
                i = InStr(myWanted, "-")
            Loop
            sString = myWanted

            ' This pass repeats the first to fill wString; the next fills nString, and what
            ' remains fills eString.
            myWanted = ""
            x1 = False
            For i = 1 + MB8loop To 4 + MB8loop
                x1 = False
                myPosition(i) = InStr(1, myR(i), MB8char)
                If i <> 4 + MB8loop Then
                    myWanted = myWanted & Trim(Left(myR(i), myPosition(i) - 1)) & "."
                Else
                    myWanted = myWanted & Trim(Left(myR(i), myPosition(i) - 1))
                End If
                If MB8type Then
                    myR(i) = Trim(Mid(myR(i), myPosition(i)))
                Else
                    myR(i) = Trim(Mid(myR(i), myPosition(i) + 1))
                End If
            Next
            x1 = False
            i = InStr(myWanted, "-")
            Do While i > 0
                If i = 1 Then
                    myWanted = Mid(myWanted, i + 1)
                Else
                    myWanted = Left(myWanted, i - 1) & Mid(myWanted, i + 1)
                End If
                i = InStr(myWanted, "-")
            Loop
            wString = myWanted

            myWanted = ""
            x1 = False
            For i = 1 + MB8loop To 4 + MB8loop
                x1 = False
                myPosition(i) = InStr(1, myR(i), MB8char)
                If i <> 4 + MB8loop Then
                    myWanted = myWanted & Trim(Left(myR(i), myPosition(i) - 1)) & "."
                Else
                    myWanted = myWanted & Trim(Left(myR(i), myPosition(i) - 1))
                End If
                If MB8type Then
                    myR(i) = Trim(Mid(myR(i), myPosition(i)))
                Else
                    myR(i) = Trim(Mid(myR(i), myPosition(i) + 1))
                End If
            Next
            x1 = False
            i = InStr(myWanted, "-")
            Do While i > 0
                If i = 1 Then
                    myWanted = Mid(myWanted, i + 1)
                Else
                    myWanted = Left(myWanted, i - 1) & Mid(myWanted, i + 1)
                End If
                i = InStr(myWanted, "-")
            Loop
            nString = myWanted

            myWanted = ""
            x1 = False
            For i = 1 + MB8loop To 4 + MB8loop
                x1 = False
                If i <> 4 + MB8loop Then
                    myWanted = myWanted & myR(i) & "."
                Else
                    myWanted = myWanted & myR(i)
                End If
            Next
            x1 = False
            i = InStr(myWanted, "-")
            Do While i > 0
                If i = 1 Then
                    myWanted = Mid(myWanted, i + 1)
                Else
                    myWanted = Left(myWanted, i - 1) & Mid(myWanted, i + 1)
                End If
                i = InStr(myWanted, "-")
            Loop
            eString = myWanted

            ' The columns appear in the deal as third, fourth, first and second.
            nPBNty.PBNdeal = "N:" & nString & " " & eString & " " & sString & " " & wString
            ' Every board without a number gets its place in the file.
            If nPBNty.PBNboard = "" Then
                nPBNty.PBNboard = CStr(myLine)
            End If
            bOK = mySetPBNclsData(0)
            myOK = myZeroPBNty()
            myLineOffset = myLineOffset + 4 + MB8loop
        Next
        ' The results file name is everything up to the last "." plus "prs", so "deals.txt" gives
        ' "deals.prs". A name without a dot leaves it empty.
        MyDF = InStrRev(myFileIn, ".")
        If MyDF > 0 Then
            myPRSfile = Left(myFileIn, MyDF) & "prs"
        End If
        myHDLin = FreeFile()
        ' Results are cleared before the file-type check, so type 2 returns the board count with
        ' empty results.
        InSco = ""
        ReDim ScoreAr(0)
        ScoreAr(0) = ""
        If MyFileTypeIn = 2 Then Exit Function
        ' The open and close only test that the file exists. Error 53 (file not found) makes the
        ' result -1, while any other error is printed and leaves the board count as the result.
        On Error GoTo L1
        FileOpen(myHDLin, myPRSfile, OpenMode.Input)
        FileClose(myHDLin)
        On Error GoTo 0
        myOK = rdMicroHand(myPRSfile)
        ' A -1 from rdMicroHand becomes this function's result.
        If myOK = -1 Then Return -1
L0:
        Exit Function

L1:
        If Err.Number = 53 Then
            rdMicroBridge = -1
            On Error GoTo 0
            GoTo L0
        Else


            Debug.Print(Err.Description)
            Debug.Print("rdMicrobridge should never be here: " & Err.Description)
            Exit Function

        End If
    End Function

End Module
