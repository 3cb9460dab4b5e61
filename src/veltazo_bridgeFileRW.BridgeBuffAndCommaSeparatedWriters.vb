' Writes the loaded collection of PBN deal objects to two flat text formats. Each routine walks
' nPBNco, loads every entry through myZeroPBNty and myGetData into the shared nPBNty record, and
' then slices its PBN deal string into one field per suit for each hand. svBridgeBuffVisualDeal
' writes one suit per line, with the hand pairs swapped and consecutive repeated deals dropped.
' svCommaSeparated writes one quoted, comma-separated row per board within a board range. Both
' write to myFileOut and stop early, closing the file, once MyStarted turns False.
Partial Public Module veltazo_bridgeFileRW

    ''' <summary>
    ''' Returns 0 for an unrecognised extension, a refused HND request or a cancelled run; otherwise
    ''' it returns nPBNco.Count, which counts every entry, including skipped repeats and "?" deals.
    ''' </summary>
    Public Function svBridgeBuffVisualDeal(ByRef sExtension As String) As Integer
        'hlb or hnd
        '-------------------------------------------------------------------------------------------------
        Dim fNo As Integer
        Dim oldDeal, newDeal, swappedDeal As String, ix, jx, kx As Integer, s0 As String, bLibrary As Boolean
        ' The extension match ignores case and surrounding spaces, so " hlb" selects the library
        ' layout.
        If Trim(UCase(sExtension)) = "HLB" Then
            bLibrary = True
        ElseIf Trim(UCase(sExtension)) = "HND" Then
            bLibrary = False
        Else
            Return 0
        End If

        ' Error trapping is switched off here, so any runtime error in the file work goes straight
        ' back to the caller.
        On Error GoTo 0
        '-------------------------------------------------------------------------------------------------
        kx = 0
        ' The sentinel makes the first real deal count as a change.
        oldDeal = "ZXCVVB2"
        ' The first pass counts deals that differ from the one just before, ignoring "?"
        ' placeholders; only consecutive repeats merge, so A, A, B counts 2 but A, B, A counts 3.
        For Each nPBNcls In nPBNco
            Application.DoEvents()
            ix = myZeroPBNty()
            ix = myGetData()

            newDeal = nPBNty.PBNdeal
            If newDeal <> oldDeal And Trim(nPBNty.PBNdeal) <> "?" Then
                kx += 1
            End If
            oldDeal = newDeal
        Next
        ' HND output is refused when the first pass found more than one distinct deal.
        If bLibrary = False And kx > 1 Then
            MsgBox("You must use the library file type" & vbCrLf & vbCrLf &
                    "Exiting without save", MsgBoxStyle.Critical, "VELTAZO informs of error")
            Return 0
        End If
        fNo = FreeFile()
        FileOpen(fNo, myFileOut, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
        If bLibrary = True Then
            ' The library header is a line " 1" followed by the distinct-deal count from the first
            ' pass, for example " 3".
            PrintLine(fNo, " " & 1)
            PrintLine(fNo, " " & kx)
        End If
        kx = 0
        oldDeal = "ZXCVVB2"
        For Each nPBNcls In nPBNco
            If MyStarted = False Then
                FileClose(fNo)
                Return 0
            End If
            Application.DoEvents()
            kx += 1
            ix = myZeroPBNty()
            ix = myGetData()

            'Remove N E S W Period  Space  and NS EW Period Space 
            newDeal = Mid(nPBNty.PBNdeal, 3) & "   "
            ' The line above drops the two-character first-hand prefix and pads the end so the
            ' last hand also ends in a space. A full hand is 13 cards plus 3 dots, 16 characters,
            ' or 17 with its separating space, so 34 characters are two hands: this line moves the
            ' third and fourth hands in front of the first and second.
            newDeal = Mid(newDeal, 35, 34) & Left(newDeal, 34) & "  "
            swappedDeal = newDeal
            s0 = ""
            kx = 1

            ' An entry whose swapped deal matches the previous entry's is not written again.
            If swappedDeal <> oldDeal And Trim(nPBNty.PBNdeal) <> "?" Then
                s0 = ""
                ' Each hand gives four lines: three suits ended by a dot, then the last suit ended
                ' by the space before the next hand, so "AKQ.JT9.876.5432 " yields AKQ, JT9, 876
                ' and 5432.
                For jx = 1 To 4
                    For ix = 1 To 3
                        kx = InStr(newDeal, ".")
                        ' A dot at position 1 marks a void suit, written as an empty line
                        ' (library) or "" (HND); the Mid from kx+1 then skips only that dot.
                        If kx > 1 Then
                            If bLibrary Then
                                s0 = s0 & Trim(Left(newDeal, kx - 1)) & vbCrLf
                            Else
                                s0 = s0 & """" & Trim(Left(newDeal, kx - 1)) & """" & vbCrLf
                            End If
                        Else
                            If bLibrary Then
                                s0 = s0 & vbCrLf
                            Else
                                s0 = s0 & """""" & vbCrLf
                            End If
                        End If
                        newDeal = Mid(newDeal, kx + 1)
                    Next
                    kx = InStr(newDeal, " ")
                    If kx > 1 Then
                        If bLibrary Then
                            s0 = s0 & Trim(Left(newDeal, kx - 1)) & vbCrLf
                        Else
                            s0 = s0 & """" & Trim(Left(newDeal, kx - 1)) & """" & vbCrLf
                        End If
                    Else
                        If bLibrary Then
                            s0 = s0 & vbCrLf
                        Else
                            s0 = s0 & """""" & vbCrLf
                        End If
                    End If
                    newDeal = Mid(newDeal, kx + 1)
                Next
                ' These four line breaks, plus the one PrintLine adds, separate one deal from the
                ' next.
                s0 = s0 & vbCrLf & vbCrLf & vbCrLf & vbCrLf
                PrintLine(fNo, s0)
            End If
            ' The previous deal is kept in swapped form to match the comparison above.
            oldDeal = swappedDeal
        Next
        FileClose(fNo)
        Return nPBNco.Count

    End Function

    ''' <summary>
    ''' Returns -1 if cancelled, or if aborted after an error, before the end; otherwise it returns
    ''' nPBNco.Count, however many rows were written.
    ''' </summary>
    Public Function svCommaSeparated() As Integer
        On Error GoTo errHand
        svCommaSeparated = -1
        myRoutine = "start of svCommaSeparated"
        '-------------------------------------------------------------------------------------------------
        Dim fNo As Integer, str0 As String, oldDeal, newDeal As String, ix, jx, kx As Integer
        kx = 0
        oldDeal = "ZXCVVB2"
        For Each nPBNcls In nPBNco
            Application.DoEvents()
            ix = myZeroPBNty()
            ix = myGetData()

            newDeal = nPBNty.PBNdeal
            If newDeal <> oldDeal And Trim(nPBNty.PBNdeal) <> "?" Then
                kx += 1
            End If
            oldDeal = newDeal
        Next

        fNo = FreeFile()
        FileOpen(fNo, myFileOut, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
        kx = 0
        For Each nPBNcls In nPBNco
            If MyStarted = False Then
                FileClose(fNo)
                Return svCommaSeparated
            End If
            Application.DoEvents()
            kx += 1
            ix = myZeroPBNty()
            ix = myGetData()

            ' Only boards numbered from sDealInfoArr(3) to sDealInfoArr(4) inclusive are written;
            ' a non-numeric board or bound raises an error that is handled at errHand.
            If CShort(nPBNty.PBNboard) < CShort(sDealInfoArr(3)) Or CShort(nPBNty.PBNboard) > CShort(sDealInfoArr(4)) Then
                'get next PBN object
            Else

                'Remove N E S W Period  Space and NS EW Period Space
                newDeal = Mid(nPBNty.PBNdeal, 3) & "   "
                str0 = ""
                kx = 1
                ' Hands stay in PBN order here, with no swap, and repeated deals are not skipped;
                ' each suit becomes a quoted field followed by a comma, and a void gives "",.
                For jx = 1 To 4
                    For ix = 1 To 3
                        kx = InStr(newDeal, ".")
                        If kx > 1 Then
                            str0 = str0 & """" & Trim(Left(newDeal, kx - 1)) & ""","
                        Else
                            str0 = str0 & """"","
                        End If
                        newDeal = Mid(newDeal, kx + 1)
                    Next
                    kx = InStr(newDeal, " ")
                    If kx > 1 Then
                        str0 = str0 & """" & Trim(Left(newDeal, kx - 1)) & ""","
                    Else
                        str0 = str0 & """"","
                    End If
                    newDeal = Mid(newDeal, kx + 1)
                Next
                ' Each row ends with the board number and then dealer/vulnerability, with "None"
                ' shown as "-", for example "7","S/-".
                str0 = str0 & """" & nPBNty.PBNboard & ""","
                newDeal = nPBNty.PBNvulnerable
                If newDeal = "None" Then newDeal = "-"
                str0 = str0 & """" & nPBNty.PBNdealer & "/" & newDeal & """"
                PrintLine(fNo, str0)
            End If
        Next
        FileClose(fNo)
        svCommaSeparated = nPBNco.Count
        myRoutine = "successfully out of svCommaSeparated"
#Region "DIY error trapping"
        Exit Function
errHand:
        ' Abort leaves with the return value set so far, Retry reruns the failing statement, and
        ' Ignore carries on with the next one.
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
        Select Case theAns
            Case MsgBoxResult.Abort : Exit Function
            Case MsgBoxResult.Retry : Resume
            Case MsgBoxResult.Ignore : Resume Next
        End Select
        '-------------------------------------------------------------------------------------------------
#End Region

    End Function


End Module
