''' <summary>
''' Holds module-level constants for deck size, hand size and seat and suit indices, plus shared
''' 12-byte work arrays and a byte table sized from them.
''' </summary>
Module veltazo_dealNumber96
    Const iCardsDeck As Integer = 54
    Const iCardsHand As Integer = 13

    '// Card index
    Const iNort As Integer = 0
    Const iEast As Integer = 1
    Const iSout As Integer = 2
    Const iWest As Integer = 3
    Const iHand As Integer = 4

    '// Card Suit Index
    Const iSpad As Integer = 0
    Const iHear As Integer = 1
    Const iDiam As Integer = 2
    Const iClub As Integer = 3
    Const ISuit As Integer = 4
    ''' <summary>
    ''' Upper bound iB - 1 gives each array below 12 bytes, which is 96 bits.
    ''' </summary>
    Dim iB As Integer = 12
    Dim myOperand01(iB - 1) As Byte
    Dim myOperand02(iB - 1) As Byte
    Dim myResult(iB - 1) As Byte
    Dim myTemp96(iB - 1) As Byte
    Dim myZero(iB - 1) As Byte
    Dim myOne(iB - 1) As Byte
    ''' <summary>
    ''' Bounds are inclusive, so the indices run 0..55, 0..14 and 0..12.
    ''' </summary>
    Dim myPascal(iCardsDeck + 1, iCardsHand + 1, iB) As Byte
    Dim bOK96 As Boolean

End Module
