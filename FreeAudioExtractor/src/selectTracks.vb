''' <summary>
''' Lets the user choose a track from ComboBox1; Button1 stores its zero-based index, or -1 if none
''' is chosen, in functions._SelectTRACK and closes.
''' </summary>
Public Class selectTracks

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        functions._SelectTRACK = ComboBox1.SelectedIndex
        Me.Close()
    End Sub

    Private Sub selectTracks_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'translate
        Me.Text = language.Langue(74)
        Label1.Text = language.Langue(75)
    End Sub
End Class
