''' <summary>
''' Clears the public wait flag and stops its timer on the first tick.
''' </summary>
Public Class TimerForm
    Public bWaitForJpgPS As Boolean
    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        bWaitForJpgPS = False
        Timer.Enabled = False
    End Sub
End Class
