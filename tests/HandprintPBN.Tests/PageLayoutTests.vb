''' <summary>
''' The page tables that spread the deals over the pages (MaxPerPage with UserSettings=NoData).
''' </summary>
Public Class PageLayoutTests
    Private Shared ReadOnly iLadder() As Integer = {1, 2, 4, 6, 8, 9, 12, 15, 16, 18, 20, 24, 28, 32, 35}

    ''' <summary>
    ''' Every count from 1 to 160 as the even spread tables it: the pages that fDealsPerA4Common
    ''' prints (count over MaxPerPage, rounded up) hold all deals, each page no more than its
    ''' layout's slots, and the layout index names that layout. Returns the counts that fail.
    ''' </summary>
    Private Shared Function BadCounts(iMax As Integer) As List(Of String)
        Dim bad As New List(Of String)
        bFillFirstPageTotally = False
        bLockToSelection = False
        Assert.True(fSetPageDivisionMaxPerPage(iMax))
        For n As Integer = 1 To 160
            Dim iPages As Integer = 1 + (n - 1) \ iMax
            If iUsedPerA4(n) * iPages < n Or iUsedPerA4(n) > iMaxPerA4(n) Or iLadder(iDealAmountToPageSizeIndex(n)) <> iMaxPerA4(n) Then
                bad.Add(iMax & "/" & n & ": used " & iUsedPerA4(n) & " max " & iMaxPerA4(n) & " index " & iDealAmountToPageSizeIndex(n))
            End If
        Next
        Return bad
    End Function

    <Fact>
    Public Sub EveryTablePlacesEachCountWithinItsLayout()
        Dim bad As New List(Of String)
        For Each iMax In {35, 32, 28, 24, 16, 8}
            bad.AddRange(BadCounts(iMax))
        Next
        Assert.True(bad.Count = 0, String.Join("; ", bad))
    End Sub
End Class
