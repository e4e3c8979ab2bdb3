''' <summary>
''' Checks helpers that need no media file: the AAC config reader and ADTS header writer, the WMA
''' frame tables, the INI reader and writer, and the time formatter.
''' </summary>
Public Class SharedCodeTests
    <Fact>
    Public Sub The_bit_writer_builds_the_ADTS_header_and_the_reader_takes_the_config_apart()
        Dim aac As New AacAnalyzer
        ' Object type 2 (LC), 44100 Hz (index 4), 2 channels.
        aac.getSpecificFromData(&H12, &H10)
        ' The profile is the object type minus one, as ADTS stores it, so LC's type 2 gives 1.
        Assert.Equal(1, aac._aacProfile)
        Assert.Equal(4, aac._sampleRateIndex)
        Assert.Equal(2, aac._channelConfig)
        Dim header() As Byte = aac.getAACHeader(100)
        ' Sync, LC, 44100, 2 channels, frame length 107, buffer fullness 0x7FF.
        Assert.Equal(New Byte() {0, &HFF, &HF1, &H50, &H80, &HD, &H7F, &HFC}, header)
        ' Object type 5 (HE-AAC), 24000 Hz.
        aac = New AacAnalyzer
        aac.getSpecificFromData(&H2B, &H10)
        Assert.Equal(24000, aac.mSampleRate)
        Assert.Equal("AAC", aac.mProfile)
    End Sub

    <Fact>
    Public Sub The_WMA_tables_keep_every_frame_analysed()
        Dim wma As New wma
        wma.setTotalFrames(10)
        For i As Integer = 0 To 2
            wma.AnalyzeFrame(i + 1, 0, i * 100, i)
        Next
        ' The tables were sized for 10 frames before the pass, but only three were analysed. After
        ' the resize the count is 3, and the gains hold the three values plus one trailing 0.
        wma.redimTabsAfterPass()
        Assert.Equal(3, wma.mTotalAudioSamples)
        Assert.Equal(New Integer() {1, 2, 3, 0}, wma.mFrameGains)
    End Sub

    <Fact>
    Public Sub The_INI_gives_empty_for_a_missing_key_and_updates_a_key_in_its_own_section()
        ' A fresh GUID gives each run a section name no earlier run can have written.
        Dim first As String = "TEST" & Guid.NewGuid().ToString("N")
        Dim second As String = first & "B"
        Assert.Equal("", LireINI(first, "KEY"))
        EcrireINI(first, "KEY", "1")
        EcrireINI(second, "KEY", "2")
        EcrireINI(first, "KEY", "3")
        EcrireINI(first, "OTHER", "4")
        Assert.Equal("3", LireINI(first, "KEY"))
        Assert.Equal("4", LireINI(first, "OTHER"))
        Assert.Equal("2", LireINI(second, "KEY"))
        ' A key missing from a section that does exist also reads as empty. This also shows the
        ' second section did not take the OTHER key written to the first.
        Assert.Equal("", LireINI(second, "OTHER"))
    End Sub

    <Fact>
    Public Sub Times_are_minutes_and_seconds_then_hours()
        Assert.Equal("01:15", timeToString(75))
        ' 3723 s is 1 h 2 min 3 s: the hours are unpadded and the minutes and seconds keep two
        ' digits.
        Assert.Equal("1:02:03", timeToString(3723))
    End Sub
End Class
