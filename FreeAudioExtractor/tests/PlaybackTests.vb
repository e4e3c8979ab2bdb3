''' <summary>
''' Plays, marks, clicks and zooms a 4-second 128 kbps MP3. Drawn adds it, draws it 1000 pixels wide
''' into TabDraw, and waits for ToolStripDraw to become enabled, which these tests take as the
''' drawing being finished.
''' </summary>
Public Class PlaybackTests
    Private Shared Function Drawn(ByVal m As main) As soundfiles
        Dim sound As soundfiles = Add(m, Sine("play.mp3", "-c:a libmp3lame -b:a 128k", 4))
        sound.draw(m.TabDraw, 1000)
        WaitFor(Function() m.ToolStripDraw.Enabled)
        Return sound
    End Function

    <Fact>
    Public Sub A_play_of_a_selection_ends_at_the_selections_end()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Drawn(m)
        sound.xStartSample = 38
        sound.xEndSample = 76
        ' Frame 76 ends at 77 × 26.12 ≈ 2011 ms, so playback of frames 38 to 76 should stop at
        ' about 2.01 s.
        Dim endSeconds As Double = sound.myDemuxer.audioFormat.mFrameDuration(76) / 1000
        sound.PLayMusicParameter(0, 0)
        sound.PlayMusic()
        WaitFor(Function() sound.isPLaying)
        Assert.True(sound.isPLaying)
        WaitFor(Function() Not sound.isPLaying, 10)
        Assert.False(sound.isPLaying)
        ' The player position may overshoot the selection's end by up to 0.3 s, but it may not
        ' stop before it.
        Assert.InRange(sound.mCurrentPosPlayer, endSeconds, endSeconds + 0.3)
    End Sub

    <Fact>
    Public Sub Start_and_end_go_to_the_first_frame_at_or_after_the_position()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Drawn(m)
        Dim durations() As Long = sound.myDemuxer.audioFormat.mFrameDuration
        sound.mCurrentPosPlayer = 1.0
        sound.setStartToCurrentPos()
        ' With 26.12 ms frames, frame 37 ends at 992.7 ms and frame 38 at 1018.8 ms. So a position
        ' of 1.0 s must set the start to frame 38, the first frame ending at or after 1000 ms.
        Assert.True(durations(sound.xStartSample) >= 1000 And durations(sound.xStartSample - 1) < 1000)
        ' The demuxer keeps its own copy of the start frame, and it must follow the soundfiles
        ' value.
        Assert.Equal(sound.xStartSample, sound.myDemuxer.xStartSample)
        sound.mCurrentPosPlayer = 2.5
        sound.setEndToCurrentPos()
        Assert.True(durations(sound.xEndSample) >= 2500 And durations(sound.xEndSample - 1) < 2500)
        ' At 2.5 s the end is frame 95, which ends at 96 × 26.12 ≈ 2508 ms. The end time text
        ' drops the fraction and reads as timeToString(2).
        Assert.Equal(timeToString(2), sound.xEndTime)
    End Sub

    <Fact>
    Public Sub A_click_maps_to_the_frame_under_the_pointer_and_a_dragged_marker_is_clamped()
        Dim m As main = MainForm()
        Dim sound As soundfiles = Drawn(m)
        Dim frames As Integer = sound.myDemuxer.audioFormat.mFrameGains.Length - 1
        Dim clicked As Double = -1
        AddHandler m.TabDraw.clickOn, Sub(frame As Double, demuxer As Object) clicked = frame
        ' OnMouseDown and OnMouseUp are protected on Control, so a click is simulated by invoking
        ' both through reflection, press first.
        Dim mouse As Reflection.MethodInfo() = {GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance), _
                                                GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)}
        Dim press = Sub(x As Integer)
                        For Each method As Reflection.MethodInfo In mouse
                            method.Invoke(m.TabDraw, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, 10, 0)})
                        Next
                    End Sub
        press(500)
        ' A drawing 1000 pixels wide spreads frames over the width. Here frames is the gain
        ' table's length minus one, so x = 500 maps to Floor(500 × frames / 1000).
        Assert.Equal(Math.Floor(500 * frames / 1000), clicked)
        ' The end marker sits on the last frame; dropping it there clamps the end three slots
        ' before the end of the tables.
        press(CInt((frames - 1) * 1000 / frames))
        Assert.Equal(sound.myDemuxer.audioFormat.mFrameDuration.Length - 3, sound.xEndSample)
        sound.sTopGoStart()
    End Sub

    <Fact>
    Public Sub Every_zoom_on_a_file_shorter_than_the_panel_keeps_the_drawing_at_the_left()
        Dim m As main = MainForm()
        Drawn(m)
        m.ListViewFile.Items(0).Selected = True
        WaitFor(Function() m.ToolStripDraw.Enabled)
        ' Each of the four zoom buttons is clicked twice. After every redraw the scroll bar's
        ' range must stay non-negative and the short drawing must stay at the panel's left edge.
        For Each zoom As ToolStripItem In {m.ToolStripButton3, m.ToolStripButton5, m.ToolStripButton10, m.ToolStripButton7}
            For twice As Integer = 1 To 2
                zoom.PerformClick()
                WaitFor(Function() m.ToolStripDraw.Enabled)
                Assert.True(m.scrolldraw.Minimum = 0 And m.scrolldraw.Maximum >= 0)
                Assert.Equal(0, m.TabDraw.Left)
            Next
        Next
    End Sub
End Class
