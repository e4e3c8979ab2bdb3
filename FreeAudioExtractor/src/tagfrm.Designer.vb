<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class tagfrm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(tagfrm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.artistText = New System.Windows.Forms.TextBox()
        Me.albumText = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.titleText = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TrackText = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.yearText = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.commentText = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.genreText = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Artist:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'artistText
        '
        Me.artistText.Location = New System.Drawing.Point(94, 23)
        Me.artistText.Name = "artistText"
        Me.artistText.Size = New System.Drawing.Size(244, 20)
        Me.artistText.TabIndex = 1
        '
        'albumText
        '
        Me.albumText.Location = New System.Drawing.Point(94, 49)
        Me.albumText.Name = "albumText"
        Me.albumText.Size = New System.Drawing.Size(244, 20)
        Me.albumText.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(15, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Album:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'titleText
        '
        Me.titleText.Location = New System.Drawing.Point(94, 75)
        Me.titleText.Name = "titleText"
        Me.titleText.Size = New System.Drawing.Size(244, 20)
        Me.titleText.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(15, 78)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Title:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(15, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Genre:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TrackText
        '
        Me.TrackText.Location = New System.Drawing.Point(94, 127)
        Me.TrackText.Name = "TrackText"
        Me.TrackText.Size = New System.Drawing.Size(244, 20)
        Me.TrackText.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(15, 130)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Track:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'yearText
        '
        Me.yearText.Location = New System.Drawing.Point(94, 153)
        Me.yearText.Name = "yearText"
        Me.yearText.Size = New System.Drawing.Size(243, 20)
        Me.yearText.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(15, 156)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(73, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Year:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'commentText
        '
        Me.commentText.Location = New System.Drawing.Point(94, 179)
        Me.commentText.Name = "commentText"
        Me.commentText.Size = New System.Drawing.Size(243, 20)
        Me.commentText.TabIndex = 13
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(12, 182)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(76, 17)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Comment:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'genreText
        '
        Me.genreText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.genreText.FormattingEnabled = True
        Me.genreText.Items.AddRange(New Object() {"Blues", "Classic Rock", "Country", "Dance", "Disco", "Funk", "Grunge", "Hip-Hop", "Jazz", "Metal", "New Age", "Oldies", "Other", "Pop", "R&B", "Rap", "Reggae", "Rock", "Techno", "Industrial", "Alternative", "Ska", "Death Metal", "Pranks", "Soundtrack", "Euro-Techno", "Ambient", "Trip-Hop", "Vocal", "Jazz+Funk", "Fusion", "Trance", "Classical", "Instrumental", "Acid", "House", "Game", "Sound Clip", "Gospel", "Noise", "Alternative Rock", "Bass", "Soul", "Punk", "Space", "Meditative", "Instrumental Pop", "Instrumental Rock", "Ethnic", "Gothic", "Darkwave", "Techno-Industrial", "Electronic", "Pop-Folk", "Eurodance", "Dream", "Southern Rock", "Comedy", "Cult", "Gangsta", "Top 40", "Christian Rap", "Pop/Funk", "Jungle", "Native US", "Cabaret", "New Wave", "Psychadelic", "Rave", "Showtunes", "Trailer", "Lo-Fi", "Tribal", "Acid Punk", "Acid Jazz", "Polka", "Retro", "Musical", "Rock & Roll", "Hard Rock", "Folk", "Folk-Rock", "National Folk", "Swing", "Fast Fusion", "Bebob", "Latin", "Revival", "Celtic", "Bluegrass", "Avantgarde", "Gothic Rock", "Progressive Rock", "Psychedelic Rock", "Symphonic Rock", "Slow Rock", "Big Band", "Chorus", "Easy Listening", "Acoustic ", "Humour", "Speech", "Chanson", "Opera", "Chamber Music", "Sonata", "Symphony", "Booty Bass", "Primus", "Porn Groove", "Satire", "Slow Jam", "Club", "Tango", "Samba", "Folklore", "Ballad", "Power Ballad", "Rhytmic Soul", "Freestyle", "Duet", "Punk Rock", "Drum Solo", "Acapella", "Euro-House", "Dance Hall", "Goa", "Drum & Bass", "Club-House", "Hardcore", "Terror", "Indie", "BritPop", "Negerpunk", "Polsk Punk", "Beat", "Christian Gangsta", "Heavy Metal", "Black Metal", "Crossover", "Contemporary C", "Christian Rock", "Merengue", "Salsa", "Thrash Metal", "Anime", "JPop", "SynthPop"})
        Me.genreText.Location = New System.Drawing.Point(94, 100)
        Me.genreText.Name = "genreText"
        Me.genreText.Size = New System.Drawing.Size(243, 21)
        Me.genreText.TabIndex = 14
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(118, 223)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(114, 32)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "Ok"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'tagfrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(350, 267)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.genreText)
        Me.Controls.Add(Me.commentText)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.yearText)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TrackText)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.titleText)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.albumText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.artistText)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "tagfrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tag Editor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents artistText As System.Windows.Forms.TextBox
    Friend WithEvents albumText As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents titleText As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TrackText As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents yearText As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents commentText As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents genreText As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
