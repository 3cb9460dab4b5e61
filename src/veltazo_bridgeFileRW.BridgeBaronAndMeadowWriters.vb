' Writes the deals listed in nPBNco into binary deal files. svBridgeBaronPPL builds a 2-byte
' header and one 772-character record per deal in a single string, then writes it in one go.
' svMeadow writes a 12-byte header and then 150-byte records at computed byte positions. Both walk
' nPBNco twice, first to count deals and then to encode them, reading each row through myZeroPBNty
' then myGetData and taking its fields from nPBNty. A row starts a new deal only when its PBNdeal
' text differs from the row just before it, so both passes must apply the same test.
Imports System.IO
Partial Public Module veltazo_bridgeFileRW
	''' <summary>
	''' Shows a message box and, through the jump to myExit, returns -1.
	''' </summary>
	Public Function svBridgeBaronPPL_ver1995() As Integer
		MsgBox("You are using old varsion of svBridgeBaronPPL", , "Exiting") : svBridgeBaronPPL_ver1995 = 0
		Dim iFileHand As Integer, Saving As Boolean = False
		GoTo myExit

		Dim theHandCard As Object
		Dim i As Integer, xx As Integer
		Dim myBv(7) As Byte, bv1 As Byte, bv2 As Byte
		Dim myLine As String, myDealS As String
		Dim myBaronLine As String
		Dim myDealName As String, myDealInfo As String, myDealCommentary As String, myDealCards As String
		Dim j As Integer, k As Integer

		myBaronLine = Space(772)
		myDealName = Space(10)
		myDealInfo = Space(35)
		myDealCommentary = Space(182)
		myDealCards = Space(35)

		myRoutine = "start of svBridgeBaronPPL_ver1995"
		On Error GoTo myErr : svBridgeBaronPPL_ver1995 = -1

		myDealName = """DealName"""
		myDealInfo = """Description_of_deal_that_is__used"""
		myDealCommentary = """We_can_have_a_rather_long_commentary_for_every_deal._In_fact_the_commentary can_be_182_characters long._Just_to_show_we_fill_with_caracters_in_order._abcdefghijklmnopqrstuvwxyzABCD"""

		'count unique deals
		j = 0 : myDealS = "ZXCVVB2"
		For Each nPBNcls In nPBNco
			Application.DoEvents()
			i = myZeroPBNty() : i = myGetData()
			myLine = nPBNty.PBNdeal
			If (myLine <> myDealS And Trim(nPBNty.PBNdeal) <> "?") Then j = j + 1
			myDealS = myLine
		Next

		For i = 0 To 7 : myBv(i) = CInt(2 ^ i) : Next

		Mid(myBaronLine, 1, Len(myDealName)) = myDealName
		Mid(myBaronLine, 1 + Len(myDealName), Len(myDealInfo)) = myDealInfo
		Mid(myBaronLine, 233, Len(myDealCommentary)) = myDealCommentary

		If File.Exists(myFileOut) Then
			Kill(myFileOut) : End If

		iFileHand = FreeFile()
		FileOpen(iFileHand, myFileOut, OpenMode.Binary) : FilePut(iFileHand, Chr(1) & Chr(4))
		j = 0 : myDealS = "ZXCVVB2"
		For Each nPBNcls In nPBNco
			If Not MyStarted Then FileClose(iFileHand) : Exit Function
			Application.DoEvents()
			i = myZeroPBNty() : i = myGetData()
			If (CShort(nPBNty.PBNboard) < CShort(sDealInfoArr(3)) Or CShort(nPBNty.PBNboard) > CShort(sDealInfoArr(4))) Then GoTo forspace1
			myLine = nPBNty.PBNdeal
			If (myLine <> myDealS And Trim(nPBNty.PBNdeal) <> "?") Then
				j = j + 1 : myDealCards = New String(Chr(0), Len(myDealCards)) : i = myZeroPBNty() : i = myGetData()
				myOK = mkDealToBern(Mid(nPBNty.PBNdeal, 3), True)

				For i = 0 To 15 'This will fix 52 cards for the deal
					theHandCard = i \ 4 : xx = 3 - (i Mod 4) : bv1 = 0 : bv2 = 0
					For k = 1 To Len(MyCrdN(theHandCard, xx))
						j = InStr("x23456789TJQKA", Mid(MyCrdN(theHandCard, xx), k, 1), CompareMethod.Binary)
						If j > 9 Then
							bv1 = bv1 Or myBv(j - 10)
						ElseIf j > 0 Then
							bv2 = bv2 Or myBv(j - 2)
						End If
					Next
					Mid(myDealCards, (i * 2) + 1, 1) = Chr(bv2)
					Mid(myDealCards, (i * 2) + 2, 1) = Chr(bv1)
					'Here will fix Declarer and dealt No and Vulnerability
					bv1 = (2 + InStr("NESW", nPBNty.PBNdealer, CompareMethod.Binary)) Mod 4
					For k = 0 To 3
						If myVUstr(k) = nPBNty.PBNvulnerable Then bv2 = k
					Next k
					Mid(myDealCards, 33, 1) = Chr(bv2)
					Mid(myDealCards, 34, 1) = Chr(bv1)
				Next i

				Mid(myBaronLine, (2 + Len(myDealName) + Len(myDealInfo)), Len(myDealCards)) = myDealCards
				FilePut(iFileHand, myBaronLine)
			End If
			myDealS = myLine
forspace1:
		Next
		FileClose(iFileHand)

		svBridgeBaronPPL_ver1995 = nPBNco.Count

		myRoutine = "successfully out of svBridgeBaronPPL"
myExit: svBridgeBaronPPL_ver1995 = -1 : Exit Function
myErr:
		theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
		Select Case theAns
			Case MsgBoxResult.Ignore
				Resume Next
			Case MsgBoxResult.Retry
				Resume
			Case MsgBoxResult.Abort
				Exit Function
		End Select
	End Function
	''' <summary>
	''' Returns the number of records written, or -1 when it leaves early through MyStarted or an
	''' Abort in the error handler.
	''' </summary>
	Public Function svBridgeBaronPPL() As Integer
		Dim iFileHand As Integer
		Dim theHandCard As Integer
		Dim i As Integer, xx As Integer
		Dim myBv(7) As Byte, bv1 As Byte, bv2 As Byte
		Dim myLine As String, myDealS As String
		Dim myBaronLine As String
		Dim myDealInfo As String, myDealCommentary As String
		Dim j As Integer, k As Integer
		Dim myLines As Integer, veltazo As Integer

		myBaronLine = Space(10)
		myDealInfo = Space(35)
		myDealCommentary = Space(182)
		myDealInfo = New String(Chr(0), 34)
		' Builds the fixed tail copied to relative position 119 of every record: 52 '5'
		' characters, the six bytes 0,0,255,255,255,0 and 56 spaces. Once the commentary is
		' appended it is 654 characters long and ends exactly on the record's 772nd character.
		Dim myString1 As String = New String(Chr(53), 52)
		myString1 = myString1 & Chr(0) & Chr(0) & Chr(255) & Chr(255) & Chr(255) & Chr(0)
		Dim myString2 As String = New String(Chr(32), 56)
		Dim myFirst As String = myString1 & myString2
		Dim myDealCommentaries As String

		myRoutine = "start of svBridgeBaronPPL"
		On Error GoTo myErr : svBridgeBaronPPL = -1

		myBaronLine = """DealName"""
		myDealInfo = """Description_of_deal_that_is_usedA"""
		' The quoted name (10 characters) and quoted description (35) make the 45 characters
		' copied to the start of each record.
		myDealCommentaries = myBaronLine & myDealInfo
		myDealCommentary = """We_can_have_a_rather_long_commentary_for_every_deal._In_fact_the_commentary can_be_540_characters_long._Just_to_show_we_fill_with_caracters_in_order._abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD_abcdefghijklmnopqrstuvwxyzABCD"
		' Cuts the commentary to 539 characters and closes it with a quote, so it is exactly 540
		' long.
		myDealCommentary = Left(myDealCommentary, 539) & """"
		myFirst = myFirst & myDealCommentary

		'count unique deals
		j = 0 : myDealS = "ZXCVVB2"
		' Starting from the sentinel ZXCVVB2, a row counts when its deal text differs from the
		' previous row's and is not just "?". A deal that reappears after a different one is
		' therefore counted again.
		For Each nPBNcls In nPBNco
			Application.DoEvents()
			i = myZeroPBNty() : i = myGetData()
			myLine = nPBNty.PBNdeal
			If (myLine <> myDealS And Trim(nPBNty.PBNdeal) <> "?") Then j = j + 1
			myDealS = myLine
		Next
		myLines = j

		' Holds the whole file as one string: 2 header bytes, then myLines records of 772
		' characters, all NUL until filled. Record i starts at position i*772+3, so 3 deals give a
		' 2318-character string.
		myBaronLine = New String(Chr(0), myLines * 772 + 2)
		Mid(myBaronLine, 1, 1) = Chr(1) : Mid(myBaronLine, 2, 1) = Chr(4)
		' Relative positions 1–45 get the name and description and 119–772 get myFirst. Position
		' 46 stays NUL, and the second pass writes the 34 deal bytes at 47–80.
		For i = 0 To myLines - 1
			Mid(myBaronLine, i * 772 + 3, 45) = myDealCommentaries
			Mid(myBaronLine, i * 772 + 121, Len(myFirst)) = myFirst
		Next
		For i = 0 To 7 : myBv(i) = CInt(2 ^ i) : Next

		' k counts new deals with the same test as the first pass, so the k-th deal found fills
		' the k-th record.
		j = 0 : myDealS = "ZXCVVB2" : k = 0
		For Each nPBNcls In nPBNco
			' Stopping the run leaves before the file is written and returns -1.
			If Not MyStarted Then FileClose(iFileHand) : Exit Function
			Application.DoEvents()
			i = myZeroPBNty() : i = myGetData()
			myLine = nPBNty.PBNdeal
			If (myLine <> myDealS And Trim(nPBNty.PBNdeal) <> "?") Then
				k = k + 1
				myDealInfo = New String(Chr(0), 34)
				i = myZeroPBNty() : i = myGetData()
				' Mid(myLine, 3) drops the first two characters of the PBN deal, such as "N:", and
				' the loop below then reads the hands from MyCrdN.
				myOK = mkDealToBern(Mid(myLine, 3), True)

				For i = 0 To 15 'This will fix 52 cards for the deal
					' Writes two bytes per hand and suit: i\4 picks the hand and 3-(i Mod 4) walks
					' the suits in reverse. Ranks 2–9 set bits 0–7 of the first byte, and T, J, Q,
					' K, A set bits 0–4 of the second. For example K T 9 gives 128 then 9, since K
					' is bit 3 and T bit 0.
					theHandCard = i \ 4 : xx = 3 - (i Mod 4) : bv1 = 0 : bv2 = 0
					For veltazo = 1 To Len(MyCrdN(theHandCard, xx))
						j = InStr("x23456789TJQKA", Mid(MyCrdN(theHandCard, xx), veltazo, 1), CompareMethod.Binary)
						If j > 9 Then
							bv1 = bv1 Or myBv(j - 10)
						ElseIf j > 0 Then
							bv2 = bv2 Or myBv(j - 2)
						End If
					Next
					Mid(myDealInfo, (i * 2) + 1, 1) = Chr(bv2)
					Mid(myDealInfo, (i * 2) + 2, 1) = Chr(bv1)
					'Here will fix Declarer and dealt No and Vulnerability
					bv1 = (3 + InStr("NESW", nPBNty.PBNdealer, CompareMethod.Binary)) Mod 4
					For veltazo = 0 To 3
						If myVUstr(veltazo) = nPBNty.PBNvulnerable Then bv2 = veltazo
					Next veltazo
					' Byte 33 is the dealer, (3 + position in "NESW") Mod 4, so N, E, S, W give 0,
					' 1, 2, 3. Byte 34 is the index of the matching myVUstr entry. Both are
					' recomputed on each of the 16 passes with the same result.
					Mid(myDealInfo, 33, 1) = Chr(bv1)
					Mid(myDealInfo, 34, 1) = Chr(bv2)
				Next i
			End If
			myDealS = myLine
			' Rows before the first deal write nothing. Later rows that do not start a new deal
			' reach here with myDealInfo already cleared to "", and a Mid statement with an empty
			' replacement writes nothing, so only the row that started deal k fills record k; its
			' deal bytes sit 46 characters into the record.
			If k > 0 Then Mid(myBaronLine, ((k - 1) * 772) + 49, 34) = myDealInfo : myDealInfo = ""
		Next

		If File.Exists(myFileOut) Then
			Kill(myFileOut)
		End If

		myHdl = FreeFile()
		' The whole buffer goes to the freshly created file in one FilePut.
		FileOpen(myHdl, myFileOut, OpenMode.Binary, OpenAccess.Write, OpenShare.Shared) : FilePut(myHdl, myBaronLine)
		FileClose(myHdl)

		svBridgeBaronPPL = myLines
		myRoutine = "successfully out of svBridgeBaronPPL" : Exit Function
' Ignore continues after the failing statement, Retry runs it again, and Abort leaves with the
' current result, which is -1 until the count is stored. Any other button falls out of the Select
' and ends the function.
myErr: theAns = MsgBox(Err.Description & myErrPr & vbCrLf & "Output file:" & myFileOut & vbCrLf & "Deal data:" & myLine & vbCrLf & "Deal number:" & k.ToString, myBTN, "VELTAZO informs error in: " & myRoutine)
		Select Case theAns
			Case MsgBoxResult.Ignore
				Resume Next
			Case MsgBoxResult.Retry
				Resume
			Case MsgBoxResult.Abort
				Exit Function
		End Select
	End Function
	''' <summary>
	''' Writes a 12-byte "CATS" header, then one 150-byte record per new deal, and returns the
	''' number of records.
	''' </summary>
	Public Function svMeadow() As Integer
		Dim iFileHand As Integer
		Dim myLines As Integer, myN As Integer, k As Integer, veltazo As String
		Dim mP1 As Byte, mP2 As Byte, mP3 As Byte, mP4 As Byte
		Dim myResultLine As Integer
		Dim myVU As Byte, Dlr As Byte
		Dim myHead As String = Space(12)
		Dim myBoardInfo As String = Space(150)

		myLines = 0
		Dim myS As String : myS = "ZXCVVB2"
		' Counts rows whose deal text differs from the previous row's. Unlike svBridgeBaronPPL,
		' "?" rows are not skipped; the second pass uses the same test, so the length in the
		' header matches the records written.
		For Each nPBNcls In nPBNco
			Application.DoEvents()
			k = myZeroPBNty() : k = myGetData() : veltazo = nPBNty.PBNdeal
			If (veltazo <> myS) Then myLines += 1
			myS = veltazo
		Next
		myResultLine = myLines * Len(myBoardInfo)
		' Splits the body length, myLines*150, into four bytes from most significant (mP1) to
		' least significant (mP4). With 3 deals, 450 gives mP1=0, mP2=0, mP3=1, mP4=194.
		mP1 = myResultLine \ 2 ^ 24
		myResultLine = CInt(myResultLine - (mP1 * (2 ^ 24)))
		mP2 = myResultLine \ 2 ^ 16
		myResultLine = CInt(myResultLine - (mP2 * (2 ^ 16)))
		mP3 = myResultLine \ 2 ^ 8
		mP4 = CInt(myResultLine - (mP3 * (2 ^ 8)))
		myN = 12 + mP4 + (2 ^ 8) * (mP3 + (2 ^ 8) * (mP2 + (2 ^ 8) * mP1))

		If File.Exists(myFileOut) Then Kill(myFileOut)

		iFileHand = FreeFile()
		FileOpen(iFileHand, myFileOut, OpenMode.Binary)
		myHead = New String(Chr(0), Len(myHead))
		' Header bytes 5–8 carry the body length least significant byte first, between the tags
		' CATS at 1–4 and HAND at 9–12.
		Mid(myHead, 5, 1) = Chr(mP4) : Mid(myHead, 6, 1) = Chr(mP3)
		Mid(myHead, 7, 1) = Chr(mP2) : Mid(myHead, 8, 1) = Chr(mP1)
		veltazo = "CATS" : myLines = Len(veltazo) : Mid(myHead, 1, myLines) = veltazo
		veltazo = "HAND" : myLines = Len(veltazo) : Mid(myHead, 9, myLines) = veltazo
		' In Binary mode the record argument is a byte position, so the header goes at byte 1 and
		' record n at 13+(n-1)*150, directly after it.
		FilePut(iFileHand, myHead, 1)
		myS = "ZXCVVB2"
		myLines = 0
		For Each nPBNcls In nPBNco
			Application.DoEvents()
			k = myZeroPBNty() : k = myGetData() : veltazo = nPBNty.PBNdeal
			If (myS <> veltazo) Then
				' myS takes the deal text before veltazo is reused for tags and the dealer below.
				' Done later, it would store a tag and every row would compare as a new deal.
				myLines += 1 : myS = veltazo
				' Each record starts as 150 NULs with tags at fixed positions: FORM 1, FTXTDECK4
				' 9, INIT 73, BIDS 85, 43PLAY 93, STAT at 103, 111, 119 and 127, LEAD 135, BTXT
				' 143. The 52 card characters fill 21–72.
				myBoardInfo = New String(Chr(0), Len(myBoardInfo))
				veltazo = "FORM" : myResultLine = Len(veltazo) : Mid(myBoardInfo, 1, myResultLine) = veltazo : Mid(myBoardInfo, 5, 1) = Chr(142)
				veltazo = "FTXTDECK4" : myResultLine = Len(veltazo) : Mid(myBoardInfo, 9, myResultLine) = veltazo
				veltazo = "INIT" : myResultLine = Len(veltazo) : Mid(myBoardInfo, 73, myResultLine) = veltazo
				veltazo = "BIDS" : myResultLine = Len(veltazo) : Mid(myBoardInfo, 85, myResultLine) = veltazo : Mid(myBoardInfo, 89, 1) = Chr(2)
				veltazo = "43PLAY" : myResultLine = Len(veltazo) : Mid(myBoardInfo, 93, myResultLine) = veltazo
				veltazo = "STAT" : myResultLine = Len(veltazo) : Mid(myBoardInfo, 103, myResultLine) = veltazo : Mid(myBoardInfo, 111, myResultLine) = veltazo
				Mid(myBoardInfo, 119, myResultLine) = veltazo : Mid(myBoardInfo, 127, myResultLine) = veltazo
				veltazo = "LEAD" : myResultLine = Len(veltazo) : Mid(myBoardInfo, 135, myResultLine) = veltazo
				veltazo = "BTXT" : myResultLine = Len(veltazo) : Mid(myBoardInfo, 143, myResultLine) = veltazo
				veltazo = nPBNty.PBNdealer
				' Maps N, E, S, W to 0–3 as svBridgeBaronPPL does. myDealer and myVuln are not
				' declared here, so they are shared and keep this deal's values afterwards. If no
				' myVUstr entry matches, myVuln keeps whatever it held before.
				myDealer = InStr("NESW", veltazo, CompareMethod.Binary) : Dlr = (myDealer + 3) Mod 4
				veltazo = nPBNty.PBNvulnerable
				For myResultLine = 0 To 3
					If myVUstr(myResultLine) = veltazo Then myVuln = myResultLine
				Next myResultLine
				myVU = myVuln 'should be like this
				' Chr(Asc(CStr(n)) - 48) turns a digit 0–3 back into the byte with that value, so
				' byte 81 holds the dealer and byte 82 the vulnerability index. Bytes 77 and 84
				' hold the constants 4 and 1.
				Mid(myBoardInfo, 77, 1) = Chr(4) : Mid(myBoardInfo, 81, 1) = Chr(Asc(CStr(Dlr)) - 48)
				Mid(myBoardInfo, 82, 1) = Chr(Asc(CStr(myVU)) - 48) : Mid(myBoardInfo, 84, 1) = Chr(1)

				' Converts the PBN deal minus its first two characters, calls mkMeadowCrd, and
				' then copies MeadowCrd into positions 21–72.
				myOK = mkDealToBern(Mid(nPBNty.PBNdeal, 3), True) : myOK = mkMeadowCrd()
				Mid(myBoardInfo, 21, 52) = MeadowCrd
				FilePut(iFileHand, myBoardInfo, 13 + (myLines - 1) * Len(myBoardInfo))
			End If
		Next
		FileClose(iFileHand)
		' Returns the record count. With no On Error handler here, any exception passes to the
		' caller.
		Return (myLines)
	End Function
End Module
