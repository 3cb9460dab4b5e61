''' <summary>
''' On load, asks for one INI file in a dialog starting at BOS\Events\ on the drive root of the
''' application folder, so a startup path of C:\Apps\X starts at C:\BOS\Events\. Stores the chosen
''' path in the shared sInifileWithfolder, or an empty string if the dialog is not confirmed.
''' </summary>
Public Class frmForIniSelection

    Private Sub frmForIniSelection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sAppPath As String
        sAppPath = Application.StartupPath
        '
        With myIniFileDLG
            .DefaultExt = "ini"
            .Multiselect = False
            .Title = "Select the INI-file to be used for information"
            .InitialDirectory = sAppPath.Substring(0, 3) + "BOS\Events\"
            .Filter = "INI files (*.ini)|*.ini|All files (*.*)|*.*"
            .FilterIndex = 1
            .FileName = ""
        End With
        If (myIniFileDLG.ShowDialog() = DialogResult.OK) Then
            sInifileWithfolder = myIniFileDLG.FileName
        Else
            'error or escape pressed in the save file dialog box
            sInifileWithfolder = ""
        End If
    End Sub
End Class
