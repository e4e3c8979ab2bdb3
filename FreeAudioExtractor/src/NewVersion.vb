''' <summary>
''' Shown by checkUpdate with the new version's notes in TextBox1.
''' </summary>
Public Class NewVersion
    Private Sub DownloadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadButton.Click
        ShellExecLaunchFile("http://www.audiotools.example/download.php?soft=FreeAudioExtractor", "", "")
        Me.Close()
    End Sub
End Class
