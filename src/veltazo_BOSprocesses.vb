Module veltazo_BOSprocesses
    Public iNewCounter As Int32
    Public bFNot_isShown As Boolean

    ''' <summary>
    ''' The picture of an icon handle, at the icon's own size when iWidth or iHeight is 0.
    ''' </summary>
    Public Function CreatePicture(ByVal hIcon As Integer, ByVal iIconType As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer) As Image
        Dim bmp As Bitmap = Icon.FromHandle(New IntPtr(hIcon)).ToBitmap()
        If iWidth > 0 And iHeight > 0 Then
            Return New Bitmap(bmp, iWidth, iHeight)
        End If
        Return bmp
    End Function
End Module
