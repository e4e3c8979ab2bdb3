''' <summary>
''' Finds LAME's encoder, lame_enc.dll, where the Mp3 menu text tells the user to put it or in the
''' program's own folder.
''' </summary>
Public Class OurLame
    Public Shared Sub searchLame()
        mlameFound = False
        mlamePath = ""
        For Each folder As String In New String() {Environment.SystemDirectory, Application.StartupPath}
            If folder <> "" AndAlso IO.File.Exists(IO.Path.Combine(folder, "lame_enc.dll")) Then
                mlameFound = True
                mlamePath = IO.Path.Combine(folder, "lame_enc.dll")
                Exit For
            End If
        Next
        If mlameFound Then
            myMain.UpdateMp3Enable()
            myMain.trySetDefaultMp3()
        Else
            myMain.UpdateMp3Disable()
        End If
    End Sub
End Class
