''' <summary>
''' Reads an AVI file: the audio stream's format from its strf (MP3, AC3 or PCM) and its chunks
''' ("NNwb") in movi, each chunk a frame for the analyzer.
''' </summary>
Public Class AviDemuxer
    Public HASVideo As Boolean
    Public HASAudio As Boolean
    Public mOutFormat As String = ""
    Public mTotalAudioSamples As Long = 0
    ''' <summary>
    ''' Late-bound mp3, Ac3Analyzer or wav chosen by readFormat; it stays Nothing when no audio
    ''' stream has a supported tag, and release and scanRaw need it set.
    ''' </summary>
    Public audioFormat As Object
    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Public FORMATENTRY As String = "AVI"
    ''' <summary>
    ''' Index of the audio stream whose format was accepted, -1 until then; the "NNwb" test in
    ''' readChunks only matches once it is set, so a strf must come before movi.
    ''' </summary>
    Private mStream As Integer = -1
    Private mStreamCount As Integer = 0
    Private mChunks As New List(Of Long()) ' offset, size

    Public Sub release()
        audioFormat.setTotalFrames(0)
    End Sub

    Public Function isfileAVI(ByVal input As String) As Boolean
        Try
            Using fs As New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
                Dim reader As New IO.BinaryReader(fs)
                If fs.Length < 12 OrElse fourCC(reader) <> "RIFF" Then Return False
                ' The RIFF size is skipped; the walk is bounded by the real file length instead.
                reader.ReadInt32()
                If fourCC(reader) <> "AVI " Then Return False
                readChunks(reader, 12, fs.Length)
            End Using
            ' Any RIFF/AVI file returns True; whether it has usable audio is reported through
            ' HASAudio.
            HASAudio = audioFormat IsNot Nothing AndAlso mChunks.Count > 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function fourCC(ByVal reader As IO.BinaryReader) As String
        Return Text.Encoding.ASCII.GetString(reader.ReadBytes(4))
    End Function

    Private Sub readChunks(ByVal reader As IO.BinaryReader, ByVal start As Long, ByVal finish As Long)
        Dim fs As IO.Stream = reader.BaseStream
        Dim position As Long = start
        Dim streamType As String = ""
        While position + 8 <= finish
            fs.Seek(position, IO.SeekOrigin.Begin)
            Dim id As String = fourCC(reader)
            Dim size As Long = reader.ReadUInt32()
            If id = "LIST" Then
                reader.ReadBytes(4)
                ' Skips the list type; children begin 12 bytes into the LIST and end at its
                ' declared end, clipped to the parent's end.
                readChunks(reader, position + 12, Math.Min(position + 8 + size, finish))
            ElseIf id = "strh" Then
                ' A strf follows its strh, so mStreamCount - 1 at the strf is that stream's index.
                streamType = fourCC(reader)
                mStreamCount += 1
            ElseIf id = "strf" And streamType = "auds" And mStream < 0 Then
                readFormat(reader, mStreamCount - 1)
            ElseIf mStream >= 0 AndAlso id = mStream.ToString("00") & "wb" AndAlso size > 0 Then
                mChunks.Add(New Long() {position + 8, size})
            ElseIf id.EndsWith("dc") Or id.EndsWith("db") Then
                HASVideo = True
            End If
            ' Chunks are padded to an even size.
            position += 8 + size + (size And 1)
        End While
    End Sub

    ''' <summary>
    ''' WAVEFORMATEX: tag 0x55 or 0x50 is MPEG audio, 0x2000 AC3, 1 PCM.
    ''' </summary>
    Private Sub readFormat(ByVal reader As IO.BinaryReader, ByVal stream As Integer)
        Dim formatTag As Integer = reader.ReadUInt16()
        Dim channels As Integer = reader.ReadUInt16()
        Dim sampleRate As Integer = reader.ReadInt32()
        Dim avgBytes As Integer = reader.ReadInt32()
        Dim blockAlign As Integer = reader.ReadUInt16()
        Dim bits As Integer = reader.ReadUInt16()
        If formatTag = &H55 Or formatTag = &H50 Then
            audioFormat = New mp3
            mOutFormat = "MP3"
        ElseIf formatTag = &H2000 Then
            audioFormat = New Ac3Analyzer
            mOutFormat = "AC3"
        ElseIf formatTag = 1 Then
            audioFormat = New wav
            mOutFormat = "WAV"
            audioFormat.mChannel = channels
            audioFormat.mSampleRate = sampleRate
            audioFormat.nAvgBytesPerSec = avgBytes
            audioFormat.nBlockAlign = blockAlign
            audioFormat.mBitsPerSample = bits
            audioFormat.mChunkSize = 16
            ' Bitrate in kbps, e.g. 176400 bytes/s × 8 \ 1000 = 1411.
            audioFormat.mBitRate = avgBytes * 8 \ 1000
        Else
            ' mStream stays -1, so this stream's chunks are never collected.
            Exit Sub
        End If
        mStream = stream
    End Sub

    Public Function scanRaw(ByVal input As String) As Boolean
        Dim fs As New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        Dim reader As New IO.BinaryReader(fs)
        Try
            ' The analyzer's tables are sized to the chunk count before any frame is analysed.
            audioFormat.setTotalFrames(mChunks.Count)
            For i As Integer = 0 To mChunks.Count - 1
                fs.Seek(mChunks(i)(0), IO.SeekOrigin.Begin)
                Dim frame() As Byte = reader.ReadBytes(mChunks(i)(1))
                If mOutFormat = "AC3" Then audioFormat.getFrameSize(frame)
                ' Each chunk is passed whole as one frame, together with its file offset.
                audioFormat.AnalyzeFrame(frame, frame.Length, mChunks(i)(0))
                ValFramesScanned = i + 1
                ' The throw lands in the Catch, so a cancel returns False like a failed scan.
                If cancelAdder Then Throw New Exception("cancelled")
            Next
            audioFormat.redimTabsAfterPass()
            mTotalAudioSamples = audioFormat.mTotalAudioSamples
            reader.Close()
            ' Zero decoded samples counts as failure.
            Return mTotalAudioSamples > 0
        Catch ex As Exception
            reader.Close()
            Return False
        End Try
    End Function
End Class
