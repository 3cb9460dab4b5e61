' Converts each OKbridge deal text in OKbArr(1..iDeals) into PBN fields on the shared nPBNty
' record, then passes that record to mySetPBNclsData once per deal. Each deal is split into CRLF
' lines and read at fixed line numbers and columns: the hand diagram, header values, player names,
' the four-column auction, the result text and the trick-by-trick play. The hands are re-indexed
' by dealer before myCRDn2PBN reads MyCrdN. The contract found in the auction fixes the declarer,
' and the declarer in turn fixes how each trick's cards are ordered. Returns 1 after all deals, or
' -1 as soon as an auction does not end in three passes, which also stops the remaining deals.
Partial Public Module veltazo_bridgeFileRW
	Public Function rdOKbridge(ByRef iDeals As Integer) As Integer
		Dim leadRow As Integer, headerRow As Integer, na As Integer, kContractCol As Integer, contractCall As Integer
		Dim lreturn As Integer, lpnt As Integer, pnt As Integer, ipld As Integer, lint As Integer, plyr As Integer, ncall As Integer, SaveLine As Integer
		Dim line() As String, auction() As String, strN() As String
		Dim t As String
		Dim result As String = ""
		Dim dealer As String = " "
		Dim leadSuit As String = " "
		Dim declarer As String = " "
		Dim trickCard() As String = New String(4) {}
		Dim CrdN(3, 3) As String
		lreturn = -1
		Dim bdbl As Boolean, brdbl As Boolean, svalid As Boolean
		' The first pass only counts CRLFs to size line; the second copies each line without its
		' CRLF into line(1..SaveLine), so any text after the last CRLF is not kept.
		For ipld = 1 To iDeals
			ReDim line(1)
			pnt = 0
			lpnt = 1
			lint = InStr(lpnt, OKbArr(ipld), vbCrLf)
			While lint > 0
				pnt = pnt + 1
				lpnt = lint + 1
				lint = InStr(lpnt, OKbArr(ipld), vbCrLf)
			End While
			SaveLine = pnt
			ReDim line(SaveLine)
			lpnt = 1
			For pnt = 1 To SaveLine
				lint = InStr(lpnt, OKbArr(ipld), vbCrLf)
				line(pnt) = Mid(OKbArr(ipld), lpnt, lint - lpnt)
				lpnt = lint + 2
			Next pnt
			MyCrdN(2, 0) = Trim(Mid(line(8), 15, 10))
			MyCrdN(2, 1) = Trim(Mid(line(9), 15, 10))
			MyCrdN(2, 2) = Trim(Mid(line(10), 15, 10))
			MyCrdN(2, 3) = Trim(Mid(line(11), 15, 10))

			MyCrdN(3, 0) = Trim(Mid(line(5), 3, 10))
			MyCrdN(3, 1) = Trim(Mid(line(6), 3, 10))
			MyCrdN(3, 2) = Trim(Mid(line(7), 3, 10))
			MyCrdN(3, 3) = Trim(Mid(line(8), 3, 10))

			MyCrdN(0, 0) = Trim(Mid(line(2), 15, 10))
			MyCrdN(0, 1) = Trim(Mid(line(3), 15, 10))
			MyCrdN(0, 2) = Trim(Mid(line(4), 15, 10))
			MyCrdN(0, 3) = Trim(Mid(line(5), 15, 10))

			MyCrdN(1, 0) = Trim(Mid(line(5), 27, 10))
			MyCrdN(1, 1) = Trim(Mid(line(6), 27, 10))
			MyCrdN(1, 2) = Trim(Mid(line(7), 27, 10))
			MyCrdN(1, 3) = Trim(Mid(line(8), 27, 10))

			' Slot p moves to (k + p) Mod 4, where k is the dealer letter's position in "NESW" Mod
			' 4. For example, dealer S gives k=3, so top goes to 3, right to 0, bottom to 1 and
			' left to 2. A letter outside NESW gives k=0, which leaves the order unchanged. CrdN
			' is a scratch copy, so no slot is overwritten before it is read.
			dealer = Left(line(13), 1)
			lint = InStr("NESW", dealer)
			lpnt = (lint + 4) Mod 4
			For pnt = 0 To 3
				plyr = (lpnt + pnt) Mod 4
				For lint = 0 To 3
					CrdN(plyr, lint) = MyCrdN(pnt, lint)
				Next lint
			Next pnt

			For pnt = 0 To 3
				For lint = 0 To 3
					MyCrdN(pnt, lint) = CrdN(pnt, lint)
				Next lint
			Next pnt
			nPBNty.PBNdeal = myCRDn2PBN()

			' Vulnerability text other than the four listed values leaves PBNvulnerable as the
			' previous deal set it.
			nPBNty.PBNdealer = UCase(Trim(Mid(line(1), 30, 1)))
			t = UCase(Trim(Mid(line(2), 30, 10)))
			If t = "NONE" Then
				nPBNty.PBNvulnerable = "None"
			ElseIf t = "E-W" Then
				nPBNty.PBNvulnerable = "EW"
			ElseIf t = "N-S" Then
				nPBNty.PBNvulnerable = "NS"
			ElseIf t = "BOTH" Then
				nPBNty.PBNvulnerable = "All"
			End If
			nPBNty.PBNboard = Trim(Mid(line(2), 6, 4))

			If Mid(line(13), 1, 1) = "N" Then
				nPBNty.PBNnorth = Trim(Mid(line(14), 1, 9))
				nPBNty.PBNeast = Trim(Mid(line(14), 10, 9))
				nPBNty.PBNsouth = Trim(Mid(line(14), 19, 9))
				nPBNty.PBNwest = Trim(Mid(line(14), 28, 9))
			ElseIf Mid(line(13), 1, 1) = "E" Then
				nPBNty.PBNnorth = Trim(Mid(line(14), 28, 9))
				nPBNty.PBNeast = Trim(Mid(line(14), 1, 9))
				nPBNty.PBNsouth = Trim(Mid(line(14), 10, 9))
				nPBNty.PBNwest = Trim(Mid(line(14), 19, 9))
			ElseIf Mid(line(13), 1, 1) = "S" Then
				nPBNty.PBNnorth = Trim(Mid(line(14), 19, 9))
				nPBNty.PBNeast = Trim(Mid(line(14), 28, 9))
				nPBNty.PBNsouth = Trim(Mid(line(14), 1, 9))
				nPBNty.PBNwest = Trim(Mid(line(14), 10, 9))
			ElseIf Mid(line(13), 1, 1) = "W" Then
				nPBNty.PBNnorth = Trim(Mid(line(14), 10, 9))
				nPBNty.PBNeast = Trim(Mid(line(14), 19, 9))
				nPBNty.PBNsouth = Trim(Mid(line(14), 28, 9))
				nPBNty.PBNwest = Trim(Mid(line(14), 1, 9))
			End If

			' When a marker appears on more than one line, the last line wins. The lead plus " *"
			' is only a placeholder play, replaced later for valid deals. leadRow bounds the
			' declarer search.
			For pnt = 1 To SaveLine
				If InStr(line(pnt), "Opening lead: ") > 0 Then
					lint = InStr(line(pnt), "Opening lead: ")
					nPBNty.PBNplay = Mid(line(pnt), lint + Len("Opening lead: "), 2) & " *"
					leadRow = pnt
				End If
				If InStr(line(pnt), "Score: ") > 0 Then
					lint = InStr(line(pnt), "Score: ")
					nPBNty.PBNscore = Trim(Mid(line(pnt), lint + Len("Score: "), 6))
				End If
				If InStr(line(pnt), "Result: ") > 0 Then
					lint = InStr(line(pnt), "Result: ")
					result = Trim(Mid(line(pnt), lint + Len("Result: ")))
				End If
			Next pnt
			For pnt = 8 To SaveLine
				If InStr(line(pnt), "South") > 0 Then
					na = pnt + 3
					headerRow = pnt
					Exit For
				End If
			Next pnt

			' auction is filled from index 1. Each row adds one 9-wide cell for every column (1,
			' 10, 19, 28) that the line reaches, so seats without a call give blank entries. A
			' blank line ends the auction. Every add grows the array, which always leaves one
			' empty tail slot; that slot is removed right after the loop.
			ReDim auction(1)
			For pnt = na To SaveLine
				lint = Len(Trim(line(pnt)))
				If lint = 0 Then Exit For

				lint = Len(line(pnt))
				auction(UBound(auction)) = Trim(Mid(line(pnt), 1, 9))
				ReDim Preserve auction(UBound(auction) + 1)
				If lint > 10 Then
					auction(UBound(auction)) = Trim(Mid(line(pnt), 10, 9))
					ReDim Preserve auction(UBound(auction) + 1)
				End If
				If lint > 19 Then
					auction(UBound(auction)) = Trim(Mid(line(pnt), 19, 9))
					ReDim Preserve auction(UBound(auction) + 1)
				End If
				If lint > 28 Then
					auction(UBound(auction)) = Trim(Mid(line(pnt), 28, 9))
					ReDim Preserve auction(UBound(auction) + 1)
				End If
			Next pnt
			ReDim Preserve auction(UBound(auction) - 1)

			' Up to four trailing blank cells are removed, so that the last entry is the final
			' call.
			For lint = 1 To 4
				If auction(UBound(auction)) = "" Then
					ReDim Preserve auction(UBound(auction) - 1)
				End If
			Next lint

			For pnt = 1 To UBound(auction)
				auction(pnt) = Trim(auction(pnt))
				plyr = InStr(auction(pnt), "*")
				If plyr Then
					Mid(auction(pnt), plyr, 1) = " "
					auction(pnt) = Trim(auction(pnt))
				End If
				If auction(pnt) = "Dbl" Then auction(pnt) = "X"
				If auction(pnt) = "Rdbl" Then auction(pnt) = "XX"
			Next pnt
			lint = UBound(auction)
			' Jumps to nxt with lreturn still -1, so neither this deal nor any later deal is
			' stored.
			If (auction(lint) <> "Pass") Or (auction(lint - 1) <> "Pass") Or (auction(lint - 2) <> "Pass") Then
				MsgBox("Does not end with three passes", MsgBoxStyle.Critical, "error")
				GoTo nxt
			End If
			svalid = True

			' A passed-out auction clears svalid, so declarer, play and result are not derived for
			' it.
			If auction(lint) = "Pass" And auction(lint - 1) = "Pass" And auction(lint - 2) = "Pass" And auction(lint - 3) = "Pass" Then
				MsgBox("Roundpass not totally implemented yet", MsgBoxStyle.Information, "May be errors in pbn")
				svalid = False
			End If
			' lint now points at the last call before the three closing passes. For 4H Pass Pass X
			' Pass Pass Pass, lint=4 (the X) and plyr=3; the backward scan then passes over 3 and
			' 2 and takes 4H at index 1 as the contract.
			lint = lint - 3
			bdbl = False
			brdbl = False

			If auction(lint) = "XX" Then
				brdbl = True
			ElseIf auction(lint) = "X" Then
				bdbl = True
				plyr = lint - 1
			Else
				contractCall = lint
				nPBNty.PBNcontract = auction(lint)
			End If

			If brdbl Then
				For pnt = lint - 1 To 1 Step -1
					If auction(pnt) = "X" Then
						plyr = pnt - 1
						Exit For
					End If
				Next pnt
			End If
			If brdbl Or bdbl Then
				For pnt = plyr To 1 Step -1
					If auction(pnt) <> "Pass" Then
						nPBNty.PBNcontract = auction(pnt)
						contractCall = pnt
						Exit For
					End If
				Next pnt
			End If

			' kContractCol is the column of the first auction row containing the contract text.
			For pnt = na To SaveLine
				lint = InStr(line(pnt), auction(contractCall))
				If lint > 0 Then
					kContractCol = lint
					Exit For
				End If
			Next pnt

			' Leading blank cells, which are the seats before the dealer in the first row, are
			' shifted out, at most four of them. contractCall indexes the array as it was before
			' this shift.
			For lint = 1 To 4
				If Trim(auction(1)) = "" Then
					For pnt = 1 To UBound(auction) - 1
						auction(pnt) = auction(pnt + 1)
					Next pnt
					ReDim Preserve auction(UBound(auction) - 1)
				End If
			Next lint

			' For example, six calls give "1S  Pass  2S  Pass", a CRLF, then "Pass  Pass": two
			' spaces between calls, a break after every fourth call, and nothing after the last.
			t = ""
			ncall = UBound(auction) - 1
			For pnt = 0 To ncall
				If pnt = 0 Then
					t = t & auction(pnt + 1) & "  "
				ElseIf pnt = ncall Then
					t = t & auction(pnt + 1)
				ElseIf (pnt Mod 4) = 3 Then
					t = t & auction(pnt + 1) & vbCrLf
				Else
					t = t & auction(pnt + 1) & "  "
				End If
			Next pnt
			t = Trim(t)
			plyr = Len(t)
			If Right(t, 2) = vbCrLf Then t = Left(t, plyr - 2)
			nPBNty.PBNauction = Trim(t)
			t = Right(nPBNty.PBNauction, 2)
			' t becomes the contract without its level character; for example, "3NT" becomes "NT".
			t = Mid(nPBNty.PBNcontract, 2)

			nPBNty.PBNdeclarer = ""

			' The declarer is the first bid of this denomination by the contract side. A match is
			' accepted only when the level digit at lint-1 starts a cell in the same partnership
			' as kContractCol: columns 1 and 19 form one side, 10 and 28 the other. The header
			' row's letter at that column names the seat.
			For pnt = headerRow + 2 To leadRow
				lint = InStr(line(pnt), t)
				' Every place in the row that holds the denomination is tried, left to right.
				Do While lint
					If (kContractCol = 1 Or kContractCol = 19) And (lint - 1 = 1 Or lint - 1 = 19) _
						Or (kContractCol = 10 Or kContractCol = 28) And (lint - 1 = 10 Or lint - 1 = 28) Then
						If svalid = True Then nPBNty.PBNdeclarer = Mid(line(headerRow), lint - 1, 1)
						Exit For
					End If
					lint = InStr(lint + 1, line(pnt), t)
				Loop
			Next pnt

			' Trick rows start two lines after the Score line and end at the first blank line.
			' Column 5 holds the leader's letter, reusing the dealer variable, and the cards sit
			' in two-character cells at columns 12, 16, 20 and 24.
			If svalid Then
				declarer = nPBNty.PBNdeclarer
				For pnt = 1 To SaveLine
					If InStr(line(pnt), "Score: ") > 0 Then
						na = pnt + 2
						Exit For
					End If
				Next pnt

				ReDim strN(1)
				For pnt = na To SaveLine
					plyr = Len(RTrim(line(pnt)))
					If plyr = 0 Then Exit For
					dealer = Mid(line(pnt), 5, 1)
					leadSuit = Mid(line(pnt), 12, 1)
					' A card written as a rank only gets the led card's suit put into its blank
					' suit column.
					If plyr > 16 And Mid(line(pnt), 16, 1) = " " And Mid(line(pnt), 17, 1) <> " " Then
						Mid(line(pnt), 16, 1) = leadSuit
					End If
					If plyr > 20 And Mid(line(pnt), 20, 1) = " " And Mid(line(pnt), 21, 1) <> " " Then
						Mid(line(pnt), 20, 1) = leadSuit
					End If
					If plyr > 24 And Mid(line(pnt), 24, 1) = " " And Mid(line(pnt), 25, 1) <> " " Then
						Mid(line(pnt), 24, 1) = leadSuit
					End If

					If plyr > 12 Then
						trickCard(1) = Trim(Mid(line(pnt), 12, 2))
					Else
						trickCard(1) = " "
					End If
					If plyr > 16 Then
						trickCard(2) = Trim(Mid(line(pnt), 16, 2))
					Else
						trickCard(2) = " "
					End If
					If plyr > 20 Then
						trickCard(3) = Trim(Mid(line(pnt), 20, 2))
					Else
						trickCard(3) = " "
					End If
					If plyr > 24 Then
						trickCard(4) = Trim(Mid(line(pnt), 24, 2))
					Else
						trickCard(4) = " "
					End If
					If Trim(trickCard(1)) = "" Then trickCard(1) = "-"
					If Trim(trickCard(2)) = "" Then trickCard(2) = "-"
					If Trim(trickCard(3)) = "" Then trickCard(3) = "-"
					If Trim(trickCard(4)) = "" Then trickCard(4) = "-"
					' The cards are rotated right so that slot 1 holds the seat after the
					' declarer. For declarer S and leader N, (7+1-3) Mod 4 = 1, which turns N E S
					' W into W N E S; leader W gives 0 and no rotation.
					plyr = (7 + InStr("NESW", dealer) - InStr("NESW", declarer)) Mod 4
					If plyr Then
						For lint = 1 To plyr
							t = trickCard(4)
							trickCard(4) = trickCard(3)
							trickCard(3) = trickCard(2)
							trickCard(2) = trickCard(1)
							trickCard(1) = t
						Next lint
					End If
					strN(UBound(strN)) = trickCard(1) & " " & trickCard(2) & " " & trickCard(3) & " " & trickCard(4)
					ReDim Preserve strN(UBound(strN) + 1)
				Next pnt
				' With two-character cards, a row shorter than 10 characters holds at least two
				' "-" cells. The closing " *" is then appended to that row and the empty tail slot
				' is dropped; otherwise " *" fills the tail slot as its own line.
				If Len(strN(UBound(strN) - 1)) < 10 Then
					strN(UBound(strN) - 1) = strN(UBound(strN) - 1) & " *"
					ReDim Preserve strN(UBound(strN) - 1)
				Else
					strN(UBound(strN)) = " *"
				End If
				t = ""
				For pnt = 1 To UBound(strN)
					t = t & strN(pnt) & " "
					If pnt <> UBound(strN) Then t = t & vbCrLf
				Next pnt
				nPBNty.PBNplay = t
				If brdbl Then
					nPBNty.PBNcontract = nPBNty.PBNcontract & "XX"
				ElseIf bdbl Then
					nPBNty.PBNcontract = nPBNty.PBNcontract & "X"
				End If
				' "Made n" gives 6+n tricks and a positive score. "Down n" gives 6+level-n tricks
				' and a negative score, where Val reads the leading level; for example, 4HX down 2
				' gives 8 tricks.
				If InStr(result, "Made ") > 0 Then
					lint = InStr(result, "Made ")
					pnt = CShort(Trim(Mid(result, lint + Len("Made "))))
					nPBNty.PBNresult = CStr(6 + pnt)
					plyr = Math.Abs(CShort(nPBNty.PBNscore))
					nPBNty.PBNscore = CStr(plyr)
				ElseIf InStr(result, "Down ") > 0 Then
					lint = InStr(result, "Down ")
					pnt = CShort(Trim(Mid(result, lint + Len("Down "))))
					nPBNty.PBNresult = CStr(6 + CShort(Val(nPBNty.PBNcontract)) - pnt)
					plyr = Math.Abs(CShort(nPBNty.PBNscore))
					nPBNty.PBNscore = CStr(-plyr)
				Else
					nPBNty.PBNresult = ""
				End If
			Else
				' Passed-out deals store a zero score and no result or play.
				nPBNty.PBNscore = "0"
				nPBNty.PBNresult = ""
				nPBNty.PBNplay = ""
			End If
			' The call runs once per deal with the current nPBNty, and its result is kept in
			' veltazoMain.bOK without being checked here.
			veltazoMain.bOK = mySetPBNclsData(0)
		Next ipld
		lreturn = 1
nxt:
		Return lreturn
	End Function
End Module
