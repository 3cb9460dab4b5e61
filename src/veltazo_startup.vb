''' <summary>
''' Holds shared startup state and fills the two-row sXchange table with three character pairs. Row
''' 0 holds a hyphen, a double quote and a space, and row 1 holds the character paired with each in
''' the same column. fFillXchange returns True once all three pairs are set, or False if an error is
''' raised while filling.
''' </summary>
Module veltazo_startup
    Public sInifileWithfolder As String
    Public b64bit As Boolean
    Public bGhostFound As Boolean
    Public Function fFillXchange() As Boolean
        Dim z, i As Integer
        Dim t As String
        On Error GoTo errHandler
        '
        sXchange(0, 0) = "-"
        sXchange(1, 0) = "¼"    'Chr(188)
        '
        sXchange(0, 1) = """"   ' Chr(34)
        sXchange(1, 1) = "¾"    'Chr(190)
        '
        sXchange(0, 2) = " "    'Chr(32)
        sXchange(1, 2) = "¿"    'Chr(191)
        '
        t = "in fill exchange "
        For z = 0 To 1
            For i = 0 To 2
                t = t & sXchange(z, i) & "<-->"
            Next i
        Next z
        Debug.WriteLineIf(False, t)
        '
        fFillXchange = True
        GoTo exitHandler
errHandler:
        fFillXchange = False ' false is error: return code
        Debug.WriteLineIf(False, "not filled")
exitHandler:
    End Function
End Module
