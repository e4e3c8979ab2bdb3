''' <summary>
''' Edits the tags of the soundfiles object in myFile. Load translates the captions and copies each
''' tag into its control. Button1 trims the edited text back into myFile and closes the form. Genre
''' is always saved as the list index string, so a genre name found in the list comes back as its
''' position.
''' </summary>
Public Class tagfrm
    ''' <summary>
    ''' Must be assigned before the form is shown, since Load reads its fields at once.
    ''' </summary>
    Public myFile As soundfiles
    Private Sub tagfrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'translate
        Me.Text = language.Langue(65)
        Label1.Text = language.Langue(66)
        Label2.Text = language.Langue(67)
        Label3.Text = language.Langue(68)
        Label4.Text = language.Langue(69)
        Label5.Text = language.Langue(70)
        Label6.Text = language.Langue(71)
        Label7.Text = language.Langue(72)
        Button1.Text = language.Langue(73)

        albumText.Text = myFile.m_album
        artistText.Text = myFile.m_artist
        titleText.Text = myFile.m_title
        ' A genre of up to three digits is read as a list position, e.g. "8" selects Jazz; Val
        ' gives 0 for an empty genre. A name, however short, is looked up below.
        If Len(myFile.m_genre) <= 3 And Not myFile.m_genre Like "*[!0-9]*" Then
            Dim genreIndex As Integer = Val(myFile.m_genre)
            ' A number past the list end, such as "200", falls back to entry 12.
            If genreIndex < 0 OrElse genreIndex >= genreText.Items.Count Then genreIndex = 12
            genreText.SelectedIndex = genreIndex
        Else
            Dim a As Integer
            Dim trovato As Boolean = False
            ' Exact match against each entry; a miss also falls back to entry 12.
            For a = 0 To (genreText.Items.Count - 1)
                If genreText.Items(a) = myFile.m_genre Then
                    trovato = True
                    Exit For
                End If
            Next
            If trovato Then
                genreText.Text = myFile.m_genre
            Else : genreText.SelectedIndex = 12
            End If
        End If
        TrackText.Text = myFile.m_track
        yearText.Text = myFile.m_year
        commentText.Text = myFile.m_comment
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        myFile.m_album = Trim(albumText.Text)
        myFile.m_artist = Trim(artistText.Text)
        myFile.m_title = Trim(titleText.Text)
        ' Saves "-1" when no entry is selected.
        myFile.m_genre = genreText.SelectedIndex.ToString
        myFile.m_track = Trim(TrackText.Text)
        myFile.m_year = Trim(yearText.Text)
        myFile.m_comment = Trim(commentText.Text)
        Me.Close()
    End Sub
End Class
