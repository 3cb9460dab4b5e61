Module veltaZo_BOScommand
    ' one entry a page: the first and last deal number printed on it
    Public iFirstDealOnPage(160) As Int32
    Public iLastDealOnPage(160) As Int32
    ' the page that a deal number is printed on
    Public iDealNoToPageNo(160) As Int32
End Module
