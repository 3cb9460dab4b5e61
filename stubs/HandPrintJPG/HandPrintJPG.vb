' Stand-in for the maker's HandPrintJPG converter, which fMakePSfromJPG starts from the exe's
' folder with the path of a JPG as its one argument. It writes <name>.ps beside <name>.jpg: the
' JPEG embedded whole (ASCIIHex, then DCTDecode), drawn 1 point per pixel at the origin, laid out
' as fScaleLogo rewrites it and fReadImageCode cuts it out (the image code runs from
' "/languagelevel" up to "%%EOF").
Imports System.IO
Imports System.Text

Module HandPrintJPG
    Function Main(ByVal args() As String) As Integer
        Dim sJpg As String = args(0)
        Dim sPs As String = Left(sJpg, InStrRev(sJpg, ".")) & "ps"
        Dim b() As Byte = File.ReadAllBytes(sJpg)
        ' The pixel size and colour count come from the first SOF marker (C0..CF but C4, C8, CC):
        ' after its length come precision, height, width and the number of components.
        Dim i As Integer = 2
        Do While Not (b(i + 1) >= &HC0 And b(i + 1) <= &HCF And b(i + 1) <> &HC4 And b(i + 1) <> &HC8 And b(i + 1) <> &HCC)
            i = i + 2 + b(i + 2) * 256 + b(i + 3)
        Loop
        Dim iHeight As Integer = b(i + 5) * 256 + b(i + 6)
        Dim iWidth As Integer = b(i + 7) * 256 + b(i + 8)
        Dim iColours As Integer = b(i + 9)
        Dim sSpace As String = If(iColours = 1, "/DeviceGray", If(iColours = 4, "/DeviceCMYK", "/DeviceRGB"))

        ' fScaleLogo replaces the texts before "translate" and "scale" wherever they occur, so
        ' they are written in a form found nowhere else in the file; the hex data has no spaces.
        Dim sb As New StringBuilder
        sb.Append("%!PS-Adobe-3.0" & vbLf)
        sb.Append("%%Creator: HandPrintJPG stand-in" & vbLf)
        sb.Append("%%BoundingBox: 0 0 " & iWidth & " " & iHeight & vbLf)
        sb.Append("%%LanguageLevel: 2" & vbLf)
        sb.Append("%%EndComments" & vbLf)
        sb.Append("/languagelevel where {pop languagelevel} {1} ifelse 2 lt {(JPEG image needs PostScript level 2) print flush stop} if" & vbLf)
        sb.Append("gsave" & vbLf)
        sb.Append("0.0 0.0 translate" & vbLf)
        sb.Append(iWidth & ".0 " & iHeight & ".0 scale" & vbLf)
        sb.Append(sSpace & " setcolorspace" & vbLf)
        sb.Append("<<" & vbLf)
        sb.Append("/ImageType 1" & vbLf)
        sb.Append("/Width " & iWidth & vbLf)
        sb.Append("/Height " & iHeight & vbLf)
        sb.Append("/BitsPerComponent 8" & vbLf)
        sb.Append("/Decode [" & String.Join(" ", Enumerable.Repeat("0 1", iColours)) & "]" & vbLf)
        sb.Append("/ImageMatrix [" & iWidth & " 0 0 -" & iHeight & " 0 " & iHeight & "]" & vbLf)
        sb.Append("/DataSource currentfile /ASCIIHexDecode filter /DCTDecode filter" & vbLf)
        sb.Append(">> image" & vbLf)
        For i = 0 To b.Length - 1
            sb.Append(b(i).ToString("X2"))
            If i Mod 40 = 39 Then sb.Append(vbLf)
        Next
        sb.Append(">" & vbLf)
        sb.Append("grestore" & vbLf)
        sb.Append("showpage" & vbLf)
        sb.Append("%%EOF" & vbLf)
        ' It is written whole under another name first, so no reader finds it half written.
        File.WriteAllText(sPs & ".tmp", sb.ToString, Encoding.ASCII)
        File.Move(sPs & ".tmp", sPs)
        Return 0
    End Function
End Module
