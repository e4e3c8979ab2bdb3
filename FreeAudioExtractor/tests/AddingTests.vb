''' <summary>
''' Builds media with ffmpeg, adds it through the Adder dialog or scans it directly with
''' soundfiles.scanInfo, and checks the list rows, the shared fileList, the frame tables and the
''' Select Track prompts. Each test that adds files calls MainForm first, which empties fileList and
''' the list view, so counts such as one row start from zero in every test. The tests also run one
''' at a time because TestMedia turns off xUnit's parallel runs, and they share one form and one
''' temporary folder.
''' </summary>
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
        ' A 5-second tone is allowed to report from 4 to 5 seconds, so encoder padding or a
        ' slightly short count does not fail the test.
        Assert.InRange(file.Duration, 4, 5)
    End Sub

    <Fact>
    Public Sub A_text_file_named_mp3_is_not_recognised()
        Dim fake As String = Path.Combine(Folder, "fake.mp3")
        Directory.CreateDirectory(Folder)
        File.WriteAllText(fake, New String("x"c, 5000))
        ' The 5000 bytes of 'x' carry the .mp3 extension but no audio frames, and 0 is the result
        ' the tests treat as "not recognised".
        Assert.Equal(0, New soundfiles().scanInfo(fake))
    End Sub

    <Fact>
    Public Sub Only_the_known_extensions_can_be_dropped()
        ' canAddFile is private, so it is reached by reflection. The MP4 case passes a full path
        ' with a capitalised extension, so the check must ignore the folder and the letter case.
        Dim canAddFile As Reflection.MethodInfo = GetType(main).GetMethod("canAddFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim m As main = MainForm()
        Assert.True(canAddFile.Invoke(m, New Object() {"/music/clip.MP4"}))
        Assert.True(canAddFile.Invoke(m, New Object() {"song.ac3"}))
        Assert.False(canAddFile.Invoke(m, New Object() {"notes.txt"}))
    End Sub

    <Fact>
    Public Sub A_WAV_whose_RIFF_size_has_a_low_byte_under_30_is_added_with_its_length()
        Dim m As main = MainForm()
        ' 264631 stereo samples and a 44-byte header: the RIFF size, 36 + 4 * 264631, ends in 0.
        Dim wav As String = Make("low.wav", "-f lavfi -i sine=duration=7 -af atrim=end_sample=264631 -ac 2 -c:a pcm_s16le -fflags +bitexact")
        ' Byte 4 is the low byte of the little-endian RIFF size: 36 + 4 × 264631 = 1058560 = 4135
        ' × 256, so that byte is 0, the case this test is about.
        Assert.Equal(0, File.ReadAllBytes(wav)(4))
        ' Checked first, so that a refused file fails here and shows no message box.
        Assert.Equal(1, New soundfiles().scanInfo(wav))
        Dim lens() As Long = Add(m, wav).myDemuxer.audioFormat.mFrameLens
        ' 264631 samples at ffmpeg's default 44100 Hz last 6.0007 s, so the length column shows
        ' 00:06.
        Assert.Equal("00:06", m.ListViewFile.Items(0).SubItems(2).Text)
        ' The data does not end on a whole frame: the last frame is as short as what is left.
        Assert.Equal(New FileInfo(wav).Length - 44, lens.Sum())
    End Sub

    <Fact>
    Public Sub A_file_another_program_holds_open_for_reading_is_read()
        Dim two As String = "-f lavfi -i sine=duration=3 -ac 2 "
        For Each file As String In {Make("held.mp3", two & "-c:a libmp3lame"), Make("held.mkv", two & "-c:a libmp3lame"),
                                    Make("held.vob", two & "-c:a ac3 -f dvd"), Make("held.wav", two & "-c:a pcm_s16le"),
                                    Make("held.ac3", two & "-c:a ac3"), Make("held.aac", two & "-c:a aac")}
            ' While this stream holds the file with FileShare.Read, a second open succeeds only if
            ' it asks for read access and allows read sharing. Each of the six containers scanning
            ' to 1 shows the scanner opens them that way.
            Using held As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read)
                Assert.Equal(1, New soundfiles().scanInfo(file))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub A_steady_tone_keeps_a_steady_level_in_mono_and_low_rate_MP3_and_in_AAC()
        For Each file As String In {Make("mono.mp3", "-f lavfi -i sine=duration=3 -ac 1 -c:a libmp3lame"),
                                    Make("lsf.mp3", "-f lavfi -i sine=duration=3 -ac 2 -ar 22050 -c:a libmp3lame"),
                                    Make("lsfmono.mp3", "-f lavfi -i sine=duration=3 -ac 1 -ar 22050 -c:a libmp3lame"),
                                    Make("steady.aac", "-f lavfi -i sine=duration=3 -ac 2 -c:a aac")}
            Dim sound As New soundfiles
            Assert.Equal(1, sound.scanInfo(file))
            Dim gains() As Integer = sound.myDemuxer.audioFormat.mFrameGains
            ' Five frames are skipped at each end so that encoder ramp-up and the final partial
            ' frame do not count. Here mTotalAudioSamples is used as the frame count, so Take
            ' keeps the frames in between.
            Dim steady = gains.Skip(5).Take(CInt(sound.myDemuxer.audioFormat.mTotalAudioSamples) - 10)
            ' A constant 440 Hz tone should give nearly equal per-frame gains, so a spread over 30
            ' would point to a misread frame layout in mono, 22050 Hz or AAC data.
            Assert.InRange(steady.Max() - steady.Min(), 0, 30)
        Next
    End Sub

    <Fact>
    Public Sub Constant_rate_MP3_and_AC3_read_their_bitrate_and_each_frames_end_time()
        ' Each tuple holds a file, its bitrate in kbps, and its frame length in milliseconds. An
        ' MP3 frame at 44100 Hz lasts 1152 / 44.1 ≈ 26.12 ms, and an AC3 frame at 48000 Hz lasts
        ' 32 ms.
        For Each expected In {Tuple.Create(Sine("rate.mp3", "-c:a libmp3lame -b:a 128k", 3), 128L, 1152 / 44.1),
                          Tuple.Create(Sine("rate.ac3", "-c:a ac3 -b:a 192k -ar 48000", 3), 192L, 32.0)}
            Dim sound As New soundfiles
            Assert.Equal(1, sound.scanInfo(expected.Item1))
            Assert.Equal(expected.Item2, sound.BitRate)
            Dim durations() As Long = sound.myDemuxer.audioFormat.mFrameDuration
            For i As Integer = 0 To sound.myDemuxer.audioFormat.mTotalAudioSamples - 1
                ' mFrameDuration(i) is the end time of frame i in milliseconds, checked to within
                ' 1 ms. For example, MP3 frame 9 must end between 260.2 and 262.2 ms, since 10 ×
                ' 26.12 = 261.2.
                Assert.InRange(durations(i), (i + 1) * expected.Item3 - 1, (i + 1) * expected.Item3 + 1)
            Next
        Next
    End Sub

    <Fact>
    Public Sub Each_file_of_one_Add_lists_only_its_own_tracks()
        Dim m As main = MainForm()
        Dim two As String = "-f lavfi -i sine=frequency=440:duration=3 -f lavfi -i sine=frequency=880:duration=3 -map 0 -map 1 -ac 2"
        Dim mkv As String = Make("two.mkv", two & " -c:a libmp3lame")
        Dim vob As String = Make("two.vob", two & " -c:a ac3 -f dvd")
        ' Answers each Select Track dialog (shown by the Adder's thread) with its first track.
        Dim lists As New List(Of String)
        ' The timer's ticks answer each visible selectTracks dialog. Invoke runs the read and the
        ' click on the thread that owns the dialog.
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each dialog As selectTracks In Application.OpenForms.OfType(Of selectTracks)().Where(Function(f) f.Visible).ToArray()
                                        dialog.Invoke(Sub()
                                                          ' Each dialog's track names are stored joined with
                                                          ' "|", one entry per prompt, so the order of entries
                                                          ' follows the order of the files.
                                                          lists.Add(String.Join("|", dialog.ComboBox1.Items.Cast(Of Object)()))
                                                          dialog.Button1.PerformClick()
                                                      End Sub)
                                    Next
                                End Sub
        answer.Start()
        Add(m, mkv, vob, mkv)
        answer.Stop()
        ' The MKV's two tracks are listed as "und", the Matroska code for an undetermined
        ' language, and the VOB's as numbered AC3 tracks. The third entry has two names rather
        ' than four, so re-adding the same MKV does not carry over the first file's tracks.
        Assert.Equal(New String() {"und|und", "AC3 - Track 0|AC3 - Track 1", "und|und"}, lists)
        ' The MKV given twice still yields a row each time, so duplicates are not dropped.
        Assert.Equal(3, m.ListViewFile.Items.Count)
    End Sub
End Class
