''' <summary>
''' Checks that scanInfo finds the audio inside video and audio containers (FLV, M4A, MOV, AVI,
''' MKV), with its frame count, per-frame levels, tags and output format. Scan calls init with the
''' main form before scanning and fails unless the result is 1. AssertFiveSeconds compares a
''' 5-second clip's duration and rate, and its frame count to within three frames.
''' </summary>
Public Class ContainerTests
    Private Shared Function Scan(ByVal file As String) As soundfiles
        Dim sound As New soundfiles
        sound.init(MainForm())
        Assert.Equal(1, sound.scanInfo(file))
        Return sound
    End Function

    Private Shared Sub AssertFiveSeconds(ByVal sound As soundfiles, ByVal frames As Integer)
        Assert.InRange(sound.Duration, 4, 6)
        Assert.Equal(44100, sound.SampleRate)
        Assert.InRange(CLng(sound.myDemuxer.audioFormat.mTotalAudioSamples), frames - 3, frames + 3)
    End Sub

    <Fact>
    Public Sub An_FLV_with_MP3_audio_is_read()
        ' 5 s at 44100 Hz in MP3 frames of 1152 samples is 191.4, so about 192 frames. The AAC
        ' tests expect 216, from 1024-sample frames.
        AssertFiveSeconds(Scan(Video("mp3.flv", "-c:v flv1 -c:a libmp3lame -ar 44100")), 192)
    End Sub

    <Fact>
    Public Sub A_stream_copy_from_an_FLV_with_AAC_is_valid_ADTS()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Add(m, Video("aac.flv", "-c:v flv1 -c:a aac"))
        AssertFiveSeconds(sound, 216)
        sound.xStartSample = 43
        ' Frames 43 to 129 are 87 AAC frames of about 23.2 ms each, which is about 2.02 s. That
        ' lies within the 1.7–2.3 s range checked below.
        sound.xEndSample = 129
        Dim saved As String = Save(m, sound, 0)
        Assert.EndsWith(".aac", saved)
        ' Probe uses CSV output without section names, so the requested fields come back
        ' comma-separated in order.
        Dim codec() As String = Probe(saved, "stream=codec_name,sample_rate").Split(","c)
        Assert.Equal("aac", codec(0))
        Assert.Equal("44100", codec(1))
        Dim seconds As Double = Val(Run("ffprobe", "-v error -show_entries format=duration -of csv=p=0 " & saved))
        Assert.InRange(seconds, 1.7, 2.3)
    End Sub

    <Fact>
    Public Sub The_level_of_AAC_in_FLV_and_MP4_is_read_from_each_frame()
        ' The volume follows abs(sin(2t)) and is evaluated per frame, so the level keeps changing
        ' over the 5 seconds.
        Dim audio As String = "-f lavfi -i sine=frequency=440:duration=5,volume=0.1+0.9*abs(sin(2*t)):eval=frame -c:a aac -ac 2"
        For Each file As String In {Make("level.flv", audio), Make("level.m4a", audio)}
            Dim gains() As Integer = Scan(file).myDemuxer.audioFormat.mFrameGains
            ' More than 20 distinct gains shows each frame's level is measured, not one value
            ' repeated across the file.
            Assert.True(gains.Distinct().Count() > 20)
        Next
    End Sub

    <Fact>
    Public Sub MP4_tags_reach_the_file()
        Dim sound As soundfiles = Scan(Sine("tags.m4a", "-c:a aac -metadata title=T1 -metadata artist=A1 -metadata album=B1 -metadata date=2001 -metadata track=3"))
        AssertFiveSeconds(sound, 216)
        Assert.Equal("T1", sound.m_title)
        Assert.Equal("A1", sound.m_artist)
        Assert.Equal("B1", sound.m_album)
        Assert.Equal("2001", sound.m_year)
        Assert.Equal("3", sound.m_track)
    End Sub

    <Fact>
    Public Sub A_MOV_and_an_AVI_with_MP3_are_read()
        AssertFiveSeconds(Scan(Video("v.mov", "-c:v mpeg4 -c:a aac")), 216)
        AssertFiveSeconds(Scan(Video("v.avi", "-c:v mpeg4 -c:a libmp3lame -ar 44100")), 192)
    End Sub

    <Fact>
    Public Sub An_MKV_with_MP3_or_AC3_is_read()
        Dim sound As soundfiles = Scan(Video("v.mkv", "-c:v mpeg4 -c:a libmp3lame -ar 44100"))
        AssertFiveSeconds(sound, 192)
        Assert.Equal("MP3", sound.myDemuxer.mOutFormat)
        sound = Scan(Video("ac3.mkv", "-c:v mpeg4 -c:a ac3 -ar 44100"))
        Assert.Equal("AC3", sound.myDemuxer.mOutFormat)
        Assert.InRange(sound.Duration, 4, 6)
    End Sub

    <Fact>
    Public Sub An_MKV_sample_with_no_header_after_its_first_frame_is_passed_over()
        Dim mkv As String = Video("bad.mkv", "-c:v mpeg4 -c:a libmp3lame -ar 44100 -b:a 128k")
        Dim data() As Byte = File.ReadAllBytes(mkv)
        ' The 30th frame's header says 64 kbps: its sample then holds half a frame of other bytes.
        Dim found As Integer = 0
        For i As Integer = 0 To data.Length - 3
            ' The first two bytes match this file's MP3 frame sync and layer bytes. Or 2 sets the
            ' padding bit, so padded and unpadded 128 kbps headers both match 0x92.
            If data(i) = &HFF And data(i + 1) = &HFB And (data(i + 2) Or 2) = &H92 Then found += 1
            ' Only the 30th match is rewritten, then the loop stops, so exactly one frame gets a
            ' header whose size disagrees with its sample.
            If found = 30 Then data(i + 2) = &H50 : Exit For
        Next
        File.WriteAllBytes(mkv, data)
        Dim sound As New soundfiles
        ' The scan runs on a task with a 20-second limit, so a scan that never gets past the bad
        ' sample fails the test instead of hanging the run.
        Dim scan As Threading.Tasks.Task(Of Long) = Threading.Tasks.Task.Run(Function() sound.scanInfo(mkv))
        Assert.True(scan.Wait(20000))
        Assert.Equal(1, scan.Result)
        Assert.InRange(sound.Duration, 4, 6)
    End Sub

    <Fact>
    Public Sub A_video_without_audio_gives_101()
        Dim file As String = Make("silent.mp4", "-f lavfi -i testsrc=size=160x120:rate=10:duration=2 -c:v mpeg4")
        ' A video with no audio stream scans to 101, not 0, so it is kept apart from unrecognised
        ' files.
        Assert.Equal(101, New soundfiles().scanInfo(file))
    End Sub
End Class
