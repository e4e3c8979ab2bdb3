''' <summary>
''' Draws a file's level, one column per group of frames, with its start and end markers, the play
''' cursor and time. A click asks to play from the frame under the pointer; a marker can be dragged.
''' Most members are called from the draw and play threads.
''' </summary>
Public Class drawGain
    Inherits UserControl

    Public Event clickOn(ByVal frameIndex As Double, ByVal demuxer As Object)
    Public Event OnChangeStartEnd(ByVal demuxer As Object)

    Private mDemux As Object
    Private mColumns() As Integer
    Private mMessage As String = ""
    Private mPlayMessage As String = ""
    Private mTimeText As String = ""
    Private mPlaySeconds As Double = -1
    Private mDragging As Integer = 0 ' 1 start marker, 2 end marker
    Private mDragX As Integer

    Public Sub New()
        Me.DoubleBuffered = True
        Me.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Keeps, for each of width pixels, the highest level of its frames scaled 0 to 1000 between
    ''' the file's lowest and highest levels.
    ''' </summary>
    Public Sub drawNow(ByVal demuxer As Object, ByVal width As Long, ByVal panelWidth As Long)
        Dim gains() As Integer = demuxer.audioFormat.mFrameGains
        Dim count As Integer = frameCount(demuxer)
        Dim minGain As Integer = Integer.MaxValue
        Dim maxGain As Integer = Integer.MinValue
        For i As Integer = 0 To count - 1
            minGain = Math.Min(minGain, gains(i))
            maxGain = Math.Max(maxGain, gains(i))
        Next
        Dim columns(Math.Max(width, 1) - 1) As Integer
        For x As Integer = 0 To columns.Length - 1
            Dim level As Integer = 0
            For i As Integer = CInt(Math.Floor(x * count / columns.Length)) To Math.Max(CInt(Math.Floor((x + 1) * count / columns.Length)) - 1, CInt(Math.Floor(x * count / columns.Length)))
                If i < count Then level = Math.Max(level, If(maxGain > minGain, (gains(i) - minGain) * 1000 \ (maxGain - minGain), 500))
            Next
            columns(x) = level
        Next
        mDemux = demuxer
        mColumns = columns
        mMessage = ""
        mPlayMessage = ""
        redraw()
    End Sub

    Public Sub drawMessage(ByVal text As String, ByVal width As Long)
        mMessage = text
        mColumns = Nothing
        redraw()
    End Sub

    Public Sub release()
        mDemux = Nothing
        mColumns = Nothing
        mPlaySeconds = -1
        mTimeText = ""
        redraw()
    End Sub

    Public Sub setTimeInfo(ByVal timeText As String, ByVal seconds As Double)
        mTimeText = timeText
        mPlaySeconds = seconds
        redraw()
    End Sub

    Public Sub drawPlayPosition(ByVal timeText As String, ByVal seconds As Double)
        setTimeInfo(timeText, seconds)
    End Sub

    Public Sub drawPlayMessage(ByVal text As String)
        mPlayMessage = text
        redraw()
    End Sub

    ''' <summary>
    ''' Redraws the markers; True also takes the play cursor away, as when play ends.
    ''' </summary>
    Public Sub drawStartEndMarkers(ByVal clearCursor As Boolean)
        If clearCursor Then mPlaySeconds = -1
        redraw()
    End Sub

    ''' <summary>
    ''' The markers follow the demuxer's start and end, which the caller has just set.
    ''' </summary>
    Public Sub reCalculXStartXEnd()
        redraw()
    End Sub

    Private Sub redraw()
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(AddressOf Invalidate))
        Else
            Invalidate()
        End If
    End Sub

    Private Shared Function frameCount(ByVal demuxer As Object) As Integer
        Return demuxer.audioFormat.mFrameGains.Length - 1
    End Function

    Private Function frameToX(ByVal frame As Long) As Integer
        Return CInt(frame * Me.Width / Math.Max(frameCount(mDemux), 1))
    End Function

    ''' <summary>
    ''' The frame under pixel x, between 0 and the last frame.
    ''' </summary>
    Private Function xToFrame(ByVal x As Integer) As Long
        Dim count As Integer = frameCount(mDemux)
        Return Math.Max(0, Math.Min(count - 1, CLng(Math.Floor(x * count / Math.Max(Me.Width, 1)))))
    End Function

    Private Function endX() As Integer
        If mDemux.xEndSample <= 0 Then Return frameToX(frameCount(mDemux) - 1)
        Return frameToX(mDemux.xEndSample)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim h As Integer = Me.Height - SystemInformation.HorizontalScrollBarHeight
        Dim columns() As Integer = mColumns
        If columns IsNot Nothing AndAlso mDemux IsNot Nothing Then
            Dim startX As Integer = If(mDragging = 1, mDragX, frameToX(mDemux.xStartSample))
            Dim stopX As Integer = If(mDragging = 2, mDragX, endX())
            g.FillRectangle(Brushes.AliceBlue, startX, 0, stopX - startX, h)
            Dim scale As Double = Me.Width / columns.Length
            For x As Integer = 0 To columns.Length - 1
                Dim level As Integer = Math.Max(1, columns(x) * (h - 20) \ 1000)
                g.FillRectangle(Brushes.SteelBlue, CSng(x * scale), CSng((h - level) / 2), CSng(Math.Max(scale, 1)), CSng(level))
            Next
            g.DrawLine(Pens.Green, startX, 0, startX, h)
            g.DrawLine(Pens.Red, stopX, 0, stopX, h)
            If mPlaySeconds >= 0 Then
                Dim durations() As Long = mDemux.audioFormat.mFrameDuration
                Dim frame As Integer = 0
                While frame < frameCount(mDemux) - 1 AndAlso durations(frame) < mPlaySeconds * 1000
                    frame += 1
                End While
                g.DrawLine(Pens.Black, frameToX(frame), 0, frameToX(frame), h)
            End If
        End If
        Dim left As Integer = -Me.Left
        g.DrawString(mMessage, Me.Font, Brushes.Gray, left + 10, h \ 2 - 6)
        g.DrawString(mTimeText & "  " & mPlayMessage, Me.Font, Brushes.Black, left + 4, 2)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If mColumns Is Nothing OrElse mDemux Is Nothing Then Exit Sub
        If Math.Abs(e.X - frameToX(mDemux.xStartSample)) <= 3 Then
            mDragging = 1
        ElseIf Math.Abs(e.X - endX()) <= 3 Then
            mDragging = 2
        End If
        mDragX = e.X
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If mDragging <> 0 Then
            mDragX = e.X
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Ends a marker drag with OnChangeStartEnd, or turns a click into clickOn.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If mColumns Is Nothing OrElse mDemux Is Nothing Then Exit Sub
        Dim demuxer As Object = mDemux
        If mDragging = 1 Then
            demuxer.xStartSample = xToFrame(e.X)
        ElseIf mDragging = 2 Then
            demuxer.xEndSample = xToFrame(e.X)
        End If
        If mDragging <> 0 Then
            mDragging = 0
            RaiseEvent OnChangeStartEnd(demuxer)
            Invalidate()
        Else
            RaiseEvent clickOn(xToFrame(e.X), demuxer)
        End If
    End Sub
End Class
