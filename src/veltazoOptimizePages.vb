''' <summary>
''' These tables serve hand-record printing. Each fSetPageDivisionNN fills four arrays indexed by
''' deal count from 1 to 160: iPagesPerA4 for pages needed, iMaxPerA4 for slots in the chosen
''' layout, iUsedPerA4 for slots filled per page, and iDealAmountToPageSizeIndex for the layout
''' index. Every array must accept index 160.
''' </summary>
Public Module veltazoOptimizePages
    ''' <summary>
    ''' When True, each table keeps only the plain division from its first loop, so every count uses
    ''' layout jPI with iPP slots. The hand-tuned overrides are skipped.
    ''' </summary>
    Public bLockToSelection As Boolean
    ''' <summary>
    ''' This flag is read only in the first loop. When True, every page gets iPP used slots instead
    ''' of putting the remainder on the last page. When bLockToSelection is False, the overrides
    ''' rewrite iUsedPerA4 for the counts they list.
    ''' </summary>
    Public bFillFirstPageTotally As Boolean
    Public bMakeEvenOnPage As Boolean
    ''' <summary>
    ''' This builds the division for a layout holding up to 35 deals. iPP is the slots per page and
    ''' jPI the page-size index; neither is changed, although both are passed ByRef. It returns
    ''' False when the user chooses Abort in the error box.
    ''' </summary>
    Public Function fSetPageDivision35(ByRef iPP As Integer, ByRef jPI As Integer) As Boolean
        ' Loop counter shared by the first pass and by every override loop below. Each loop sets
        ' it again from its own start value, so no loop depends on a value left by an earlier one.
        Dim ii As Integer
        ' Holds the page count of the current deal count during the first pass only. The last-page
        ' formula needs it to subtract the full pages before the last. After the loop it still
        ' holds the value for 160, and nothing below reads it.
        Dim iPages As Integer
        ' Any run-time error below jumps to myErrHandler. That includes a division by a zero iPP
        ' and an index past the bounds of an array.
        On Error GoTo myErrHandler
        ' The name is set before any statement that can fail, so the error box title names this
        ' function. A failing statement before this line would show the previous routine's name
        ' instead.
        myRoutine = "fSetPageDivision35"
        ' The result stays False until the final assignment after End If. An error answered with
        ' Abort therefore leaves False. Retry and Ignore both continue in the body, so they can
        ' still reach the True assignment.
        fSetPageDivision35 = False
        
        ' This first pass is the same in every table: a plain split into pages of iPP slots.
        For ii = 1 To 160
            ' The page count, ceil(ii / iPP). With iPP = 35, 70 deals
            ' give 69 \ 35 + 1 = 2 pages and 71 deals give 70 \ 35 + 1 = 3 pages.
            iPages = (ii - 1) \ iPP + 1
            ' The first pass writes this value for each count from 1 to 160, so every entry is
            ' defined even when the overrides are skipped. For iPP = 35, counts 1 to 35 get 1,
            ' counts 36 to 70 get 2, and count 160 gets 5.
            iPagesPerA4(ii) = iPages
            ' Every count starts on the caller's index. Only the override block replaces it, so
            ' with bLockToSelection True the printing code sees jPI for all 160 counts.
            iDealAmountToPageSizeIndex(ii) = jPI
            ' Starts every count at the caller's slot count. It is replaced below for each count
            ' from 1 to 160 when the overrides run.
            iMaxPerA4(ii) = iPP
            ' Worked case with the flag set and iPP = 35: even a single deal records iUsedPerA4(1)
            ' = 35, a full page. The last-page remainder is never computed in that branch.
            If bFillFirstPageTotally = True Then
                ' iPP itself is stored, so a caller passing a larger iPP than the layout holds
                ' gets that larger value here too.
                iUsedPerA4(ii) = iPP
            Else
                ' This is the number of deals left for the last page. For example, 71 - (3 - 1) *
                ' 35 = 1, and every earlier page is full with iPP deals.
                iUsedPerA4(ii) = ii - (iPages - 1) * iPP
            End If
        Next ii
        
        ' Nothing below writes iPagesPerA4, so the page count stays at ceil(count / iPP) from the
        ' first pass. Each iUsedPerA4 value below spreads the deals over that many pages.
        If bLockToSelection = False Then
        
        ' This refreshes iStartView before the overrides. Its result is always True.
        bOK = fStartView()
        
        ' Up to 35 deals fit on one page, so each deal gets its own slot.
        For ii = 1 To 35 : iUsedPerA4(ii) = ii : Next ii
        ' For a single page, iMaxPerA4 takes the smallest layout in the ladder 1, 2, 4, 6, 8, 9,
        ' 12, 15, 16, 18, 20, 24, 28, 32, 35 that holds the count. For example, 10 deals use 12
        ' slots.
        iMaxPerA4(1) = 1 : iMaxPerA4(9) = 9
        ' These pairs each set two unrelated counts on one line, so their order has no effect.
        ' Each index is written once in this block.
        iMaxPerA4(2) = 2 : iMaxPerA4(10) = 12
        iMaxPerA4(3) = 4 : iMaxPerA4(11) = 12
        iMaxPerA4(4) = 4 : iMaxPerA4(12) = 12
        iMaxPerA4(5) = 6 : iMaxPerA4(13) = 15
        iMaxPerA4(6) = 6 : iMaxPerA4(14) = 15
        iMaxPerA4(7) = 8 : iMaxPerA4(15) = 15
        iMaxPerA4(8) = 8 : iMaxPerA4(16) = 16
        ' For 17 to 24 deals the ladder offers 18, 20 and 24. For example, 19 deals exceed 18 and
        ' take 20, and 21 deals exceed 20 and take 24.
        iMaxPerA4(17) = 18 : iMaxPerA4(21) = 24
        iMaxPerA4(18) = 18 : iMaxPerA4(22) = 24
        iMaxPerA4(19) = 20 : iMaxPerA4(23) = 24
        iMaxPerA4(20) = 20 : iMaxPerA4(24) = 24
        ' 25 to 28 deals fit the 28-slot layout. 29 deals are one too many for 28 and so take 32.
        iMaxPerA4(25) = 28 : iMaxPerA4(29) = 32
        iMaxPerA4(26) = 28 : iMaxPerA4(30) = 32
        iMaxPerA4(27) = 28 : iMaxPerA4(31) = 32
        iMaxPerA4(28) = 28 : iMaxPerA4(32) = 32
        ' 33 to 35 deals reach the top step of this table's ladder, 35 slots. This is why 36 deals
        ' need a second page.
        iMaxPerA4(33) = 35 : iMaxPerA4(35) = 35
        iMaxPerA4(34) = 35
        ' From 36 deals on, the deals are spread over the pages of the first pass. 36 deals take
        ' ceil(36 / 35) = 2 pages of 18 slots each.
        iMaxPerA4(36) = 18 : iUsedPerA4(36) = 18
        ' Worked case: 37 deals on ceil(37 / 35) = 2 pages with 19 used slots each give 2 * 19 =
        ' 38 places, so the 20-slot layout is chosen to hold 19.
        iMaxPerA4(37) = 20 : iUsedPerA4(37) = 19
        iMaxPerA4(38) = 20 : iUsedPerA4(38) = 19
        ' 39 deals use 20 slots on each of 2 pages, 2 * 20 = 40. That fills the 20-slot layout
        ' exactly at 40 deals.
        iMaxPerA4(39) = 20 : iUsedPerA4(39) = 20
        iMaxPerA4(40) = 20 : iUsedPerA4(40) = 20
        ' 41 deals take 2 pages, and 21 used slots per page give room for 42 on a 24-slot layout.
        iMaxPerA4(41) = 24 : iUsedPerA4(41) = 21
        iMaxPerA4(42) = 24 : iUsedPerA4(42) = 21
        iMaxPerA4(43) = 24 : iUsedPerA4(43) = 22
        iMaxPerA4(44) = 24 : iUsedPerA4(44) = 24
        iMaxPerA4(45) = 24 : iUsedPerA4(45) = 23
        iMaxPerA4(46) = 24 : iUsedPerA4(46) = 23
        iMaxPerA4(47) = 24 : iUsedPerA4(47) = 24
        iMaxPerA4(48) = 24 : iUsedPerA4(48) = 24
        ' 49 deals still take 2 pages. 25 used slots per page give 50 places, which passes 24, so
        ' the 28-slot layout is chosen.
        iMaxPerA4(49) = 28 : iUsedPerA4(49) = 25
        iMaxPerA4(50) = 28 : iUsedPerA4(50) = 25
        iMaxPerA4(51) = 28 : iUsedPerA4(51) = 26
        iMaxPerA4(52) = 28 : iUsedPerA4(52) = 28
        iMaxPerA4(53) = 28 : iUsedPerA4(53) = 27
        iMaxPerA4(54) = 28 : iUsedPerA4(54) = 27
        iMaxPerA4(55) = 28 : iUsedPerA4(55) = 28
        iMaxPerA4(56) = 28 : iUsedPerA4(56) = 28
        ' 57 deals on 2 pages need at least 29 per page, since 2 * 28 = 56 is one short. That
        ' moves the layout up to 32 slots.
        iMaxPerA4(57) = 32 : iUsedPerA4(57) = 29
        iMaxPerA4(58) = 32 : iUsedPerA4(58) = 29
        iMaxPerA4(59) = 32 : iUsedPerA4(59) = 30
        iMaxPerA4(60) = 32 : iUsedPerA4(60) = 30
        iMaxPerA4(61) = 32 : iUsedPerA4(61) = 31
        iMaxPerA4(62) = 32 : iUsedPerA4(62) = 31
        iMaxPerA4(63) = 32: iUsedPerA4(63) = 32
        iMaxPerA4(64) = 32: iUsedPerA4(64) = 32
        ' 65 deals on 2 pages need 33 per page, since 2 * 32 = 64 is too few. This is the first
        ' use of 35 slots for two-page counts.
        iMaxPerA4(65) = 35 : iUsedPerA4(65) = 33
        iMaxPerA4(66) = 35 : iUsedPerA4(66) = 33
        iMaxPerA4(67) = 35 : iUsedPerA4(67) = 35
        iMaxPerA4(68) = 35 : iUsedPerA4(68) = 34
        iMaxPerA4(69) = 35 : iUsedPerA4(69) = 35
        ' 70 deals are exactly 2 * 35, the largest count that still fits on two pages of this
        ' table.
        iMaxPerA4(70) = 35 : iUsedPerA4(70) = 35
        ' 71 deals need 3 pages, so the layout drops back to 24 slots: 3 * 24 = 72.
        iMaxPerA4(71) = 24 : iUsedPerA4(71) = 24
        iMaxPerA4(72) = 24 : iUsedPerA4(72) = 24
        ' 73 deals take ceil(73 / 35) = 3 pages. 25 used slots give 3 * 25 = 75 places, one step
        ' above the 24-slot rows for 71 and 72.
        iMaxPerA4(73) = 28 : iUsedPerA4(73) = 25
        iMaxPerA4(74) = 28 : iUsedPerA4(74) = 25
        iMaxPerA4(75) = 28 : iUsedPerA4(75) = 25
        iMaxPerA4(76) = 28 : iUsedPerA4(76) = 26
        iMaxPerA4(77) = 28 : iUsedPerA4(77) = 26
        iMaxPerA4(78) = 28 : iUsedPerA4(78) = 26
        iMaxPerA4(79) = 28 : iUsedPerA4(79) = 28
        iMaxPerA4(80) = 28 : iUsedPerA4(80) = 28
        ' 81 deals on 3 pages of 27 used slots give exactly 3 * 27 = 81, still inside the 28-slot
        ' layout.
        iMaxPerA4(81) = 28 : iUsedPerA4(81) = 27
        iMaxPerA4(82) = 28 : iUsedPerA4(82) = 28
        iMaxPerA4(83) = 28 : iUsedPerA4(83) = 28
        iMaxPerA4(84) = 28 : iUsedPerA4(84) = 28
        ' 85 deals need 29 per page, since 3 * 28 = 84 is one short. That selects the 32-slot
        ' layout.
        iMaxPerA4(85) = 32 : iUsedPerA4(85) = 29
        iMaxPerA4(86) = 32 : iUsedPerA4(86) = 29
        iMaxPerA4(87) = 32 : iUsedPerA4(87) = 29
        iMaxPerA4(88) = 32 : iUsedPerA4(88) = 30
        iMaxPerA4(89) = 32 : iUsedPerA4(89) = 30
        iMaxPerA4(90) = 32 : iUsedPerA4(90) = 30
        iMaxPerA4(91) = 32 : iUsedPerA4(91) = 31
        iMaxPerA4(92) = 32 : iUsedPerA4(92) = 31
        iMaxPerA4(93) = 32 : iUsedPerA4(93) = 31
        iMaxPerA4(94) = 32 : iUsedPerA4(94) = 32
        iMaxPerA4(95) = 32 : iUsedPerA4(95) = 32
        iMaxPerA4(96) = 32 : iUsedPerA4(96) = 32
        ' 97 deals need 33 per page, since 3 * 32 = 96 is one short. That moves the layout to 35
        ' slots.
        iMaxPerA4(97) = 35 : iUsedPerA4(97) = 33
        iMaxPerA4(98) = 35 : iUsedPerA4(98) = 33
        iMaxPerA4(99) = 35 : iUsedPerA4(99) = 33
        iMaxPerA4(100) = 35 : iUsedPerA4(100) = 34
        iMaxPerA4(101) = 35 : iUsedPerA4(101) = 34
        iMaxPerA4(102) = 35 : iUsedPerA4(102) = 34
        iMaxPerA4(103) = 35 : iUsedPerA4(103) = 35
        iMaxPerA4(104) = 35 : iUsedPerA4(104) = 35
        ' With 105 = 3 * 35, this is the last three-page count; 106 deals give (106 - 1) \ 35 + 1
        ' = 4 pages in the first pass.
        iMaxPerA4(105) = 35 : iUsedPerA4(105) = 35
        ' 106 deals take 4 pages; 27 used slots per page hold 108 on 28-slot layouts.
        iMaxPerA4(106) = 28 : iUsedPerA4(106) = 27
        iMaxPerA4(107) = 28 : iUsedPerA4(107) = 27
        iMaxPerA4(108) = 28 : iUsedPerA4(108) = 27
        ' From 109 deals, 28 used slots per page give 4 * 28 = 112 places, the most the 28-slot
        ' layout holds on four pages.
        iMaxPerA4(109) = 28 : iUsedPerA4(109) = 28
        iMaxPerA4(110) = 28 : iUsedPerA4(110) = 28
        iMaxPerA4(111) = 28 : iUsedPerA4(111) = 28
        iMaxPerA4(112) = 28 : iUsedPerA4(112) = 28
        ' 113 deals exceed 4 * 28 = 112, so 29 per page are used, 4 * 29 = 116, on the 32-slot
        ' layout.
        iMaxPerA4(113) = 32 : iUsedPerA4(113) = 29
        iMaxPerA4(114) = 32 : iUsedPerA4(114) = 29
        iMaxPerA4(115) = 32 : iUsedPerA4(115) = 29
        iMaxPerA4(116) = 32 : iUsedPerA4(116) = 29
        iMaxPerA4(117) = 32 : iUsedPerA4(117) = 30
        iMaxPerA4(118) = 32 : iUsedPerA4(118) = 30
        iMaxPerA4(119) = 32 : iUsedPerA4(119) = 30
        iMaxPerA4(120) = 32 : iUsedPerA4(120) = 30
        iMaxPerA4(121) = 32 : iUsedPerA4(121) = 31
        iMaxPerA4(122) = 32 : iUsedPerA4(122) = 31
        iMaxPerA4(123) = 32 : iUsedPerA4(123) = 31
        iMaxPerA4(124) = 32 : iUsedPerA4(124) = 31
        iMaxPerA4(125) = 32 : iUsedPerA4(125) = 32
        iMaxPerA4(126) = 32 : iUsedPerA4(126) = 32
        iMaxPerA4(127) = 32 : iUsedPerA4(127) = 32
        iMaxPerA4(128) = 32 : iUsedPerA4(128) = 32
        ' 129 deals exceed 4 * 32 = 128, so 33 per page are used on the 35-slot layout, 4 * 33 =
        ' 132.
        iMaxPerA4(129) = 35 : iUsedPerA4(129) = 33
        iMaxPerA4(130) = 35 : iUsedPerA4(130) = 33
        iMaxPerA4(131) = 35 : iUsedPerA4(131) = 33
        iMaxPerA4(132) = 35 : iUsedPerA4(132) = 33
        iMaxPerA4(133) = 35 : iUsedPerA4(133) = 34
        iMaxPerA4(134) = 35 : iUsedPerA4(134) = 34
        iMaxPerA4(135) = 35 : iUsedPerA4(135) = 34
        iMaxPerA4(136) = 35 : iUsedPerA4(136) = 34
        iMaxPerA4(137) = 35 : iUsedPerA4(137) = 35
        iMaxPerA4(138) = 35 : iUsedPerA4(138) = 35
        iMaxPerA4(139) = 35 : iUsedPerA4(139) = 35
        ' 140 = 4 * 35 is the last four-page count. From 141 the first pass gives 5 pages, which
        ' the next block relies on.
        iMaxPerA4(140) = 35 : iUsedPerA4(140) = 35
        ' 141 deals take 5 pages; 29 used slots per page hold 145 on 32-slot layouts.
        iMaxPerA4(141) = 32 : iUsedPerA4(141) = 29
        iMaxPerA4(142) = 32 : iUsedPerA4(142) = 29
        iMaxPerA4(143) = 32 : iUsedPerA4(143) = 29
        iMaxPerA4(144) = 32 : iUsedPerA4(144) = 29
        iMaxPerA4(145) = 32 : iUsedPerA4(145) = 29
        ' 146 deals on 5 pages need 30 per page, since 5 * 29 = 145 is one short.
        iMaxPerA4(146) = 32 : iUsedPerA4(146) = 30
        iMaxPerA4(147) = 32 : iUsedPerA4(147) = 30
        iMaxPerA4(148) = 32 : iUsedPerA4(148) = 30
        iMaxPerA4(149) = 32 : iUsedPerA4(149) = 30
        iMaxPerA4(150) = 32 : iUsedPerA4(150) = 30
        ' 151 deals need 31 per page, since 5 * 30 = 150 is one short. 5 * 31 = 155 covers up to
        ' 155.
        iMaxPerA4(151) = 32 : iUsedPerA4(151) = 31
        iMaxPerA4(152) = 32 : iUsedPerA4(152) = 31
        iMaxPerA4(153) = 32 : iUsedPerA4(153) = 31
        iMaxPerA4(154) = 32 : iUsedPerA4(154) = 31
        iMaxPerA4(155) = 32 : iUsedPerA4(155) = 31
        ' From 156 deals, 32 per page give 5 * 32 = 160, which covers the highest count the arrays
        ' accept.
        iMaxPerA4(156) = 32 : iUsedPerA4(156) = 32
        iMaxPerA4(157) = 32 : iUsedPerA4(157) = 32
        iMaxPerA4(158) = 32 : iUsedPerA4(158) = 32
        iMaxPerA4(159) = 32 : iUsedPerA4(159) = 32
        ' 160 is the last index written. An array declared with a smaller upper bound would raise
        ' an error here and open the error box.
        iMaxPerA4(160) = 32 : iUsedPerA4(160) = 32
        
        ' The page-size index is the position of a layout in the ladder: 0 = 1 slot, 6 = 12, 9 =
        ' 18, 11 = 24, 12 = 28, 13 = 32, 14 = 35. For example, 36 deals use 18 slots and index 9.
        iDealAmountToPageSizeIndex(1) = 0
        ' Each index must agree with the iMaxPerA4 value set above for the same count. Changing
        ' one without the other would pair a layout index with a different slot count.
        iDealAmountToPageSizeIndex(2) = 1
        iDealAmountToPageSizeIndex(3) = 2
        iDealAmountToPageSizeIndex(4) = 2
        iDealAmountToPageSizeIndex(5) = 3
        iDealAmountToPageSizeIndex(6) = 3
        iDealAmountToPageSizeIndex(7) = 4
        iDealAmountToPageSizeIndex(8) = 4
        iDealAmountToPageSizeIndex(9) = 5
        iDealAmountToPageSizeIndex(10) = 6
        iDealAmountToPageSizeIndex(11) = 6
        iDealAmountToPageSizeIndex(12) = 6
        iDealAmountToPageSizeIndex(13) = 7
        iDealAmountToPageSizeIndex(14) = 7
        iDealAmountToPageSizeIndex(15) = 7
        iDealAmountToPageSizeIndex(16) = 8
        ' 16 deals use the 16-slot layout at index 8, while 17 and 18 move to the 18-slot layout
        ' at index 9.
        iDealAmountToPageSizeIndex(17) = 9
        iDealAmountToPageSizeIndex(18) = 9
        iDealAmountToPageSizeIndex(19) = 10
        iDealAmountToPageSizeIndex(20) = 10
        iDealAmountToPageSizeIndex(21) = 11
        iDealAmountToPageSizeIndex(22) = 11
        iDealAmountToPageSizeIndex(23) = 11
        iDealAmountToPageSizeIndex(24) = 11
        ' 25 to 28 deals map to index 12, the 28-slot layout, matching iMaxPerA4 for these counts.
        iDealAmountToPageSizeIndex(25) = 12
        iDealAmountToPageSizeIndex(26) = 12
        iDealAmountToPageSizeIndex(27) = 12
        iDealAmountToPageSizeIndex(28) = 12
        iDealAmountToPageSizeIndex(29) = 13
        iDealAmountToPageSizeIndex(30) = 13
        iDealAmountToPageSizeIndex(31) = 13
        iDealAmountToPageSizeIndex(32) = 13
        ' 33 to 35 are the only single-page counts on index 14, the 35-slot step this table
        ' allows.
        iDealAmountToPageSizeIndex(33) = 14
        iDealAmountToPageSizeIndex(34) = 14
        iDealAmountToPageSizeIndex(35) = 14
        ' 36 drops back to index 9 because two pages of 18 slots replace the single 35-slot page.
        ' 37 to 40 then take index 10 for 20 slots.
        iDealAmountToPageSizeIndex(36) = 9
        iDealAmountToPageSizeIndex(37) = 10
        iDealAmountToPageSizeIndex(38) = 10
        iDealAmountToPageSizeIndex(39) = 10
        iDealAmountToPageSizeIndex(40) = 10
        ' Each ranged loop gives a block of counts one index, that of the block's iMaxPerA4.
        For ii = 41 To 48
            iDealAmountToPageSizeIndex(ii) = 11
        Next ii
        For ii = 49 To 56
            iDealAmountToPageSizeIndex(ii) = 12
        Next ii
        ' 57 to 64 map to index 13 for the 32-slot rows. 65 to 70 then move to 14 for 35 slots.
        For ii = 57 To 64
            iDealAmountToPageSizeIndex(ii) = 13
        Next ii
        For ii = 65 To 70
            iDealAmountToPageSizeIndex(ii) = 14
        Next ii
        ' 71 and 72 are the only three-page counts on index 11, because only they use the 24-slot
        ' layout in the rows above.
        iDealAmountToPageSizeIndex(71) = 11
        iDealAmountToPageSizeIndex(72) = 11
        For ii = 73 To 84
            iDealAmountToPageSizeIndex(ii) = 12
        Next ii
        For ii = 85 To 96
            iDealAmountToPageSizeIndex(ii) = 13
        Next ii
        ' 97 to 105 take index 14 because their rows use 35 slots. 106 to 112 step back to index
        ' 12 for the four-page 28-slot rows.
        For ii = 97 To 105
            iDealAmountToPageSizeIndex(ii) = 14
        Next ii
        For ii = 106 To 112
            iDealAmountToPageSizeIndex(ii) = 12
        Next ii
        For ii = 113 To 128
            iDealAmountToPageSizeIndex(ii) = 13
        Next ii
        For ii = 129 To 140
            iDealAmountToPageSizeIndex(ii) = 14
        Next ii
        ' Every five-page count from 141 to 160 uses 32 slots above, so one loop gives them all
        ' index 13.
        For ii = 141 To 160
            iDealAmountToPageSizeIndex(ii) = 13
        Next ii
        
        End If
    
    ' Reached on the normal path and also after Retry or Ignore from the handler, so a call that
    ' met an error can still return True.
    fSetPageDivision35 = True
    
    ' The success text replaces the routine name. Any later error box that uses myRoutine before
    ' it is set again shows this text in its title.
    myRoutine = "successfully out of fSetPageDivision35"
    ' Leaves before the handler label, so the handler runs only when On Error jumps to it.
    Exit Function
' Abort leaves with the return value set so far. Retry runs the failing statement again, so a
' lasting fault brings the box back every time. Ignore continues with the next statement.
myErrHandler:
      ' The message is Err.Description followed by myErrPr, with buttons given by myBTN. The
      ' answer goes into theAns, which the Select Case tests.
      theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
      ' Any answer other than Abort, Retry or Ignore falls through to End Function with the
      ' current return value.
      Select Case theAns
          Case vbAbort: Exit Function
          Case vbRetry: Resume
          ' Resume Next skips the failing assignment, so that array element keeps whatever value
          ' it held before. With iPP = 0, each of the 160 first-pass divisions fails, so the box
          ' appears once per count.
          Case vbIgnore: Resume Next
      End Select
      
End Function
''' <summary>
''' This builds the division for a layout holding up to 32 deals, with the same first pass, override
''' scheme and error box as the 35 table. It returns False when the user chooses Abort.
''' </summary>
Public Function fSetPageDivision32(ByRef iPP As Integer, ByRef jPI As Integer) As Boolean
    Dim ii As Integer
    Dim iPages As Integer
    ' The result is set to False here, before On Error is enabled; nothing between can fail. Only
    ' the assignment after End If makes it True.
    fSetPageDivision32 = False
    On Error GoTo myErrHandler
    ' Names this table in the title of any error box raised below.
    myRoutine = "fSetPageDivision32"
        
    For ii = 1 To 160
        ' With iPP = 32, 64 deals give 63 \ 32 + 1 = 2 pages and 65 deals give 64 \ 32 + 1 = 3
        ' pages. The overrides below assume these page counts.
        iPages = (ii - 1) \ iPP + 1
        iPagesPerA4(ii) = iPages
        iDealAmountToPageSizeIndex(ii) = jPI
        iMaxPerA4(ii) = iPP
        If bFillFirstPageTotally = True Then
            iUsedPerA4(ii) = iPP
        Else
            ' For 65 deals the last page holds 65 - (3 - 1) * 32 = 1 deal, and the two earlier
            ' pages hold 32 each.
            iUsedPerA4(ii) = ii - (iPages - 1) * iPP
        End If
    Next ii
    
    ' When this is True, control goes straight to the True assignment. Every count keeps the plain
    ' split and jPI.
    If bLockToSelection = False Then
    
    ' iStartView is rewritten with the same fixed values on every unlocked call, before any
    ' override.
    bOK = fStartView()
    
    ' Up to 32 deals fit on one page. iMaxPerA4 follows the same ladder, capped at 32.
    For ii = 1 To 32 : iUsedPerA4(ii) = ii : Next ii
    ' Single-page counts use the same ladder as the 35 table. Only the top step differs.
    iMaxPerA4(1) = 1 : iMaxPerA4(9) = 9
    iMaxPerA4(2) = 2 : iMaxPerA4(10) = 12
    iMaxPerA4(3) = 4 : iMaxPerA4(11) = 12
    iMaxPerA4(4) = 4 : iMaxPerA4(12) = 12
    iMaxPerA4(5) = 6 : iMaxPerA4(13) = 15
    iMaxPerA4(6) = 6 : iMaxPerA4(14) = 15
    iMaxPerA4(7) = 8 : iMaxPerA4(15) = 15
    iMaxPerA4(8) = 8 : iMaxPerA4(16) = 16
    iMaxPerA4(17) = 18 : iMaxPerA4(21) = 24
    iMaxPerA4(18) = 18 : iMaxPerA4(22) = 24
    iMaxPerA4(19) = 20 : iMaxPerA4(23) = 24
    iMaxPerA4(20) = 20 : iMaxPerA4(24) = 24
    ' 29 to 32 deals use 32 slots, the largest layout here. This table has no 35-slot step, so 33
    ' deals already start a second page.
    iMaxPerA4(25) = 28 : iMaxPerA4(29) = 32
    iMaxPerA4(26) = 28 : iMaxPerA4(30) = 32
    iMaxPerA4(27) = 28 : iMaxPerA4(31) = 32
    iMaxPerA4(28) = 28 : iMaxPerA4(32) = 32
    ' 33 deals need ceil(33 / 32) = 2 pages, so 18 slots are used on each: 2 * 18 = 36.
    iMaxPerA4(33) = 18 : iUsedPerA4(33) = 18
    iMaxPerA4(34) = 18 : iUsedPerA4(34) = 18
    iMaxPerA4(35) = 18 : iUsedPerA4(35) = 18
    iMaxPerA4(36) = 18 : iUsedPerA4(36) = 18
    ' 37 deals on 2 pages need 19 per page, since 2 * 18 = 36 is one short. That picks the 20-slot
    ' layout.
    iMaxPerA4(37) = 20 : iUsedPerA4(37) = 19
    iMaxPerA4(38) = 20 : iUsedPerA4(38) = 19
    iMaxPerA4(39) = 20 : iUsedPerA4(39) = 20
    iMaxPerA4(40) = 20 : iUsedPerA4(40) = 20
    ' 41 deals need 21 per page, since 2 * 20 = 40 is one short. 2 * 21 = 42 on the 24-slot
    ' layout.
    iMaxPerA4(41) = 24 : iUsedPerA4(41) = 21
    iMaxPerA4(42) = 24 : iUsedPerA4(42) = 21
    iMaxPerA4(43) = 24 : iUsedPerA4(43) = 22
    iMaxPerA4(44) = 24 : iUsedPerA4(44) = 24
    iMaxPerA4(45) = 24 : iUsedPerA4(45) = 23
    iMaxPerA4(46) = 24 : iUsedPerA4(46) = 23
    iMaxPerA4(47) = 24 : iUsedPerA4(47) = 24
    iMaxPerA4(48) = 24 : iUsedPerA4(48) = 24
    ' 49 deals need 25 per page, since 2 * 24 = 48 is one short, so the 28-slot layout is chosen.
    iMaxPerA4(49) = 28 : iUsedPerA4(49) = 25
    iMaxPerA4(50) = 28 : iUsedPerA4(50) = 25
    iMaxPerA4(51) = 28 : iUsedPerA4(51) = 26
    iMaxPerA4(52) = 28 : iUsedPerA4(52) = 28
    iMaxPerA4(53) = 28 : iUsedPerA4(53) = 27
    iMaxPerA4(54) = 28 : iUsedPerA4(54) = 27
    iMaxPerA4(55) = 28 : iUsedPerA4(55) = 28
    iMaxPerA4(56) = 28 : iUsedPerA4(56) = 28
    ' 57 deals need 29 per page, since 2 * 28 = 56 is one short. This moves to 32 slots, which
    ' holds up to 64 on two pages.
    iMaxPerA4(57) = 32 : iUsedPerA4(57) = 29
    iMaxPerA4(58) = 32 : iUsedPerA4(58) = 29
    iMaxPerA4(59) = 32 : iUsedPerA4(59) = 30
    iMaxPerA4(60) = 32 : iUsedPerA4(60) = 30
    iMaxPerA4(61) = 32 : iUsedPerA4(61) = 31
    iMaxPerA4(62) = 32 : iUsedPerA4(62) = 31
    iMaxPerA4(63) = 32 : iUsedPerA4(63) = 32
    ' 64 = 2 * 32 is the last two-page count. 65 begins the three-page rows below.
    iMaxPerA4(64) = 32 : iUsedPerA4(64) = 32
    ' 65 deals take 3 pages; 22 used slots per page hold 66 on 24-slot layouts.
    iMaxPerA4(65) = 24 : iUsedPerA4(65) = 22
    iMaxPerA4(66) = 24 : iUsedPerA4(66) = 22
    iMaxPerA4(67) = 24 : iUsedPerA4(67) = 23
    iMaxPerA4(68) = 24 : iUsedPerA4(68) = 23
    iMaxPerA4(69) = 24 : iUsedPerA4(69) = 23
    iMaxPerA4(70) = 24 : iUsedPerA4(70) = 24
    iMaxPerA4(71) = 24 : iUsedPerA4(71) = 24
    iMaxPerA4(72) = 24 : iUsedPerA4(72) = 24
    ' 73 deals exceed 3 * 24 = 72, so 25 per page are used, 3 * 25 = 75, on the 28-slot layout.
    iMaxPerA4(73) = 28 : iUsedPerA4(73) = 25
    iMaxPerA4(74) = 28 : iUsedPerA4(74) = 25
    iMaxPerA4(75) = 28 : iUsedPerA4(75) = 25
    iMaxPerA4(76) = 28 : iUsedPerA4(76) = 26
    iMaxPerA4(77) = 28 : iUsedPerA4(77) = 26
    iMaxPerA4(78) = 28 : iUsedPerA4(78) = 26
    iMaxPerA4(79) = 28 : iUsedPerA4(79) = 28
    iMaxPerA4(80) = 28 : iUsedPerA4(80) = 28
    iMaxPerA4(81) = 28 : iUsedPerA4(81) = 27
    iMaxPerA4(82) = 28 : iUsedPerA4(82) = 28
    iMaxPerA4(83) = 28 : iUsedPerA4(83) = 28
    iMaxPerA4(84) = 28 : iUsedPerA4(84) = 28
    ' 85 deals exceed 3 * 28 = 84, so 29 per page give 87 on the 32-slot layout.
    iMaxPerA4(85) = 32 : iUsedPerA4(85) = 29
    iMaxPerA4(86) = 32 : iUsedPerA4(86) = 29
    iMaxPerA4(87) = 32 : iUsedPerA4(87) = 29
    iMaxPerA4(88) = 32 : iUsedPerA4(88) = 30
    iMaxPerA4(89) = 32 : iUsedPerA4(89) = 30
    iMaxPerA4(90) = 32 : iUsedPerA4(90) = 30
    iMaxPerA4(91) = 32 : iUsedPerA4(91) = 31
    iMaxPerA4(92) = 32 : iUsedPerA4(92) = 31
    iMaxPerA4(93) = 32 : iUsedPerA4(93) = 31
    iMaxPerA4(94) = 32 : iUsedPerA4(94) = 32
    iMaxPerA4(95) = 32 : iUsedPerA4(95) = 32
    ' 96 = 3 * 32 is the last three-page count here. 97 deals give (97 - 1) \ 32 + 1 = 4 pages.
    iMaxPerA4(96) = 32 : iUsedPerA4(96) = 32
    ' 97 deals on 4 pages need 25 per page, since 4 * 24 = 96 is one short. So the layout drops
    ' back from 32 to 28 slots.
    iMaxPerA4(97) = 28 : iUsedPerA4(97) = 25
    iMaxPerA4(98) = 28 : iUsedPerA4(98) = 25
    iMaxPerA4(99) = 28 : iUsedPerA4(99) = 25
    iMaxPerA4(100) = 28 : iUsedPerA4(100) = 28
    iMaxPerA4(101) = 28 : iUsedPerA4(101) = 26
    iMaxPerA4(102) = 28 : iUsedPerA4(102) = 26
    iMaxPerA4(103) = 28 : iUsedPerA4(103) = 26
    iMaxPerA4(104) = 28 : iUsedPerA4(104) = 26
    iMaxPerA4(105) = 28 : iUsedPerA4(105) = 27
    iMaxPerA4(106) = 28 : iUsedPerA4(106) = 27
    iMaxPerA4(107) = 28 : iUsedPerA4(107) = 27
    iMaxPerA4(108) = 28 : iUsedPerA4(108) = 27
    iMaxPerA4(109) = 28 : iUsedPerA4(109) = 28
    iMaxPerA4(110) = 28 : iUsedPerA4(110) = 28
    iMaxPerA4(111) = 28 : iUsedPerA4(111) = 28
    iMaxPerA4(112) = 28 : iUsedPerA4(112) = 28
    ' 113 deals exceed 4 * 28 = 112, so the layout rises to 32 slots with 29 per page, 4 * 29 =
    ' 116.
    iMaxPerA4(113) = 32 : iUsedPerA4(113) = 29
    iMaxPerA4(114) = 32 : iUsedPerA4(114) = 29
    iMaxPerA4(115) = 32 : iUsedPerA4(115) = 29
    iMaxPerA4(116) = 32 : iUsedPerA4(116) = 32
    iMaxPerA4(117) = 32 : iUsedPerA4(117) = 30
    iMaxPerA4(118) = 32 : iUsedPerA4(118) = 30
    iMaxPerA4(119) = 32 : iUsedPerA4(119) = 30
    iMaxPerA4(120) = 32 : iUsedPerA4(120) = 30
    iMaxPerA4(121) = 32 : iUsedPerA4(121) = 31
    iMaxPerA4(122) = 32 : iUsedPerA4(122) = 31
    iMaxPerA4(123) = 32 : iUsedPerA4(123) = 31
    iMaxPerA4(124) = 32 : iUsedPerA4(124) = 31
    iMaxPerA4(125) = 32 : iUsedPerA4(125) = 32
    iMaxPerA4(126) = 32 : iUsedPerA4(126) = 32
    iMaxPerA4(127) = 32 : iUsedPerA4(127) = 32
    ' 128 = 4 * 32 ends the four-page rows. The five-page rows start at 129 with the 28-slot
    ' layout.
    iMaxPerA4(128) = 32 : iUsedPerA4(128) = 32
    ' 129 deals take 5 pages; 26 used slots per page hold 130 on 28-slot layouts.
    iMaxPerA4(129) = 28 : iUsedPerA4(129) = 26
    iMaxPerA4(130) = 28 : iUsedPerA4(130) = 26
    iMaxPerA4(131) = 28 : iUsedPerA4(131) = 27
    iMaxPerA4(132) = 28 : iUsedPerA4(132) = 27
    iMaxPerA4(133) = 28 : iUsedPerA4(133) = 27
    iMaxPerA4(134) = 28 : iUsedPerA4(134) = 27
    iMaxPerA4(135) = 28 : iUsedPerA4(135) = 27
    iMaxPerA4(136) = 28 : iUsedPerA4(136) = 28
    iMaxPerA4(137) = 28 : iUsedPerA4(137) = 28
    iMaxPerA4(138) = 28 : iUsedPerA4(138) = 28
    iMaxPerA4(139) = 28 : iUsedPerA4(139) = 28
    iMaxPerA4(140) = 28 : iUsedPerA4(140) = 28
    ' 141 deals exceed 5 * 28 = 140, so 29 per page on the 32-slot layout give 5 * 29 = 145.
    iMaxPerA4(141) = 32 : iUsedPerA4(141) = 29
    iMaxPerA4(142) = 32 : iUsedPerA4(142) = 29
    iMaxPerA4(143) = 32 : iUsedPerA4(143) = 29
    iMaxPerA4(144) = 32 : iUsedPerA4(144) = 32
    iMaxPerA4(145) = 32 : iUsedPerA4(145) = 29
    iMaxPerA4(146) = 32 : iUsedPerA4(146) = 30
    iMaxPerA4(147) = 32 : iUsedPerA4(147) = 30
    iMaxPerA4(148) = 32 : iUsedPerA4(148) = 30
    iMaxPerA4(149) = 32 : iUsedPerA4(149) = 30
    iMaxPerA4(150) = 32 : iUsedPerA4(150) = 30
    iMaxPerA4(151) = 32 : iUsedPerA4(151) = 31
    iMaxPerA4(152) = 32 : iUsedPerA4(152) = 31
    iMaxPerA4(153) = 32 : iUsedPerA4(153) = 31
    iMaxPerA4(154) = 32 : iUsedPerA4(154) = 31
    iMaxPerA4(155) = 32 : iUsedPerA4(155) = 31
    iMaxPerA4(156) = 32 : iUsedPerA4(156) = 32
    iMaxPerA4(157) = 32 : iUsedPerA4(157) = 32
    iMaxPerA4(158) = 32 : iUsedPerA4(158) = 32
    iMaxPerA4(159) = 32 : iUsedPerA4(159) = 32
    ' 160 = 5 * 32, so the 32-slot layout covers the top count exactly.
    iMaxPerA4(160) = 32 : iUsedPerA4(160) = 32
    
    ' Single-page counts take the same indexes as in the 35 table up to 32. There is no entry for
    ' index 14 because no count here uses 35 slots.
    iDealAmountToPageSizeIndex(1) = 0
    iDealAmountToPageSizeIndex(2) = 1
    iDealAmountToPageSizeIndex(3) = 2
    iDealAmountToPageSizeIndex(4) = 2
    iDealAmountToPageSizeIndex(5) = 3
    iDealAmountToPageSizeIndex(6) = 3
    iDealAmountToPageSizeIndex(7) = 4
    iDealAmountToPageSizeIndex(8) = 4
    ' Index 5, the 9-slot step, is given only to 9 deals in this table.
    iDealAmountToPageSizeIndex(9) = 5
    iDealAmountToPageSizeIndex(10) = 6
    iDealAmountToPageSizeIndex(11) = 6
    iDealAmountToPageSizeIndex(12) = 6
    iDealAmountToPageSizeIndex(13) = 7
    iDealAmountToPageSizeIndex(14) = 7
    iDealAmountToPageSizeIndex(15) = 7
    iDealAmountToPageSizeIndex(16) = 8
    iDealAmountToPageSizeIndex(17) = 9
    iDealAmountToPageSizeIndex(18) = 9
    iDealAmountToPageSizeIndex(19) = 10
    iDealAmountToPageSizeIndex(20) = 10
    iDealAmountToPageSizeIndex(21) = 11
    iDealAmountToPageSizeIndex(22) = 11
    iDealAmountToPageSizeIndex(23) = 11
    iDealAmountToPageSizeIndex(24) = 11
    iDealAmountToPageSizeIndex(25) = 12
    iDealAmountToPageSizeIndex(26) = 12
    iDealAmountToPageSizeIndex(27) = 12
    iDealAmountToPageSizeIndex(28) = 12
    iDealAmountToPageSizeIndex(29) = 13
    iDealAmountToPageSizeIndex(30) = 13
    iDealAmountToPageSizeIndex(31) = 13
    iDealAmountToPageSizeIndex(32) = 13
    ' Beyond one page, the index again names the layout used. For example, 33 to 36 deals use 18
    ' slots and index 9. Later loops overwrite earlier ones where their ranges meet.
    For ii = 33 To 36 : iDealAmountToPageSizeIndex(ii) = 9 : Next ii
    For ii = 37 To 40 : iDealAmountToPageSizeIndex(ii) = 10 : Next ii
    For ii = 41 To 48 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    For ii = 49 To 56 : iDealAmountToPageSizeIndex(ii) = 12 : Next ii
    For ii = 57 To 64 : iDealAmountToPageSizeIndex(ii) = 13 : Next ii
    
    ' The three-page counts 65 to 72 use 24-slot rows above, so they share index 11.
    For ii = 65 To 72 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    For ii = 73 To 84 : iDealAmountToPageSizeIndex(ii) = 12 : Next ii
    For ii = 85 To 96 : iDealAmountToPageSizeIndex(ii) = 13 : Next ii
    ' 97 to 112 are the four-page counts on 28-slot rows and take index 12. 113 to 128 then take
    ' 13 for 32 slots.
    For ii = 97 To 112 : iDealAmountToPageSizeIndex(ii) = 12 : Next ii
    For ii = 113 To 128 : iDealAmountToPageSizeIndex(ii) = 13 : Next ii
    ' The five-page counts from 129 to 140 use 28 slots and take index 12. From 141 on they use 32
    ' slots and take 13.
    For ii = 129 To 140 : iDealAmountToPageSizeIndex(ii) = 12 : Next ii
    For ii = 141 To 160 : iDealAmountToPageSizeIndex(ii) = 13 : Next ii
    
    End If
    
    ' Reached after the override block or after it was skipped. It is also reached when a Retry or
    ' Ignore let the body finish.
    fSetPageDivision32 = True
    
    myRoutine = "successfully out of fSetPageDivision32"
    Exit Function
myErrHandler:
      ' Same handler as in each table: the box title joins the fixed prefix with myRoutine, which
      ' names the table or its success text.
      theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
      Select Case theAns
          Case vbAbort: Exit Function
          Case vbRetry: Resume
          Case vbIgnore: Resume Next
      End Select
End Function
''' <summary>
''' This builds the division for a layout holding up to 28 deals. It returns False when the user
''' chooses Abort.
''' </summary>
Public Function fSetPageDivision28(ByRef iPP As Integer, ByRef jPI As Integer) As Boolean
    Dim ii As Integer
    Dim iPages As Integer
    ' The error trap is enabled before the routine name and the False result are set. Neither
    ' assignment can fail, so the order has no effect here.
    On Error GoTo myErrHandler
    myRoutine = "fSetPageDivision28"
    fSetPageDivision28 = False
    For ii = 1 To 160
        ' With iPP = 28, 56 deals give 55 \ 28 + 1 = 2 pages and 57 deals give 3. 113 deals give 5
        ' and 141 deals give 6.
        iPages = (ii - 1) \ iPP + 1
        iPagesPerA4(ii) = iPages
        iDealAmountToPageSizeIndex(ii) = jPI
        iMaxPerA4(ii) = iPP
        If bFillFirstPageTotally = True Then
            iUsedPerA4(ii) = iPP
        Else
            ' For 57 deals the last page holds 57 - 2 * 28 = 1 deal.
            iUsedPerA4(ii) = ii - (iPages - 1) * iPP
        End If
    Next ii
    
    ' Only the plain split from the loop above survives when this flag is True.
    If bLockToSelection = False Then
        
    ' Refreshes iStartView before the rows below, as in every table that has overrides.
    bOK = fStartView()
    
    ' Up to 28 deals fit on one page.
    For ii = 1 To 28 : iUsedPerA4(ii) = ii : Next ii
    ' The single-page ladder matches the other tables up to 24. 25 to 28 then use 28, the largest
    ' layout here.
    iMaxPerA4(1) = 1 : iMaxPerA4(9) = 9
    iMaxPerA4(2) = 2 : iMaxPerA4(10) = 12
    iMaxPerA4(3) = 4 : iMaxPerA4(11) = 12
    iMaxPerA4(4) = 4 : iMaxPerA4(12) = 12
    iMaxPerA4(5) = 6 : iMaxPerA4(13) = 15
    iMaxPerA4(6) = 6 : iMaxPerA4(14) = 15
    iMaxPerA4(7) = 8 : iMaxPerA4(15) = 15
    iMaxPerA4(8) = 8 : iMaxPerA4(16) = 16
    iMaxPerA4(17) = 18 : iMaxPerA4(21) = 24
    iMaxPerA4(18) = 18 : iMaxPerA4(22) = 24
    iMaxPerA4(19) = 20 : iMaxPerA4(23) = 24
    iMaxPerA4(20) = 20 : iMaxPerA4(24) = 24
    iMaxPerA4(25) = 28 : iMaxPerA4(26) = 28
    iMaxPerA4(27) = 28 : iMaxPerA4(28) = 28
    ' 29 deals take ceil(29 / 28) = 2 pages of 15 slots, which leaves room for 30.
    iMaxPerA4(29) = 15 : iUsedPerA4(29) = 15
    iMaxPerA4(30) = 15 : iUsedPerA4(30) = 15
    ' 31 deals on 2 pages need 16 per page, since 2 * 15 = 30 is one short, so the 16-slot layout
    ' is chosen.
    iMaxPerA4(31) = 16 : iUsedPerA4(31) = 16
    iMaxPerA4(32) = 16 : iUsedPerA4(32) = 16
    ' 33 deals need 17 per page on the 18-slot layout, 2 * 17 = 34.
    iMaxPerA4(33) = 18 : iUsedPerA4(33) = 17
    iMaxPerA4(34) = 18 : iUsedPerA4(34) = 17
    iMaxPerA4(35) = 18 : iUsedPerA4(35) = 18
    iMaxPerA4(36) = 18 : iUsedPerA4(36) = 18
    ' 37 deals need 19 per page, since 2 * 18 = 36 is one short. The layout becomes 20 slots.
    iMaxPerA4(37) = 20 : iUsedPerA4(37) = 19
    iMaxPerA4(38) = 20 : iUsedPerA4(38) = 19
    iMaxPerA4(39) = 20 : iUsedPerA4(39) = 20
    iMaxPerA4(40) = 20 : iUsedPerA4(40) = 20
    ' 41 deals need 21 per page, so 24 slots are chosen. 2 * 21 = 42.
    iMaxPerA4(41) = 24 : iUsedPerA4(41) = 21
    iMaxPerA4(42) = 24 : iUsedPerA4(42) = 21
    iMaxPerA4(43) = 24 : iUsedPerA4(43) = 22
    iMaxPerA4(44) = 24 : iUsedPerA4(44) = 24
    iMaxPerA4(45) = 24 : iUsedPerA4(45) = 23
    iMaxPerA4(46) = 24 : iUsedPerA4(46) = 23
    iMaxPerA4(47) = 24 : iUsedPerA4(47) = 24
    iMaxPerA4(48) = 24 : iUsedPerA4(48) = 24
    ' 49 deals need 25 per page, since 2 * 24 = 48 is one short. The layout returns to 28 slots.
    iMaxPerA4(49) = 28 : iUsedPerA4(49) = 25
    iMaxPerA4(50) = 28 : iUsedPerA4(50) = 25
    iMaxPerA4(51) = 28 : iUsedPerA4(51) = 26
    iMaxPerA4(52) = 28 : iUsedPerA4(52) = 28
    iMaxPerA4(53) = 28 : iUsedPerA4(53) = 27
    iMaxPerA4(54) = 28 : iUsedPerA4(54) = 27
    iMaxPerA4(55) = 28 : iUsedPerA4(55) = 28
    ' 56 = 2 * 28 is the last two-page count.
    iMaxPerA4(56) = 28 : iUsedPerA4(56) = 28
    ' 57 deals take 3 pages; 19 used slots on 20-slot layouts hold exactly 57.
    iMaxPerA4(57) = 20 : iUsedPerA4(57) = 19
    iMaxPerA4(58) = 20 : iUsedPerA4(58) = 20
    iMaxPerA4(59) = 20 : iUsedPerA4(59) = 20
    iMaxPerA4(60) = 20 : iUsedPerA4(60) = 20
    ' 61 deals exceed 3 * 20 = 60, so 21 per page on 24 slots give 3 * 21 = 63.
    iMaxPerA4(61) = 24 : iUsedPerA4(61) = 21
    iMaxPerA4(62) = 24 : iUsedPerA4(62) = 21
    iMaxPerA4(63) = 24 : iUsedPerA4(63) = 21
    iMaxPerA4(64) = 24 : iUsedPerA4(64) = 22
    iMaxPerA4(65) = 24 : iUsedPerA4(65) = 22
    iMaxPerA4(66) = 24 : iUsedPerA4(66) = 22
    iMaxPerA4(67) = 24 : iUsedPerA4(67) = 23
    iMaxPerA4(68) = 24 : iUsedPerA4(68) = 23
    iMaxPerA4(69) = 24 : iUsedPerA4(69) = 23
    iMaxPerA4(70) = 24 : iUsedPerA4(70) = 24
    iMaxPerA4(71) = 24 : iUsedPerA4(71) = 24
    iMaxPerA4(72) = 24 : iUsedPerA4(72) = 24
    ' 73 deals exceed 3 * 24 = 72, so 25 per page on 28 slots give 75.
    iMaxPerA4(73) = 28 : iUsedPerA4(73) = 25
    iMaxPerA4(74) = 28 : iUsedPerA4(74) = 25
    iMaxPerA4(75) = 28 : iUsedPerA4(75) = 25
    iMaxPerA4(76) = 28 : iUsedPerA4(76) = 26
    iMaxPerA4(77) = 28 : iUsedPerA4(77) = 26
    iMaxPerA4(78) = 28 : iUsedPerA4(78) = 26
    iMaxPerA4(79) = 28 : iUsedPerA4(79) = 28
    iMaxPerA4(80) = 28 : iUsedPerA4(80) = 28
    iMaxPerA4(81) = 28 : iUsedPerA4(81) = 27
    iMaxPerA4(82) = 28 : iUsedPerA4(82) = 28
    iMaxPerA4(83) = 28 : iUsedPerA4(83) = 28
    ' 84 = 3 * 28 is the last three-page count. 85 deals give 84 \ 28 + 1 = 4 pages.
    iMaxPerA4(84) = 28 : iUsedPerA4(84) = 28
    ' 85 deals take 4 pages; 22 used slots per page hold 88 on 24-slot layouts.
    iMaxPerA4(85) = 24 : iUsedPerA4(85) = 22
    iMaxPerA4(86) = 24 : iUsedPerA4(86) = 22
    iMaxPerA4(87) = 24 : iUsedPerA4(87) = 22
    iMaxPerA4(88) = 24 : iUsedPerA4(88) = 22
    iMaxPerA4(89) = 24 : iUsedPerA4(89) = 23
    iMaxPerA4(90) = 24 : iUsedPerA4(90) = 23
    iMaxPerA4(91) = 24 : iUsedPerA4(91) = 23
    iMaxPerA4(92) = 24 : iUsedPerA4(92) = 23
    iMaxPerA4(93) = 24 : iUsedPerA4(93) = 24
    iMaxPerA4(94) = 24 : iUsedPerA4(94) = 24
    iMaxPerA4(95) = 24 : iUsedPerA4(95) = 24
    iMaxPerA4(96) = 24 : iUsedPerA4(96) = 24
    ' 97 deals exceed 4 * 24 = 96, so 25 per page on the 28-slot layout give 100.
    iMaxPerA4(97) = 28 : iUsedPerA4(97) = 25
    iMaxPerA4(98) = 28 : iUsedPerA4(98) = 25
    iMaxPerA4(99) = 28 : iUsedPerA4(99) = 25
    iMaxPerA4(100) = 28 : iUsedPerA4(100) = 28
    iMaxPerA4(101) = 28 : iUsedPerA4(101) = 26
    iMaxPerA4(102) = 28 : iUsedPerA4(102) = 26
    iMaxPerA4(103) = 28 : iUsedPerA4(103) = 26
    iMaxPerA4(104) = 28 : iUsedPerA4(104) = 26
    iMaxPerA4(105) = 28 : iUsedPerA4(105) = 27
    iMaxPerA4(106) = 28 : iUsedPerA4(106) = 27
    iMaxPerA4(107) = 28 : iUsedPerA4(107) = 27
    iMaxPerA4(108) = 28 : iUsedPerA4(108) = 27
    iMaxPerA4(109) = 28 : iUsedPerA4(109) = 28
    iMaxPerA4(110) = 28 : iUsedPerA4(110) = 28
    iMaxPerA4(111) = 28 : iUsedPerA4(111) = 28
    ' 112 = 4 * 28 ends the four-page rows.
    iMaxPerA4(112) = 28 : iUsedPerA4(112) = 28
    ' 113 deals take 5 pages. 23 per page on 24 slots give 5 * 23 = 115, so the layout drops from
    ' 28 to 24.
    iMaxPerA4(113) = 24 : iUsedPerA4(113) = 23
    iMaxPerA4(114) = 24 : iUsedPerA4(114) = 23
    iMaxPerA4(115) = 24 : iUsedPerA4(115) = 23
    iMaxPerA4(116) = 24 : iUsedPerA4(116) = 24
    iMaxPerA4(117) = 24 : iUsedPerA4(117) = 24
    iMaxPerA4(118) = 24 : iUsedPerA4(118) = 24
    iMaxPerA4(119) = 24 : iUsedPerA4(119) = 24
    iMaxPerA4(120) = 24 : iUsedPerA4(120) = 24
    ' 121 deals exceed 5 * 24 = 120, so 25 per page on 28 slots give 125.
    iMaxPerA4(121) = 28 : iUsedPerA4(121) = 25
    iMaxPerA4(122) = 28 : iUsedPerA4(122) = 25
    iMaxPerA4(123) = 28 : iUsedPerA4(123) = 25
    iMaxPerA4(124) = 28 : iUsedPerA4(124) = 25
    iMaxPerA4(125) = 28 : iUsedPerA4(125) = 25
    iMaxPerA4(126) = 28 : iUsedPerA4(126) = 26
    iMaxPerA4(127) = 28 : iUsedPerA4(127) = 26
    iMaxPerA4(128) = 28 : iUsedPerA4(128) = 26
    iMaxPerA4(129) = 28 : iUsedPerA4(129) = 26
    iMaxPerA4(130) = 28 : iUsedPerA4(130) = 26
    iMaxPerA4(131) = 28 : iUsedPerA4(131) = 27
    iMaxPerA4(132) = 28 : iUsedPerA4(132) = 27
    iMaxPerA4(133) = 28 : iUsedPerA4(133) = 27
    iMaxPerA4(134) = 28 : iUsedPerA4(134) = 27
    iMaxPerA4(135) = 28 : iUsedPerA4(135) = 27
    iMaxPerA4(136) = 28 : iUsedPerA4(136) = 28
    iMaxPerA4(137) = 28 : iUsedPerA4(137) = 28
    iMaxPerA4(138) = 28 : iUsedPerA4(138) = 28
    iMaxPerA4(139) = 28 : iUsedPerA4(139) = 28
    ' 140 = 5 * 28 is the last five-page count.
    iMaxPerA4(140) = 28 : iUsedPerA4(140) = 28
    ' 141 deals take 6 pages. 24 per page give 6 * 24 = 144 on the 24-slot layout.
    iMaxPerA4(141) = 24 : iUsedPerA4(141) = 24
    iMaxPerA4(142) = 24 : iUsedPerA4(142) = 24
    iMaxPerA4(143) = 24 : iUsedPerA4(143) = 24
    iMaxPerA4(144) = 24 : iUsedPerA4(144) = 24
    ' 145 deals exceed 6 * 24 = 144, so 25 per page on 28 slots give 150.
    iMaxPerA4(145) = 28 : iUsedPerA4(145) = 25
    iMaxPerA4(146) = 28 : iUsedPerA4(146) = 25
    iMaxPerA4(147) = 28 : iUsedPerA4(147) = 25
    iMaxPerA4(148) = 28 : iUsedPerA4(148) = 25
    iMaxPerA4(149) = 28 : iUsedPerA4(149) = 25
    iMaxPerA4(150) = 28 : iUsedPerA4(150) = 25
    ' 151 deals need 26 per page, since 6 * 25 = 150 is one short.
    iMaxPerA4(151) = 28 : iUsedPerA4(151) = 26
    iMaxPerA4(152) = 28 : iUsedPerA4(152) = 26
    iMaxPerA4(153) = 28 : iUsedPerA4(153) = 26
    iMaxPerA4(154) = 28 : iUsedPerA4(154) = 26
    iMaxPerA4(155) = 28 : iUsedPerA4(155) = 26
    iMaxPerA4(156) = 28 : iUsedPerA4(156) = 26
    ' 157 deals need 27 per page, since 6 * 26 = 156 is one short. 6 * 27 = 162 covers up to 160.
    iMaxPerA4(157) = 28 : iUsedPerA4(157) = 27
    iMaxPerA4(158) = 28 : iUsedPerA4(158) = 27
    iMaxPerA4(159) = 28 : iUsedPerA4(159) = 27
    iMaxPerA4(160) = 28 : iUsedPerA4(160) = 27
    
    ' The single-page indexes match the ladder up to 28 deals on index 12.
    iDealAmountToPageSizeIndex(1) = 0
    iDealAmountToPageSizeIndex(2) = 1
    iDealAmountToPageSizeIndex(3) = 2
    iDealAmountToPageSizeIndex(4) = 2
    iDealAmountToPageSizeIndex(5) = 3
    iDealAmountToPageSizeIndex(6) = 3
    iDealAmountToPageSizeIndex(7) = 4
    iDealAmountToPageSizeIndex(8) = 4
    iDealAmountToPageSizeIndex(9) = 5
    iDealAmountToPageSizeIndex(10) = 6
    iDealAmountToPageSizeIndex(11) = 6
    iDealAmountToPageSizeIndex(12) = 6
    iDealAmountToPageSizeIndex(13) = 7
    iDealAmountToPageSizeIndex(14) = 7
    iDealAmountToPageSizeIndex(15) = 7
    iDealAmountToPageSizeIndex(16) = 8
    iDealAmountToPageSizeIndex(17) = 9
    iDealAmountToPageSizeIndex(18) = 9
    iDealAmountToPageSizeIndex(19) = 10
    iDealAmountToPageSizeIndex(20) = 10
    iDealAmountToPageSizeIndex(21) = 11
    iDealAmountToPageSizeIndex(22) = 11
    iDealAmountToPageSizeIndex(23) = 11
    iDealAmountToPageSizeIndex(24) = 11
    iDealAmountToPageSizeIndex(25) = 12
    iDealAmountToPageSizeIndex(26) = 12
    iDealAmountToPageSizeIndex(27) = 12
    iDealAmountToPageSizeIndex(28) = 12
    
    ' Two-page counts go back down the ladder: 29 and 30 deals use 15 slots and index 7.
    iDealAmountToPageSizeIndex(29) = 7
    iDealAmountToPageSizeIndex(30) = 7
    ' 31 and 32 deals use 16 slots, index 8. 33 to 36 then use 18 slots, index 9.
    iDealAmountToPageSizeIndex(31) = 8
    iDealAmountToPageSizeIndex(32) = 8
    iDealAmountToPageSizeIndex(33) = 9
    iDealAmountToPageSizeIndex(34) = 9
    iDealAmountToPageSizeIndex(35) = 9
    iDealAmountToPageSizeIndex(36) = 9
    ' Two-page counts 37 to 40 use 20 slots, index 10. 41 to 48 use 24 slots, index 11.
    For ii = 37 To 40 : iDealAmountToPageSizeIndex(ii) = 10 : Next ii
    For ii = 41 To 48 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    
    ' This fills 49 to 150 with the 28-slot index first. The narrower loops after it then set the
    ' 20-slot and 24-slot counts, so they must stay after this line.
    For ii = 49 To 150 : iDealAmountToPageSizeIndex(ii) = 12 : Next ii
    
    ' The three-page counts 57 to 60 use 20-slot rows, so they get index 10 over the broad fill
    ' above.
    For ii = 57 To 60 : iDealAmountToPageSizeIndex(ii) = 10 : Next ii
    ' 61 to 72 use 24-slot rows and get index 11. 73 to 84 keep the broad 28-slot index.
    For ii = 61 To 72 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    
    ' The four-page counts 85 to 96 use 24 slots and get index 11.
    For ii = 85 To 96 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    ' The five-page counts 113 to 120 and the six-page counts 141 to 144 use 24 slots. These two
    ' loops give them index 11.
    For ii = 113 To 120 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    For ii = 141 To 144 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    
    End If
    
    ' Here the success text is set before the result becomes True; neither can fail, so the order
    ' has no effect.
    myRoutine = "successfully out of fSetPageDivision28"
    fSetPageDivision28 = True
    
    Exit Function
myErrHandler:
      ' The box shows the error text and myErrPr, with theAns deciding whether to leave, repeat or
      ' skip the failing statement.
      theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
      Select Case theAns
          Case vbAbort: Exit Function
          Case vbRetry: Resume
          Case vbIgnore: Resume Next
      End Select
      
End Function
''' <summary>
''' This builds the division for a layout holding up to 24 deals. It returns False when the user
''' chooses Abort.
''' </summary>
Public Function fSetPageDivision24(ByRef iPP As Integer, ByRef jPI As Integer) As Boolean
    Dim ii As Integer
    Dim iPages As Integer
    ' As in the 32 table, the False result comes before the error trap. Only the assignment after
    ' End If makes it True.
    fSetPageDivision24 = False
    On Error GoTo myErrHandler
    myRoutine = "fSetPageDivision24"
      
    For ii = 1 To 160
        ' With iPP = 24, 48 deals give 47 \ 24 + 1 = 2 pages and 49 deals give 3. 97 deals give 5
        ' and 145 deals give 7.
        iPages = (ii - 1) \ iPP + 1
        iPagesPerA4(ii) = iPages
        iDealAmountToPageSizeIndex(ii) = jPI
        iMaxPerA4(ii) = iPP
        If bFillFirstPageTotally = True Then
            iUsedPerA4(ii) = iPP
        Else
            ' For 49 deals the last page holds 49 - 2 * 24 = 1 deal.
            iUsedPerA4(ii) = ii - (iPages - 1) * iPP
        End If
    Next ii
    
    ' When locked, every count keeps iPP slots, jPI and the plain used-slot values from the first
    ' pass.
    If bLockToSelection = False Then
        
    ' Runs before the override rows, as in the other tables.
    bOK = fStartView()
    
    ' Up to 24 deals fit on one page, one slot each.
    For ii = 1 To 24 : iMaxPerA4(ii) = ii : iUsedPerA4(ii) = ii : Next ii
    ' These ladder values replace the iMaxPerA4(ii) = ii just written for counts 1 to 24. For
    ' example, 10 deals first get 10 and then 12.
    iMaxPerA4(1) = 1 : iMaxPerA4(9) = 9
    iMaxPerA4(2) = 2 : iMaxPerA4(10) = 12
    iMaxPerA4(3) = 4 : iMaxPerA4(11) = 12
    iMaxPerA4(4) = 4 : iMaxPerA4(12) = 12
    iMaxPerA4(5) = 6 : iMaxPerA4(13) = 15
    iMaxPerA4(6) = 6 : iMaxPerA4(14) = 15
    iMaxPerA4(7) = 8 : iMaxPerA4(15) = 15
    iMaxPerA4(8) = 8 : iMaxPerA4(16) = 16
    ' 17 to 24 deals take 18, 20 or 24 slots. 24 is this table's largest layout.
    iMaxPerA4(17) = 18 : iMaxPerA4(21) = 24
    iMaxPerA4(18) = 18 : iMaxPerA4(22) = 24
    iMaxPerA4(19) = 20 : iMaxPerA4(23) = 24
    iMaxPerA4(20) = 20 : iMaxPerA4(24) = 24
    ' 25 deals take ceil(25 / 24) = 2 pages; 13 used slots on 15-slot layouts leave room for 26.
    iMaxPerA4(25) = 15 : iUsedPerA4(25) = 13
    iMaxPerA4(26) = 15 : iUsedPerA4(26) = 13
    iMaxPerA4(27) = 15 : iUsedPerA4(27) = 14
    iMaxPerA4(28) = 15 : iUsedPerA4(28) = 14
    iMaxPerA4(29) = 15 : iUsedPerA4(29) = 15
    iMaxPerA4(30) = 15 : iUsedPerA4(30) = 15
    ' 31 deals need 16 per page, since 2 * 15 = 30 is one short.
    iMaxPerA4(31) = 16 : iUsedPerA4(31) = 16
    iMaxPerA4(32) = 16 : iUsedPerA4(32) = 16
    ' 33 deals need 17 per page on 18 slots, 2 * 17 = 34.
    iMaxPerA4(33) = 18 : iUsedPerA4(33) = 17
    iMaxPerA4(34) = 18 : iUsedPerA4(34) = 17
    iMaxPerA4(35) = 18 : iUsedPerA4(35) = 18
    iMaxPerA4(36) = 18 : iUsedPerA4(36) = 18
    ' 37 deals need 19 per page, since 2 * 18 = 36 is one short, which picks the 20-slot layout.
    iMaxPerA4(37) = 20 : iUsedPerA4(37) = 19
    iMaxPerA4(38) = 20 : iUsedPerA4(38) = 19
    iMaxPerA4(39) = 20 : iUsedPerA4(39) = 20
    iMaxPerA4(40) = 20 : iUsedPerA4(40) = 20
    ' 41 deals need 21 per page, so the layout becomes 24 slots.
    iMaxPerA4(41) = 24 : iUsedPerA4(41) = 21
    iMaxPerA4(42) = 24 : iUsedPerA4(42) = 21
    iMaxPerA4(43) = 24 : iUsedPerA4(43) = 22
    iMaxPerA4(44) = 24 : iUsedPerA4(44) = 24
    iMaxPerA4(45) = 24 : iUsedPerA4(45) = 23
    iMaxPerA4(46) = 24 : iUsedPerA4(46) = 23
    iMaxPerA4(47) = 24 : iUsedPerA4(47) = 24
    ' 48 = 2 * 24 is the last two-page count.
    iMaxPerA4(48) = 24 : iUsedPerA4(48) = 24
    ' 49 deals take 3 pages; 17 used slots per page hold 51 on 20-slot layouts.
    iMaxPerA4(49) = 20 : iUsedPerA4(49) = 17
    iMaxPerA4(50) = 20 : iUsedPerA4(50) = 17
    iMaxPerA4(51) = 20 : iUsedPerA4(51) = 17
    ' 52 deals exceed 3 * 17 = 51, so 18 per page give 54.
    iMaxPerA4(52) = 20 : iUsedPerA4(52) = 18
    iMaxPerA4(53) = 20 : iUsedPerA4(53) = 18
    iMaxPerA4(54) = 20 : iUsedPerA4(54) = 18
    ' 55 deals exceed 3 * 18 = 54, so 19 per page give 57.
    iMaxPerA4(55) = 20 : iUsedPerA4(55) = 19
    iMaxPerA4(56) = 20 : iUsedPerA4(56) = 19
    iMaxPerA4(57) = 20 : iUsedPerA4(57) = 19
    ' 58 deals need 20 per page, 3 * 20 = 60, the most the 20-slot layout holds on three pages.
    iMaxPerA4(58) = 20 : iUsedPerA4(58) = 20
    iMaxPerA4(59) = 20 : iUsedPerA4(59) = 20
    iMaxPerA4(60) = 20 : iUsedPerA4(60) = 20
    ' 61 deals exceed 60, so the layout moves to 24 slots with 21 per page, 3 * 21 = 63.
    iMaxPerA4(61) = 24 : iUsedPerA4(61) = 21
    iMaxPerA4(62) = 24 : iUsedPerA4(62) = 21
    iMaxPerA4(63) = 24 : iUsedPerA4(63) = 21
    iMaxPerA4(64) = 24 : iUsedPerA4(64) = 24
    iMaxPerA4(65) = 24 : iUsedPerA4(65) = 22
    iMaxPerA4(66) = 24 : iUsedPerA4(66) = 22
    iMaxPerA4(67) = 24 : iUsedPerA4(67) = 23
    iMaxPerA4(68) = 24 : iUsedPerA4(68) = 23
    iMaxPerA4(69) = 24 : iUsedPerA4(69) = 23
    iMaxPerA4(70) = 24 : iUsedPerA4(70) = 24
    iMaxPerA4(71) = 24 : iUsedPerA4(71) = 24
    ' 72 = 3 * 24 ends the three-page rows.
    iMaxPerA4(72) = 24 : iUsedPerA4(72) = 24
    ' 73 deals take 4 pages; 19 used slots per page hold 76.
    iMaxPerA4(73) = 20 : iUsedPerA4(73) = 19
    iMaxPerA4(74) = 20 : iUsedPerA4(74) = 19
    iMaxPerA4(75) = 20 : iUsedPerA4(75) = 19
    iMaxPerA4(76) = 20 : iUsedPerA4(76) = 19
    ' 77 deals exceed 4 * 19 = 76, so 20 per page give 80.
    iMaxPerA4(77) = 20 : iUsedPerA4(77) = 20
    iMaxPerA4(78) = 20 : iUsedPerA4(78) = 20
    iMaxPerA4(79) = 20 : iUsedPerA4(79) = 20
    iMaxPerA4(80) = 20 : iUsedPerA4(80) = 20
    ' 81 deals exceed 4 * 20 = 80, so the 24-slot layout with 21 per page gives 84.
    iMaxPerA4(81) = 24 : iUsedPerA4(81) = 21
    iMaxPerA4(82) = 24 : iUsedPerA4(82) = 21
    iMaxPerA4(83) = 24 : iUsedPerA4(83) = 21
    iMaxPerA4(84) = 24 : iUsedPerA4(84) = 21
    iMaxPerA4(85) = 24 : iUsedPerA4(85) = 22
    iMaxPerA4(86) = 24 : iUsedPerA4(86) = 22
    iMaxPerA4(87) = 24 : iUsedPerA4(87) = 22
    iMaxPerA4(88) = 24 : iUsedPerA4(88) = 22
    iMaxPerA4(89) = 24 : iUsedPerA4(89) = 23
    iMaxPerA4(90) = 24 : iUsedPerA4(90) = 23
    iMaxPerA4(91) = 24 : iUsedPerA4(91) = 23
    iMaxPerA4(92) = 24 : iUsedPerA4(92) = 23
    iMaxPerA4(93) = 24 : iUsedPerA4(93) = 24
    iMaxPerA4(94) = 24 : iUsedPerA4(94) = 24
    iMaxPerA4(95) = 24 : iUsedPerA4(95) = 24
    ' 96 = 4 * 24 ends the four-page rows.
    iMaxPerA4(96) = 24 : iUsedPerA4(96) = 24
    ' 97 deals take 5 pages of 20 slots, which hold 100.
    iMaxPerA4(97) = 20 : iUsedPerA4(97) = 20
    iMaxPerA4(98) = 20 : iUsedPerA4(98) = 20
    iMaxPerA4(99) = 20 : iUsedPerA4(99) = 20
    iMaxPerA4(100) = 20 : iUsedPerA4(100) = 20
    ' 101 deals exceed 5 * 20 = 100, so 21 per page on 24 slots give 105.
    iMaxPerA4(101) = 24 : iUsedPerA4(101) = 21
    iMaxPerA4(102) = 24 : iUsedPerA4(102) = 21
    iMaxPerA4(103) = 24 : iUsedPerA4(103) = 21
    iMaxPerA4(104) = 24 : iUsedPerA4(104) = 24
    iMaxPerA4(105) = 24 : iUsedPerA4(105) = 21
    ' 106 deals need 22 per page, since 5 * 21 = 105 is one short.
    iMaxPerA4(106) = 24 : iUsedPerA4(106) = 22
    iMaxPerA4(107) = 24 : iUsedPerA4(107) = 22
    iMaxPerA4(108) = 24 : iUsedPerA4(108) = 22
    iMaxPerA4(109) = 24 : iUsedPerA4(109) = 22
    iMaxPerA4(110) = 24 : iUsedPerA4(110) = 22
    ' 111 deals need 23 per page, 5 * 23 = 115.
    iMaxPerA4(111) = 24 : iUsedPerA4(111) = 23
    iMaxPerA4(112) = 24 : iUsedPerA4(112) = 23
    iMaxPerA4(113) = 24 : iUsedPerA4(113) = 23
    iMaxPerA4(114) = 24 : iUsedPerA4(114) = 23
    iMaxPerA4(115) = 24 : iUsedPerA4(115) = 23
    ' 116 deals need 24 per page, 5 * 24 = 120, the full 24-slot layout.
    iMaxPerA4(116) = 24 : iUsedPerA4(116) = 24
    iMaxPerA4(117) = 24 : iUsedPerA4(117) = 24
    iMaxPerA4(118) = 24 : iUsedPerA4(118) = 24
    iMaxPerA4(119) = 24 : iUsedPerA4(119) = 24
    iMaxPerA4(120) = 24 : iUsedPerA4(120) = 24
    ' 121 deals take 6 pages; 21 used slots per page hold 126 on 24-slot layouts.
    iMaxPerA4(121) = 24 : iUsedPerA4(121) = 21
    iMaxPerA4(122) = 24 : iUsedPerA4(122) = 21
    iMaxPerA4(123) = 24 : iUsedPerA4(123) = 21
    iMaxPerA4(124) = 24 : iUsedPerA4(124) = 21
    iMaxPerA4(125) = 24 : iUsedPerA4(125) = 21
    iMaxPerA4(126) = 24 : iUsedPerA4(126) = 21
    ' 127 deals exceed 6 * 21 = 126, so 22 per page give 132.
    iMaxPerA4(127) = 24 : iUsedPerA4(127) = 22
    iMaxPerA4(128) = 24 : iUsedPerA4(128) = 22
    iMaxPerA4(129) = 24 : iUsedPerA4(129) = 22
    iMaxPerA4(130) = 24 : iUsedPerA4(130) = 22
    iMaxPerA4(131) = 24 : iUsedPerA4(131) = 22
    iMaxPerA4(132) = 24 : iUsedPerA4(132) = 22
    ' 133 deals exceed 6 * 22 = 132, so 23 per page give 138.
    iMaxPerA4(133) = 24 : iUsedPerA4(133) = 23
    iMaxPerA4(134) = 24 : iUsedPerA4(134) = 23
    iMaxPerA4(135) = 24 : iUsedPerA4(135) = 23
    iMaxPerA4(136) = 24 : iUsedPerA4(136) = 23
    iMaxPerA4(137) = 24 : iUsedPerA4(137) = 23
    iMaxPerA4(138) = 24 : iUsedPerA4(138) = 23
    ' 139 deals exceed 6 * 23 = 138, so 24 per page give 144.
    iMaxPerA4(139) = 24 : iUsedPerA4(139) = 24
    iMaxPerA4(140) = 24 : iUsedPerA4(140) = 24
    iMaxPerA4(141) = 24 : iUsedPerA4(141) = 24
    iMaxPerA4(142) = 24 : iUsedPerA4(142) = 24
    iMaxPerA4(143) = 24 : iUsedPerA4(143) = 24
    iMaxPerA4(144) = 24 : iUsedPerA4(144) = 24
    ' 145 deals take 7 pages. 21 per page give 7 * 21 = 147.
    iMaxPerA4(145) = 24 : iUsedPerA4(145) = 21
    iMaxPerA4(146) = 24 : iUsedPerA4(146) = 21
    iMaxPerA4(147) = 24 : iUsedPerA4(147) = 21
    ' 148 deals exceed 7 * 21 = 147, so 22 per page give 154.
    iMaxPerA4(148) = 24 : iUsedPerA4(148) = 22
    iMaxPerA4(149) = 24 : iUsedPerA4(149) = 22
    iMaxPerA4(150) = 24 : iUsedPerA4(150) = 22
    iMaxPerA4(151) = 24 : iUsedPerA4(151) = 22
    iMaxPerA4(152) = 24 : iUsedPerA4(152) = 22
    iMaxPerA4(153) = 24 : iUsedPerA4(153) = 22
    iMaxPerA4(154) = 24 : iUsedPerA4(154) = 22
    ' 155 deals exceed 7 * 22 = 154, so 23 per page give 161, which also covers 160.
    iMaxPerA4(155) = 24 : iUsedPerA4(155) = 23
    iMaxPerA4(156) = 24 : iUsedPerA4(156) = 23
    iMaxPerA4(157) = 24 : iUsedPerA4(157) = 23
    iMaxPerA4(158) = 24 : iUsedPerA4(158) = 23
    iMaxPerA4(159) = 24 : iUsedPerA4(159) = 23
    iMaxPerA4(160) = 24 : iUsedPerA4(160) = 23
    
    ' The single-page indexes run up to 11 for 24 slots, matching the ladder above.
    iDealAmountToPageSizeIndex(1) = 0
    iDealAmountToPageSizeIndex(2) = 1
    iDealAmountToPageSizeIndex(3) = 2
    iDealAmountToPageSizeIndex(4) = 2
    iDealAmountToPageSizeIndex(5) = 3
    iDealAmountToPageSizeIndex(6) = 3
    iDealAmountToPageSizeIndex(7) = 4
    iDealAmountToPageSizeIndex(8) = 4
    iDealAmountToPageSizeIndex(9) = 5
    iDealAmountToPageSizeIndex(10) = 6
    iDealAmountToPageSizeIndex(11) = 6
    iDealAmountToPageSizeIndex(12) = 6
    iDealAmountToPageSizeIndex(13) = 7
    iDealAmountToPageSizeIndex(14) = 7
    iDealAmountToPageSizeIndex(15) = 7
    iDealAmountToPageSizeIndex(16) = 8
    iDealAmountToPageSizeIndex(17) = 9
    iDealAmountToPageSizeIndex(18) = 9
    iDealAmountToPageSizeIndex(19) = 10
    iDealAmountToPageSizeIndex(20) = 10
    iDealAmountToPageSizeIndex(21) = 11
    iDealAmountToPageSizeIndex(22) = 11
    iDealAmountToPageSizeIndex(23) = 11
    iDealAmountToPageSizeIndex(24) = 11
    
    ' For each count, index 7 = 15 slots, 8 = 16, 9 = 18, 10 = 20 and 11 = 24. Each matches the
    ' iMaxPerA4 value for the same count.
    For ii = 25 To 30 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    For ii = 31 To 32 : iDealAmountToPageSizeIndex(ii) = 8 : Next ii
    For ii = 33 To 36 : iDealAmountToPageSizeIndex(ii) = 9 : Next ii
    For ii = 37 To 40 : iDealAmountToPageSizeIndex(ii) = 10 : Next ii
    For ii = 41 To 48 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    
    ' Three-page counts 49 to 60 use 20-slot rows and take index 10. 61 to 72 use 24 slots and
    ' take 11.
    For ii = 49 To 60 : iDealAmountToPageSizeIndex(ii) = 10 : Next ii
    For ii = 61 To 72 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    ' Four-page counts 73 to 80 use 20 slots and take index 10. 81 to 96 use 24 slots and take 11.
    For ii = 73 To 80 : iDealAmountToPageSizeIndex(ii) = 10 : Next ii
    For ii = 81 To 96 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    
    ' Five-page counts 97 to 100 are the last rows on 20 slots. Every count from 101 to 160 uses
    ' 24 slots and index 11.
    For ii = 97 To 100 : iDealAmountToPageSizeIndex(ii) = 10 : Next ii
    For ii = 101 To 160 : iDealAmountToPageSizeIndex(ii) = 11 : Next ii
    
    End If
    
    ' Reached after the overrides, after skipping them, or after Retry or Ignore let the body
    ' finish.
    fSetPageDivision24 = True
    myRoutine = "successfully out of fSetPageDivision24"
    Exit Function
myErrHandler:
      ' The box title ends with myRoutine, so an error anywhere in this table names
      ' fSetPageDivision24.
      theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
      Select Case theAns
          Case vbAbort: Exit Function
          Case vbRetry: Resume
          Case vbIgnore: Resume Next
      End Select
End Function
''' <summary>
''' This builds the division for a layout holding up to 16 deals. The result starts as True, so
''' choosing Abort in the error box also returns True.
''' </summary>
Public Function fSetPageDivision16(ByRef iPP As Integer, ByRef jPI As Integer) As Boolean
    Dim ii As Integer
    Dim iPages As Integer
    ' The True value set here is kept on every path, including Abort from the handler.
    fSetPageDivision16 = True
    On Error GoTo myErrHandler
    myRoutine = "fSetPageDivision16"
    
    For ii = 1 To 160
        ' With iPP = 16, 32 deals give 31 \ 16 + 1 = 2 pages and 33 give 3. 145 deals give 10
        ' pages, and 160 deals give 10.
        iPages = (ii - 1) \ iPP + 1
        iPagesPerA4(ii) = iPages
        iDealAmountToPageSizeIndex(ii) = jPI
        iMaxPerA4(ii) = iPP
        If bFillFirstPageTotally = True Then
            iUsedPerA4(ii) = iPP
        Else
            ' For 33 deals the last page holds 33 - 2 * 16 = 1 deal.
            iUsedPerA4(ii) = ii - (iPages - 1) * iPP
        End If
    Next ii
    
    If bLockToSelection = False Then
        
    ' iStartView is refreshed before the override rows.
    bOK = fStartView()
    
    ' Up to 16 deals fit on one page.
    For ii = 1 To 16 : iUsedPerA4(ii) = ii : Next ii
    ' The ladder stops at 16 slots, the largest layout here, so 17 deals already need a second
    ' page.
    iMaxPerA4(1) = 1 : iMaxPerA4(9) = 9
    iMaxPerA4(2) = 2 : iMaxPerA4(10) = 12
    iMaxPerA4(3) = 4 : iMaxPerA4(11) = 12
    iMaxPerA4(4) = 4 : iMaxPerA4(12) = 12
    iMaxPerA4(5) = 6 : iMaxPerA4(13) = 15
    iMaxPerA4(6) = 6 : iMaxPerA4(14) = 15
    iMaxPerA4(7) = 8 : iMaxPerA4(15) = 15
    iMaxPerA4(8) = 8 : iMaxPerA4(16) = 16
    ' 17 deals take ceil(17 / 16) = 2 pages of 9 slots, which leaves room for 18.
    iMaxPerA4(17) = 9 : iUsedPerA4(17) = 9
    iMaxPerA4(18) = 9 : iUsedPerA4(18) = 9
    ' 19 deals need 10 per page, since 2 * 9 = 18 is one short. This selects the 12-slot layout.
    iMaxPerA4(19) = 12 : iUsedPerA4(19) = 10
    iMaxPerA4(20) = 12 : iUsedPerA4(20) = 10
    iMaxPerA4(21) = 12 : iUsedPerA4(21) = 11
    iMaxPerA4(22) = 12 : iUsedPerA4(22) = 11
    iMaxPerA4(23) = 12 : iUsedPerA4(23) = 12
    iMaxPerA4(24) = 12 : iUsedPerA4(24) = 12
    ' 25 deals need 13 per page, since 2 * 12 = 24 is one short, so 15 slots are chosen.
    iMaxPerA4(25) = 15 : iUsedPerA4(25) = 13
    iMaxPerA4(26) = 15 : iUsedPerA4(26) = 13
    iMaxPerA4(27) = 15 : iUsedPerA4(27) = 14
    iMaxPerA4(28) = 15 : iUsedPerA4(28) = 14
    iMaxPerA4(29) = 15 : iUsedPerA4(29) = 15
    iMaxPerA4(30) = 15 : iUsedPerA4(30) = 15
    ' 31 deals need 16 per page, since 2 * 15 = 30 is one short. 2 * 16 = 32 ends the two-page
    ' rows.
    iMaxPerA4(31) = 16 : iUsedPerA4(31) = 16
    iMaxPerA4(32) = 16 : iUsedPerA4(32) = 16
    ' 33 deals take 3 pages; 11 used slots on 12-slot layouts hold exactly 33.
    iMaxPerA4(33) = 12 : iUsedPerA4(33) = 11
    iMaxPerA4(34) = 12 : iUsedPerA4(34) = 12
    iMaxPerA4(35) = 12 : iUsedPerA4(35) = 12
    iMaxPerA4(36) = 12 : iUsedPerA4(36) = 12
    ' 37 deals exceed 3 * 12 = 36, so 13 per page on 15 slots give 39.
    iMaxPerA4(37) = 15 : iUsedPerA4(37) = 13
    iMaxPerA4(38) = 15 : iUsedPerA4(38) = 13
    iMaxPerA4(39) = 15 : iUsedPerA4(39) = 13
    iMaxPerA4(40) = 15 : iUsedPerA4(40) = 14
    iMaxPerA4(41) = 15 : iUsedPerA4(41) = 14
    iMaxPerA4(42) = 15 : iUsedPerA4(42) = 14
    iMaxPerA4(43) = 15 : iUsedPerA4(43) = 15
    iMaxPerA4(44) = 15 : iUsedPerA4(44) = 15
    iMaxPerA4(45) = 15 : iUsedPerA4(45) = 15
    ' 46 deals exceed 3 * 15 = 45, so the 16-slot layout gives 3 * 16 = 48.
    iMaxPerA4(46) = 16 : iUsedPerA4(46) = 16
    iMaxPerA4(47) = 16 : iUsedPerA4(47) = 16
    iMaxPerA4(48) = 16 : iUsedPerA4(48) = 16
    ' From 49 deals (four or more pages), the layout switches between 15 and 16 slots. 49 deals on
    ' 4 pages of 15 used slots leave room for 60.
    iMaxPerA4(49) = 15 : iUsedPerA4(49) = 15
    ' 50 deals on 4 pages of 13 used slots give 52 places.
    iMaxPerA4(50) = 15 : iUsedPerA4(50) = 13
    iMaxPerA4(51) = 15 : iUsedPerA4(51) = 15
    iMaxPerA4(52) = 15 : iUsedPerA4(52) = 13
    iMaxPerA4(53) = 15 : iUsedPerA4(53) = 15
    iMaxPerA4(54) = 15 : iUsedPerA4(54) = 15
    iMaxPerA4(55) = 15 : iUsedPerA4(55) = 14
    ' 56 deals on 4 pages of 16 slots give 64 places.
    iMaxPerA4(56) = 16 : iUsedPerA4(56) = 16
    iMaxPerA4(57) = 16 : iUsedPerA4(57) = 16
    ' 58 deals on 4 pages of 15 give 60 places.
    iMaxPerA4(58) = 15 : iUsedPerA4(58) = 15
    iMaxPerA4(59) = 15 : iUsedPerA4(59) = 15
    iMaxPerA4(60) = 15 : iUsedPerA4(60) = 15
    iMaxPerA4(61) = 16 : iUsedPerA4(61) = 16
    iMaxPerA4(62) = 16 : iUsedPerA4(62) = 16
    iMaxPerA4(63) = 16 : iUsedPerA4(63) = 16
    ' 64 = 4 * 16 is the last four-page count.
    iMaxPerA4(64) = 16 : iUsedPerA4(64) = 16
    ' 65 deals take 5 pages. 13 per page give exactly 5 * 13 = 65.
    iMaxPerA4(65) = 15 : iUsedPerA4(65) = 13
    iMaxPerA4(66) = 15 : iUsedPerA4(66) = 14
    iMaxPerA4(67) = 15 : iUsedPerA4(67) = 14
    ' 68 deals on 5 pages of 16 slots give 80 places.
    iMaxPerA4(68) = 16 : iUsedPerA4(68) = 16
    iMaxPerA4(69) = 15 : iUsedPerA4(69) = 14
    iMaxPerA4(70) = 16 : iUsedPerA4(70) = 16
    ' 71 deals on 5 pages of 15 give 75 places.
    iMaxPerA4(71) = 15 : iUsedPerA4(71) = 15
    iMaxPerA4(72) = 16 : iUsedPerA4(72) = 16
    iMaxPerA4(73) = 15 : iUsedPerA4(73) = 15
    iMaxPerA4(74) = 15 : iUsedPerA4(74) = 15
    iMaxPerA4(75) = 15 : iUsedPerA4(75) = 15
    iMaxPerA4(76) = 16 : iUsedPerA4(76) = 16
    iMaxPerA4(77) = 16 : iUsedPerA4(77) = 16
    iMaxPerA4(78) = 16 : iUsedPerA4(78) = 16
    iMaxPerA4(79) = 16 : iUsedPerA4(79) = 16
    ' 80 = 5 * 16 ends the five-page rows.
    iMaxPerA4(80) = 16 : iUsedPerA4(80) = 16
    ' 81 deals take 6 pages. 14 per page give 84.
    iMaxPerA4(81) = 15 : iUsedPerA4(81) = 14
    iMaxPerA4(82) = 15 : iUsedPerA4(82) = 14
    iMaxPerA4(83) = 15 : iUsedPerA4(83) = 14
    iMaxPerA4(84) = 15 : iUsedPerA4(84) = 14
    ' 85 deals exceed 6 * 14 = 84, so 15 per page give 90.
    iMaxPerA4(85) = 15 : iUsedPerA4(85) = 15
    iMaxPerA4(86) = 15 : iUsedPerA4(86) = 15
    iMaxPerA4(87) = 15 : iUsedPerA4(87) = 15
    iMaxPerA4(88) = 15 : iUsedPerA4(88) = 15
    iMaxPerA4(89) = 15 : iUsedPerA4(89) = 15
    iMaxPerA4(90) = 15 : iUsedPerA4(90) = 15
    ' 91 deals exceed 6 * 15 = 90, so the layout moves to 16 slots, 6 * 16 = 96.
    iMaxPerA4(91) = 16 : iUsedPerA4(91) = 16
    iMaxPerA4(92) = 16 : iUsedPerA4(92) = 16
    iMaxPerA4(93) = 16 : iUsedPerA4(93) = 16
    iMaxPerA4(94) = 16 : iUsedPerA4(94) = 16
    iMaxPerA4(95) = 16 : iUsedPerA4(95) = 16
    iMaxPerA4(96) = 16 : iUsedPerA4(96) = 16
    ' 97 deals take 7 pages. 14 per page give 98.
    iMaxPerA4(97) = 15 : iUsedPerA4(97) = 14
    iMaxPerA4(98) = 15 : iUsedPerA4(98) = 14
    ' 99 deals exceed 98, so 15 per page give 7 * 15 = 105.
    iMaxPerA4(99) = 15 : iUsedPerA4(99) = 15
    iMaxPerA4(100) = 15 : iUsedPerA4(100) = 15
    iMaxPerA4(101) = 15 : iUsedPerA4(101) = 15
    iMaxPerA4(102) = 15 : iUsedPerA4(102) = 15
    iMaxPerA4(103) = 15 : iUsedPerA4(103) = 15
    iMaxPerA4(104) = 15 : iUsedPerA4(104) = 15
    iMaxPerA4(105) = 15 : iUsedPerA4(105) = 15
    ' 106 deals exceed 105, so 16 per page give 112.
    iMaxPerA4(106) = 16 : iUsedPerA4(106) = 16
    iMaxPerA4(107) = 16 : iUsedPerA4(107) = 16
    iMaxPerA4(108) = 16 : iUsedPerA4(108) = 16
    iMaxPerA4(109) = 16 : iUsedPerA4(109) = 16
    iMaxPerA4(110) = 16 : iUsedPerA4(110) = 16
    iMaxPerA4(111) = 16 : iUsedPerA4(111) = 16
    iMaxPerA4(112) = 16 : iUsedPerA4(112) = 16
    ' 113 deals take 8 pages. 15 per page give 120.
    iMaxPerA4(113) = 15 : iUsedPerA4(113) = 15
    iMaxPerA4(114) = 15 : iUsedPerA4(114) = 15
    iMaxPerA4(115) = 15 : iUsedPerA4(115) = 15
    iMaxPerA4(116) = 15 : iUsedPerA4(116) = 15
    iMaxPerA4(117) = 15 : iUsedPerA4(117) = 15
    iMaxPerA4(118) = 15 : iUsedPerA4(118) = 15
    iMaxPerA4(119) = 15 : iUsedPerA4(119) = 15
    iMaxPerA4(120) = 15 : iUsedPerA4(120) = 15
    ' 121 deals exceed 8 * 15 = 120, so 16 per page give 128.
    iMaxPerA4(121) = 16 : iUsedPerA4(121) = 16
    iMaxPerA4(122) = 16 : iUsedPerA4(122) = 16
    iMaxPerA4(123) = 16 : iUsedPerA4(123) = 16
    iMaxPerA4(124) = 16 : iUsedPerA4(124) = 16
    iMaxPerA4(125) = 16 : iUsedPerA4(125) = 16
    iMaxPerA4(126) = 16 : iUsedPerA4(126) = 16
    iMaxPerA4(127) = 16 : iUsedPerA4(127) = 16
    iMaxPerA4(128) = 16 : iUsedPerA4(128) = 16
    ' 129 deals take 9 pages. 15 per page give 135.
    iMaxPerA4(129) = 15 : iUsedPerA4(129) = 15
    iMaxPerA4(130) = 15 : iUsedPerA4(130) = 15
    iMaxPerA4(131) = 15 : iUsedPerA4(131) = 15
    iMaxPerA4(132) = 15 : iUsedPerA4(132) = 15
    iMaxPerA4(133) = 15 : iUsedPerA4(133) = 15
    iMaxPerA4(134) = 15 : iUsedPerA4(134) = 15
    iMaxPerA4(135) = 15 : iUsedPerA4(135) = 15
    ' 136 deals exceed 135, so 16 per page give 9 * 16 = 144, which also covers 141 to 144.
    iMaxPerA4(136) = 16 : iUsedPerA4(136) = 16
    iMaxPerA4(137) = 16 : iUsedPerA4(137) = 16
    iMaxPerA4(138) = 16 : iUsedPerA4(138) = 16
    iMaxPerA4(139) = 16 : iUsedPerA4(139) = 16
    iMaxPerA4(140) = 16 : iUsedPerA4(140) = 16
    iMaxPerA4(141) = 16 : iUsedPerA4(141) = 16
    iMaxPerA4(142) = 16 : iUsedPerA4(142) = 16
    iMaxPerA4(143) = 16 : iUsedPerA4(143) = 16
    iMaxPerA4(144) = 16 : iUsedPerA4(144) = 16
    ' 145 deals take 10 pages. 15 per page give 150.
    iMaxPerA4(145) = 15 : iUsedPerA4(145) = 15
    iMaxPerA4(146) = 15 : iUsedPerA4(146) = 15
    iMaxPerA4(147) = 15 : iUsedPerA4(147) = 15
    iMaxPerA4(148) = 15 : iUsedPerA4(148) = 15
    iMaxPerA4(149) = 15 : iUsedPerA4(149) = 15
    iMaxPerA4(150) = 15 : iUsedPerA4(150) = 15
    ' 151 deals exceed 150, so 16 per page give 160, the top count.
    iMaxPerA4(151) = 16 : iUsedPerA4(151) = 16
    iMaxPerA4(152) = 16 : iUsedPerA4(152) = 16
    iMaxPerA4(153) = 16 : iUsedPerA4(153) = 16
    iMaxPerA4(154) = 16 : iUsedPerA4(154) = 16
    iMaxPerA4(155) = 16 : iUsedPerA4(155) = 16
    iMaxPerA4(156) = 16 : iUsedPerA4(156) = 16
    iMaxPerA4(157) = 16 : iUsedPerA4(157) = 16
    iMaxPerA4(158) = 16 : iUsedPerA4(158) = 16
    iMaxPerA4(159) = 16 : iUsedPerA4(159) = 16
    iMaxPerA4(160) = 16 : iUsedPerA4(160) = 16

    ' Single-page indexes run up to 8 for 16 slots, matching the ladder above.
    iDealAmountToPageSizeIndex(1) = 0
    iDealAmountToPageSizeIndex(2) = 1
    iDealAmountToPageSizeIndex(3) = 2
    iDealAmountToPageSizeIndex(4) = 2
    iDealAmountToPageSizeIndex(5) = 3
    iDealAmountToPageSizeIndex(6) = 3
    iDealAmountToPageSizeIndex(7) = 4
    iDealAmountToPageSizeIndex(8) = 4
    iDealAmountToPageSizeIndex(9) = 5
    iDealAmountToPageSizeIndex(10) = 6
    iDealAmountToPageSizeIndex(11) = 6
    iDealAmountToPageSizeIndex(12) = 6
    iDealAmountToPageSizeIndex(13) = 7
    iDealAmountToPageSizeIndex(14) = 7
    iDealAmountToPageSizeIndex(15) = 7
    iDealAmountToPageSizeIndex(16) = 8
    
    ' Here index 5 = 9 slots, 6 = 12, 7 = 15 and 8 = 16, the same ladder as iMaxPerA4.
    iDealAmountToPageSizeIndex(17) = 5
    iDealAmountToPageSizeIndex(18) = 5
    ' Two-page counts 19 to 24 use 12 slots and take index 6. 25 to 30 use 15 slots and take 7. 31
    ' and 32 use 16 slots and take 8.
    For ii = 19 To 24 : iDealAmountToPageSizeIndex(ii) = 6 : Next ii
    For ii = 25 To 30 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    iDealAmountToPageSizeIndex(31) = 8
    iDealAmountToPageSizeIndex(32) = 8
    
    ' Three-page counts 33 to 36 use 12-slot rows and take 6. 37 to 45 use 15 and take 7. 46 to 48
    ' use 16 and take 8.
    For ii = 33 To 36 : iDealAmountToPageSizeIndex(ii) = 6 : Next ii
    For ii = 37 To 45 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    For ii = 46 To 48 : iDealAmountToPageSizeIndex(ii) = 8 : Next ii
    ' This range includes 56 and 57, whose rows use 16 slots. The single assignments at the end
    ' correct them.
    For ii = 49 To 60 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    For ii = 61 To 64 : iDealAmountToPageSizeIndex(ii) = 8 : Next ii
    ' This range includes 68, 70 and 72, whose rows use 16 slots. They are also corrected at the
    ' end.
    For ii = 65 To 75 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    For ii = 76 To 80 : iDealAmountToPageSizeIndex(ii) = 8 : Next ii
    For ii = 81 To 90 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    ' This fills 91 to 160 with the 16-slot index. The loops that follow set the 15-slot ranges
    ' inside it, so they must run after this line.
    For ii = 91 To 160 : iDealAmountToPageSizeIndex(ii) = 8 : Next ii
    ' Each range here matches a block of rows whose iMaxPerA4 is 15: 97 to 105, 113 to 120, 129 to
    ' 135 and 145 to 150.
    For ii = 97 To 105 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    For ii = 113 To 120 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    For ii = 129 To 135 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    For ii = 145 To 150 : iDealAmountToPageSizeIndex(ii) = 7 : Next ii
    
    ' These single counts use 16 slots although they fall inside a 15-slot range set above. They
    ' must come last or a range loop would overwrite them.
    iDealAmountToPageSizeIndex(56) = 8
    iDealAmountToPageSizeIndex(57) = 8
    iDealAmountToPageSizeIndex(68) = 8
    iDealAmountToPageSizeIndex(70) = 8
    iDealAmountToPageSizeIndex(72) = 8
    
    End If
    
    ' True is set again here, so a normal finish and a finish after Retry or Ignore both return
    ' True.
    fSetPageDivision16 = True
    
    myRoutine = "successfully out of fSetPageDivision16"
    Exit Function
myErrHandler:
      ' The handler shows Err.Description with myErrPr. Retry repeats the statement, and Ignore
      ' leaves the failing entry unchanged.
      theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
      Select Case theAns
          Case vbAbort: Exit Function
          Case vbRetry: Resume
          Case vbIgnore: Resume Next
      End Select
      
End Function
''' <summary>
''' This builds the division for a layout holding up to 8 deals. The result starts as True, so
''' choosing Abort also returns True.
''' </summary>
Public Function fSetPageDivision08(ByRef iPP As Integer, ByRef jPI As Integer) As Boolean
    Dim ii As Integer
    Dim iPages As Integer
    ' As in the 16 table, the result is True from the start and stays True on every path.
    fSetPageDivision08 = True
    
    On Error GoTo myErrHandler
    myRoutine = "fSetPageDivision08"
    
    For ii = 1 To 160
        ' With iPP = 8, 8 deals give 1 page, 9 give 2, 17 give 3, and 160 deals give 159 \ 8 + 1 =
        ' 20 pages.
        iPages = (ii - 1) \ iPP + 1
        iPagesPerA4(ii) = iPages
        iDealAmountToPageSizeIndex(ii) = jPI
        iMaxPerA4(ii) = iPP
        If bFillFirstPageTotally = True Then
            iUsedPerA4(ii) = iPP
        Else
            ' For 9 deals the last page holds 9 - 8 = 1 deal.
            iUsedPerA4(ii) = ii - (iPages - 1) * iPP
        End If
    Next ii
    
    If bLockToSelection = False Then
        
    ' iStartView is refreshed before the override rows.
    bOK = fStartView()
    
    ' Up to 8 deals fit on one page, and iMaxPerA4 picks 1, 2, 4, 6 or 8 slots.
    For ii = 1 To 8 : iUsedPerA4(ii) = ii : Next ii
    iMaxPerA4(1) = 1
    iMaxPerA4(2) = 2
    ' The ladder has no 3-slot step, so 3 deals use the 4-slot layout. Likewise 5 deals use 6 and
    ' 7 deals use 8.
    iMaxPerA4(3) = 4
    iMaxPerA4(4) = 4
    iMaxPerA4(5) = 6
    iMaxPerA4(6) = 6
    iMaxPerA4(7) = 8
    iMaxPerA4(8) = 8
    
    ' 9 deals take ceil(9 / 8) = 2 pages of 6 slots, which leaves room for 12.
    iMaxPerA4(9) = 6 : iUsedPerA4(9) = 6
    iMaxPerA4(10) = 6 : iUsedPerA4(10) = 6
    iMaxPerA4(11) = 6 : iUsedPerA4(11) = 6
    iMaxPerA4(12) = 6 : iUsedPerA4(12) = 6
    ' 13 deals exceed 2 * 6 = 12, so 7 per page on 8 slots give 14.
    iMaxPerA4(13) = 8 : iUsedPerA4(13) = 7
    iMaxPerA4(14) = 8 : iUsedPerA4(14) = 7
    iMaxPerA4(15) = 8 : iUsedPerA4(15) = 8
    iMaxPerA4(16) = 8 : iUsedPerA4(16) = 8
    ' 17 deals take 3 pages. 6 per page give exactly 18.
    iMaxPerA4(17) = 6 : iUsedPerA4(17) = 6
    iMaxPerA4(18) = 6 : iUsedPerA4(18) = 6
    ' 19 deals exceed 3 * 6 = 18, so 7 per page on 8 slots give 21.
    iMaxPerA4(19) = 8 : iUsedPerA4(19) = 7
    iMaxPerA4(20) = 8 : iUsedPerA4(20) = 8
    iMaxPerA4(21) = 8 : iUsedPerA4(21) = 7
    iMaxPerA4(22) = 8 : iUsedPerA4(22) = 8
    iMaxPerA4(23) = 8 : iUsedPerA4(23) = 8
    iMaxPerA4(24) = 8 : iUsedPerA4(24) = 8
    ' 25 deals take 4 pages. 7 per page give 28.
    iMaxPerA4(25) = 8 : iUsedPerA4(25) = 7
    iMaxPerA4(26) = 8 : iUsedPerA4(26) = 7
    iMaxPerA4(27) = 8 : iUsedPerA4(27) = 7
    iMaxPerA4(28) = 8 : iUsedPerA4(28) = 8
    ' 29 deals exceed 4 * 7 = 28, so full 8-slot pages give 32.
    iMaxPerA4(29) = 8 : iUsedPerA4(29) = 8
    iMaxPerA4(30) = 8 : iUsedPerA4(30) = 8
    iMaxPerA4(31) = 8 : iUsedPerA4(31) = 8
    iMaxPerA4(32) = 8 : iUsedPerA4(32) = 8
    ' 33 deals take 5 pages. 7 per page give exactly 35.
    iMaxPerA4(33) = 8 : iUsedPerA4(33) = 7
    iMaxPerA4(34) = 8 : iUsedPerA4(34) = 7
    iMaxPerA4(35) = 8 : iUsedPerA4(35) = 7
    ' Every count from 36 upward is set to full 8-slot pages here. The exceptions after the loop
    ' must follow it or they would be overwritten.
    For ii = 36 To 160
        ' For example, 36 deals take 5 pages of 8 for 40 places, and 160 deals take 20 full pages.
        iMaxPerA4(ii) = 8 : iUsedPerA4(ii) = 8
    Next ii
    ' 41 deals take 6 pages, and 7 used slots per page give room for 42. 49 deals take 7 pages of
    ' 7, which is exactly 49.
    iUsedPerA4(41) = 7 : iUsedPerA4(42) = 7
    ' 49 deals take (49 - 1) \ 8 + 1 = 7 pages. 7 used slots each hold all 49.
    iUsedPerA4(49) = 7

    ' Single-page indexes: 1 deal uses 1 slot at index 0 and 2 deals use 2 slots at index 1. 3 to
    ' 8 deals share the 4-, 6- and 8-slot steps.
    iDealAmountToPageSizeIndex(1) = 0
    iDealAmountToPageSizeIndex(2) = 1
    iDealAmountToPageSizeIndex(3) = 2
    iDealAmountToPageSizeIndex(4) = 2
    iDealAmountToPageSizeIndex(5) = 3
    iDealAmountToPageSizeIndex(6) = 3
    iDealAmountToPageSizeIndex(7) = 4
    iDealAmountToPageSizeIndex(8) = 4
    
    ' Index 3 means 6 slots and index 4 means 8 slots, matching iMaxPerA4 for the same count.
    For ii = 9 To 12 : iDealAmountToPageSizeIndex(ii) = 3 : Next ii
    For ii = 13 To 16 : iDealAmountToPageSizeIndex(ii) = 4 : Next ii
    ' The three-page counts 17 and 18 use 6-slot rows and take index 3. Every count from 19 to 160
    ' uses 8 slots and takes 4.
    For ii = 17 To 18 : iDealAmountToPageSizeIndex(ii) = 3 : Next ii
    For ii = 19 To 160 : iDealAmountToPageSizeIndex(ii) = 4 : Next ii
    
    End If
    
    ' Reached after the overrides or after they were skipped. Retry and Ignore from the handler
    ' also lead here.
    fSetPageDivision08 = True
    
    myRoutine = "successfully out of fSetPageDivision08"
    Exit Function
myErrHandler:
      ' The title names fSetPageDivision08 while the body runs, because myRoutine is not changed
      ' before the success line.
      theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
      Select Case theAns
          Case vbAbort: Exit Function
          Case vbRetry: Resume
          Case vbIgnore: Resume Next
      End Select
    
    
End Function
''' <summary>
''' This sets one value per page-size index from 0 to 14, the range that the tables above produce.
''' It always returns True.
''' </summary>
Public Function fStartView() As Boolean
    ' Each entry is keyed by page-size index, so the array must accept indexes 0 to 14. The
    ' function reads no input and writes the same fifteen values on every call.
    iStartView(0) = 5
    iStartView(1) = 5
    iStartView(2) = 3
    iStartView(3) = 4
    iStartView(4) = 4
    iStartView(5) = 5
    iStartView(6) = 2
    iStartView(7) = 3
    iStartView(8) = 2
    iStartView(9) = 3
    iStartView(10) = 1
    iStartView(11) = 1
    iStartView(12) = 0
    iStartView(13) = 1
    iStartView(14) = 1
    ' The result does not depend on anything. Callers that store it in bOK always get True.
    fStartView = True
End Function
''' <summary>
''' This returns True for any count; the argument is not read.
''' </summary>
Public Function fCanWeUseBiggerTextSize(ByRef iDealsToPrintLocal As Integer) As Boolean
    ' The ByRef parameter is neither read nor assigned, so the caller's variable is left as it
    ' was.
    fCanWeUseBiggerTextSize = True
End Function
''' <summary>
''' This applies only the first pass, whatever bLockToSelection is, so every count uses layout jPI
''' with iPP slots. The result starts as True, so choosing Abort also returns True.
''' </summary>
Public Function fSetPageDivisionOther(ByRef iPP As Integer, ByRef jPI As Integer) As Boolean
    Dim ii As Integer
    Dim iPages As Integer
    ' This is set to True again after the loop. A call that ends through Abort in the handler also
    ' returns True.
    fSetPageDivisionOther = True
    
    On Error GoTo myErrHandler
    ' The routine name appears in the title of any error box raised by the loop below.
    myRoutine = "fSetPageDivisionOther"
        
    For ii = 1 To 160
        ' A zero iPP fails here with a division error and opens the error box.
        iPages = (ii - 1) \ iPP + 1
        iPagesPerA4(ii) = iPages
        iDealAmountToPageSizeIndex(ii) = jPI
        ' With no overrides, iMaxPerA4 equals iPP and iDealAmountToPageSizeIndex equals jPI for
        ' all 160 counts.
        iMaxPerA4(ii) = iPP
        If bFillFirstPageTotally = True Then
            iUsedPerA4(ii) = iPP
        Else
            ' For example, with iPP = 12 and 30 deals the first pass gives 29 \ 12 + 1 = 3 pages.
            ' The last page holds 30 - 2 * 12 = 6 deals.
            iUsedPerA4(ii) = ii - (iPages - 1) * iPP
        End If
    Next ii
    
    ' Reached after all 160 counts, including after Retry or Ignore from the handler.
    fSetPageDivisionOther = True
    myRoutine = "successfully out of fSetPageDivisionOther"
    Exit Function
myErrHandler:
      ' The same handler as in the tables above. With Ignore, each failing count keeps its earlier
      ' array values, and the loop goes on to the next count.
      theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)
      Select Case theAns
          Case vbAbort: Exit Function
          Case vbRetry: Resume
          Case vbIgnore: Resume Next
      End Select
      
      
End Function
End Module
