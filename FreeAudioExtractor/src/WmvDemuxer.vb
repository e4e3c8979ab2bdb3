''' <summary>
''' Wraps a WMVDemuxLib.Demuxer to recognise files it accepts, then passes each audio sample's gain,
''' duration and position to a wma object in audioFormat. isWMVFormat must run first, because it
''' creates both the demuxer and audioFormat. scanRaw walks the samples and then unloads and clears
''' the demuxer, so scanning again needs a new isWMVFormat call. Progress arrives through the
''' demuxer's scanning event.
''' </summary>
Public Class WmvDemuxer
    Public HASVideo As Boolean
    Public HASAudio As Boolean
    Public mOutFormat As String = ""
    Public mTotalAudioSamples As Long = 0
    Public audioFormat As Object
    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Private CurrentStream As Integer
    Private videoTitle As String
    Private audioTitle As String
    Private WithEvents myWMV As WMVDemuxLib.Demuxer
    Public FORMATENTRY As String = "WMV"

    Public Sub release()
        audioFormat.setTotalFrames(0)
    End Sub

    Public Function isWMVFormat(ByVal input As String) As Boolean
        myWMV = New WMVDemuxLib.Demuxer
        ' Compares the last three characters of the path case-insensitively, so .wmv and .asf
        ' names get setIsVideo(-1) before the check.
        If Right(input, 3).ToUpper() = "WMV" Or Right(input, 3).ToUpper() = "ASF" Then
            myWMV.setIsVideo(-1)
        End If
        Dim result As Integer = 0
        myWMV.isWMV(input, result)
        ' Zero means the demuxer rejected the file. It is unloaded, and audioFormat is left as it
        ' was.
        If result = 0 Then
            myWMV.safeUnload()
            HASAudio = False
            Return False
        End If
        HASAudio = myWMV.hasAudioStream
        mOutFormat = "WMA"
        audioFormat = New wma
        audioFormat.mDuration = myWMV.duration
        ' Divided by 1000, so for example 128000 becomes 128.
        audioFormat.mBitRate = myWMV.bitrate / 1000
        audioFormat.mProfile = myWMV.format
        audioFormat.setTotalFrames(myWMV.sampleCount)
        Return True
    End Function

    Private Sub myWMV_scanning(ByVal frame As Integer) Handles myWMV.scanning
        ValFramesScanned = frame
    End Sub

    Public Function scanRaw(ByVal input As String) As Boolean
        Try
            For i As Integer = 0 To myWMV.sampleCount - 1
                Dim gain As Long
                Dim duration As Long
                Dim ptime As Long
                myWMV.getGain(i, gain)
                myWMV.getDurationSample(i, duration)
                myWMV.getPosiTime(i, ptime)
                audioFormat.AnalyzeFrame(gain, duration, ptime, i)
                If cancelAdder = True Then
                    Throw New Exception("cancelled")
                End If
            Next
            ' The last sample index, one less than sampleCount.
            mTotalAudioSamples = myWMV.sampleCount - 1
            myWMV.safeUnload()
            myWMV = Nothing
            Return True
        Catch ex As Exception
            myWMV.safeUnload()
            myWMV = Nothing
            Return False
        End Try
    End Function

End Class
