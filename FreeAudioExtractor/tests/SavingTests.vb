''' <summary>
''' Saves selections through the menu items that TestMedia.Save clicks by index: 0 keeps the source
''' format, 1 to 5 are MP3, WAV, Ogg, FLAC and WMA. Selected adds a file and sets its inclusive
''' start and end frames. Bytes sums the frame lengths over that range, which is what a stream copy
''' must write before any header or tag.
''' </summary>
Public Class SavingTests
    Private Shared Function Selected(ByVal m As main, ByVal file As String, ByVal first As Integer, ByVal last As Integer) As soundfiles
        Dim sound As soundfiles = Add(m, file)
        sound.xStartSample = first
        sound.xEndSample = last
        Return sound
    End Function

    Private Shared Function Bytes(ByVal sound As soundfiles, ByVal first As Integer, ByVal last As Integer) As Long
        Dim total As Long = 0
        For i As Integer = first To last
            total += sound.myDemuxer.audioFormat.mFrameLens(i)
        Next
        Return total
    End Function

    <Fact>
    Public Sub A_stream_copy_of_an_MP3_selection_writes_the_selected_frames_and_the_ID3v1_tag()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Selected(m, Sine("copy.mp3", "-c:a libmp3lame -b:a 128k"), 20, 60)
        sound.m_title = "Song"
        sound.m_track = "7"
        sound.TagGetDone = True
        Dim saved As String = Save(m, sound, 0)
        ' The copy holds exactly frames 20 to 60 plus 128 bytes, the size of the ID3v1 tag
        ' appended after them.
        Assert.Equal(Bytes(sound, 20, 60) + 128, New FileInfo(saved).Length)
        Dim tag As New id3v1(saved)
        Assert.True(tag.TagExists)
        Assert.Equal("Song", tag(id3v1.FrameTypes.Title))
        Assert.Equal("7", tag(id3v1.FrameTypes.Track))
        Assert.False(m.ListViewFile.Items(0).Checked)
        ' A finished save unchecks its row and leaves its progress bar full.
        Assert.Equal(100, m.ProgressBars(0).Value)
        ' A selection of a single frame.
        sound.xStartSample = 30
        ' Start and end on the same frame must still write that one frame, not nothing.
        sound.xEndSample = 30
        saved = Save(m, sound, 0)
        Assert.Equal(Bytes(sound, 30, 30) + 128, New FileInfo(saved).Length)
        Assert.Equal(100, m.ProgressBars(0).Value)
    End Sub

    <Fact>
    Public Sub A_WAV_selection_gets_a_44_byte_header()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Selected(m, Sine("copy.wav", "-c:a pcm_s16le"), 50, 99)
        Dim saved As String = Save(m, sound, 0)
        Dim data() As Byte = File.ReadAllBytes(saved)
        Dim length As Long = Bytes(sound, 50, 99)
        Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(data, 0, 4))
        ' Offset 4 holds the RIFF size, which is the data length plus the 36 header bytes that
        ' follow the size field.
        Assert.Equal(length + 36, BitConverter.ToInt32(data, 4))
        Assert.Equal("data", Text.Encoding.ASCII.GetString(data, 36, 4))
        Assert.Equal(length, BitConverter.ToInt32(data, 40))
        Assert.Equal(44100, BitConverter.ToInt32(data, 24))
        ' The file is the 44-byte header, the data, and 128 more bytes after the data.
        Assert.Equal(length + 44 + 128, data.Length)
        ' Frames 50 to 99 are 50 frames that probe as exactly 1 second, so each WAV frame here
        ' spans 1/50 s, or 882 stereo samples.
        Assert.Equal("1.000000", Probe(saved, "format=duration"))
    End Sub

    <Fact>
    Public Sub A_raw_AAC_selection_gets_ADTS_headers()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Selected(m, Sine("copy.aac", "-c:a aac"), 0, 85)
        Dim saved As String = Save(m, sound, 0)
        Assert.Equal("aac,44100,2", Probe(saved, "stream=codec_name,sample_rate,channels"))
        ' Every one of the 86 frames gets its own 7-byte ADTS header.
        Assert.Equal(Bytes(sound, 0, 85) + 86 * 7, New FileInfo(saved).Length)
        ' Frames of 100 bytes, but for the second, one byte longer than the first.
        Dim aac As New AacAnalyzer
        aac.getSpecificFromData(&H12, &H10)
        Dim made As String = Path.Combine(Folder, "sizes.aac")
        Using out As New BinaryWriter(File.Create(made))
            For i As Integer = 0 To 29
                ' getAACHeader returns 8 bytes with a leading 0, so writing 7 bytes from offset 1
                ' writes the header alone. Its argument is the payload length: 101 for frame 1,
                ' 100 for the rest.
                out.Write(aac.getAACHeader(If(i = 1, 101, 100)), 1, 7)
                ' A VB array bound is its last index, so these arrays hold 101 and 100 bytes,
                ' matching the lengths in the headers.
                out.Write(New Byte(If(i = 1, 100, 99)) {})
            Next
        End Using
        sound = Selected(m, made, 1, 10)
        ' Frames 1 to 10 include the odd-sized frame, so the output is their payload bytes plus 10
        ' × 7 bytes of headers.
        Assert.Equal(Bytes(sound, 1, 10) + 10 * 7, New FileInfo(Save(m, sound, 0)).Length)
    End Sub

    <Fact>
    Public Sub A_save_as_Wav_encodes_the_selection()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Selected(m, Sine("encode.mp3", "-c:a libmp3lame -b:a 128k"), 38, 115)
        Dim saved As String = Save(m, sound, 2)
        Assert.EndsWith(".wav", saved)
        Assert.Equal("pcm_s16le", Probe(saved, "stream=codec_name"))
        ' Frames 38 to 115 are 78 MP3 frames, about 78 × 26.12 ≈ 2.04 s, within 1.8–2.3 s.
        Assert.InRange(Val(Probe(saved, "format=duration")), 1.8, 2.3)
        ' The converter's progress fills the second half of the bar.
        Assert.Equal(100, m.ProgressBars(fileList.IndexOf(sound)).Value)
    End Sub

    <Fact>
    Public Sub The_ID3v1_tag_is_read_back_and_replaced_in_place()
        Dim mp3 As String = Sine("tag.mp3", "-c:a libmp3lame")
        Dim size As Long = New FileInfo(mp3).Length
        Dim tag As New id3v1(mp3)
        Assert.False(tag.TagExists)
        tag(id3v1.FrameTypes.Artist) = "First"
        tag(id3v1.FrameTypes.Genre) = "17"
        ' Update writes the tag to disk, and a fresh id3v1 then reads it back from the file.
        tag.Update()
        tag = New id3v1(mp3)
        Assert.Equal("First", tag(id3v1.FrameTypes.Artist))
        Assert.Equal("17", tag(id3v1.FrameTypes.Genre))
        tag(id3v1.FrameTypes.Artist) = "Second"
        tag.Update()
        tag = New id3v1(mp3)
        Assert.Equal("Second", tag(id3v1.FrameTypes.Artist))
        ' After two updates the file has grown by one 128-byte tag only, so the second update
        ' overwrote the first tag rather than appending another.
        Assert.Equal(size + 128, New FileInfo(mp3).Length)
    End Sub

    <Fact>
    Public Sub Cancel_stops_a_save_and_leaves_the_row_checked()
        Dim m As main = MainForm()
        ' The WAV frames are 20 ms, so frames 10 to 5000 make 4991 frames, about 99.8 s of output.
        Dim sound As soundfiles = Selected(m, Sine("long.wav", "-c:a pcm_s16le", 120), 10, 5000)
        m.ListViewFile.Items(0).Checked = True
        ' The slowest FLAC level: the encode lasts long enough for Cancel to land while it runs.
        mFlacQuality = 12
        m.FlacToolStripMenuItem.PerformClick()
        ' Waiting for the converter to reach 50 makes Cancel arrive while the encode is running.
        WaitFor(Function() sound.ConverterCurValue >= 50)
        m.CancelBtn.PerformClick()
        ' The Add button becomes enabled again once the run has stopped.
        WaitFor(Function() m.addFile.Enabled)
        Assert.True(m.addFile.Enabled)
        Assert.True(m.ListViewFile.Items(0).Checked)
        ' A cancelled encode may leave a partial file, but none may last over 90 s. A complete
        ' output of this selection would last about 99.8 s.
        Assert.Empty(Directory.GetFiles(Folder, "long*.flac").Where(Function(f) Val(Probe(f, "format=duration")) > 90))
    End Sub

    <Fact>
    Public Sub A_Wma_or_Mp3_save_carries_the_set_tags_and_none_of_the_sources()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Add(m, Sine("tagged.mp3", "-c:a libmp3lame -metadata title=Old -metadata comment=Old"))
        sound.m_title = "New"
        sound.m_artist = "Artist"
        sound.m_comment = ""
        sound.m_track = "2"
        sound.TagGetDone = True
        ' LAME counts as found, as with a lame_enc.dll in the program's folder.
        mlameFound = True
        m.UpdateMp3Enable()
        ' A genre's number, and a name as short as a number.
        For Each genre As String() In {New String() {"17", "Rock"}, New String() {"Pop", "Pop"}}
            sound.m_genre = genre(0)
            ' Modes 5 and 1 are WMA and MP3 in TestMedia.Save's item list.
            For Each mode As Integer In {5, 1}
                Dim saved As String = Save(m, sound, mode)
                Dim tags As String = Run("ffprobe", "-v error -show_entries format_tags -of compact=p=0 " & saved)
                ' Encoder tags are dropped and the rest sorted. Only the four set tags may remain:
                ' the source's title and comment of "Old" must be gone, and the empty comment must
                ' not be written. The genre number 17 comes out as the name Rock, while Pop stays
                ' Pop.
                Assert.Equal("tag:artist=Artist|tag:genre=" & genre(1) & "|tag:title=New|tag:track=2", String.Join("|", tags.Split("|"c).Where(Function(t) Not t.StartsWith("tag:encoder=")).OrderBy(Function(t) t)))
            Next
        Next
    End Sub

    <Fact>
    Public Sub The_tag_dialog_shows_a_short_genre_name_and_saves_its_number()
        MainForm()
        Dim sound As New soundfiles
        sound.m_genre = "Pop"
        Dim dialog As New tagfrm
        dialog.myFile = sound
        dialog.Show()
        Assert.Equal("Pop", dialog.genreText.Text)
        dialog.Button1.PerformClick()
        ' The dialog shows the name Pop but stores the genre as its number, 13.
        Assert.Equal("13", sound.m_genre)
    End Sub

    <Fact>
    Public Sub Closing_the_window_leaves_another_running_instance_alone()
        ' Under Mono another instance shows as mono-sgen: a process of the program's name stands
        ' for it, as Windows names one.
        Dim program As String = Path.Combine(Folder, "FreeAudioExtractor")
        Directory.CreateDirectory(Folder)
        ' /bin/sleep is copied under the program's name, so that another running instance can be
        ' simulated.
        Run("cp", "/bin/sleep " & program)
        Dim other As Process = Process.Start(New ProcessStartInfo(program, "60") With {.UseShellExecute = False})
        Try
            ' The form's private FormClosed handler is invoked directly, with null sender and
            ' arguments.
            GetType(main).GetMethod("main_FormClosed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm(), New Object() {Nothing, Nothing})
            ' WaitForExit returning False after one second means the other process is still
            ' running.
            Assert.False(other.WaitForExit(1000))
        Finally
            If Not other.HasExited Then other.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub A_save_from_a_track_extracted_into_the_temporary_folder_goes_to_the_documents_folder()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Add(m, Make("one.vob", "-f lavfi -i sine=duration=3 -ac 2 -c:a ac3 -f dvd"))
        ' A track extracted from the VOB is first written under the temporary folder from
        ' getTempPathGeek, and FileName points there.
        Assert.StartsWith(getTempPathGeek(), sound.FileName)
        Save(m, sound, 0)
        ' The save is looked for in the Documents folder, under the extracted file's name with
        ' .ac3, not beside the temporary file. It is deleted afterwards so later runs start clean.
        Dim saved As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Path.GetFileNameWithoutExtension(sound.FileName) & ".ac3")
        Assert.True(File.Exists(saved))
        File.Delete(saved)
    End Sub
End Class
