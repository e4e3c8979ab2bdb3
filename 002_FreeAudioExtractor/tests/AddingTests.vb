Public Class AddingTests
    <Fact>
    Public Sub The_Adder_adds_a_row_a_progress_bar_and_the_file()
        Dim m As main = MainForm()
        Dim mp3 As String = Sine("add.mp3", "-c:a libmp3lame -b:a 128k")
        Dim file As soundfiles = Add(m, mp3)
        Assert.Equal(1, m.ListViewFile.Items.Count)
        Assert.Equal(1, fileList.Count)
        Assert.Equal("add.mp3", m.ListViewFile.Items(0).Text)
        Assert.Equal("00:00", m.ListViewFile.Items(0).SubItems(1).Text)
        Assert.Equal("00:05", m.ListViewFile.Items(0).SubItems(2).Text)
        Assert.NotNull(m.ProgressBars(0))
        Assert.Equal(44100, file.SampleRate)
        Assert.InRange(file.Duration, 4, 5)
    End Sub

    <Fact>
    Public Sub A_text_file_named_mp3_is_not_recognised()
        Dim fake As String = Path.Combine(Folder, "fake.mp3")
        Directory.CreateDirectory(Folder)
        File.WriteAllText(fake, New String("x"c, 5000))
        Assert.Equal(0, New soundfiles().scanInfo(fake))
    End Sub

    <Fact>
    Public Sub Only_the_known_extensions_can_be_dropped()
        Dim canAddFile As Reflection.MethodInfo = GetType(main).GetMethod("canAddFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim m As main = MainForm()
        Assert.True(canAddFile.Invoke(m, New Object() {"/music/clip.MP4"}))
        Assert.True(canAddFile.Invoke(m, New Object() {"song.ac3"}))
        Assert.False(canAddFile.Invoke(m, New Object() {"notes.txt"}))
    End Sub
End Class
