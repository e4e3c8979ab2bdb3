''' <summary>
''' Reads the audio tags of an FLV file: MP3 goes to the mp3 analyzer, AAC (its sequence header
''' with the AACPacketType byte first, and raw frames) to AacAnalyzer. An AAC frame is recorded at
''' the offset where its raw data starts, with a length one more than its size.
''' </summary>
Public Class FlvDemuxer
    Public HASVideo As Boolean
    Public HASAudio As Boolean
    Public mOutFormat As String = ""
    Public mTotalAudioSamples As Long = 0
    Public audioFormat As Object
    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Public FORMATENTRY As String = "FLV"
    Private mDataOffset As Long = 9

    Public Sub release()
        audioFormat.setTotalFrames(0)
    End Sub

    ''' <summary>
    ''' True for an FLV file; HASAudio when one of its audio tags holds MP3 (2) or AAC (10).
    ''' </summary>
    Public Function isFLVFormat(ByVal input As String) As Boolean
        Using fs As New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
            Dim header(8) As Byte
            If fs.Read(header, 0, 9) < 9 OrElse header(0) <> 70 Or header(1) <> 76 Or header(2) <> 86 Then Return False
            HASVideo = (header(4) And 1) <> 0
            mDataOffset = readBE(header, 5, 4)
            Dim tagHeader(11) As Byte
            fs.Seek(mDataOffset + 4, IO.SeekOrigin.Begin)
            While fs.Read(tagHeader, 0, 12) = 12
                Dim dataSize As Long = readBE(tagHeader, 1, 3)
                If tagHeader(0) = 8 And dataSize > 1 Then
                    Dim soundFormat As Integer = tagHeader(11) >> 4
                    If soundFormat = 2 Then
                        mOutFormat = "MP3"
                        audioFormat = New mp3
                    ElseIf soundFormat = 10 Then
                        mOutFormat = "AAC"
                        audioFormat = New AacAnalyzer
                    End If
                    HASAudio = audioFormat IsNot Nothing
                    Exit While
                End If
                fs.Seek(dataSize - 1 + 4, IO.SeekOrigin.Current)
            End While
        End Using
        Return True
    End Function

    Private Shared Function readBE(ByVal data() As Byte, ByVal offset As Integer, ByVal count As Integer) As Long
        Dim value As Long = 0
        For i As Integer = offset To offset + count - 1
            value = (value << 8) Or data(i)
        Next
        Return value
    End Function

    Public Function scanRaw(ByVal input As String) As Boolean
        Dim fs As New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        Dim reader As New IO.BinaryReader(fs)
        Try
            Dim tagHeader(10) As Byte
            ' First pass: the number of audio tags sizes the analyzer's tables.
            fs.Seek(mDataOffset + 4, IO.SeekOrigin.Begin)
            Dim count As Long = 0
            While fs.Read(tagHeader, 0, 11) = 11
                If tagHeader(0) = 8 Then count += 1
                fs.Seek(readBE(tagHeader, 1, 3) + 4, IO.SeekOrigin.Current)
            End While
            audioFormat.setTotalFrames(count)
            fs.Seek(mDataOffset + 4, IO.SeekOrigin.Begin)
            Dim frames As Long = 0
            While fs.Read(tagHeader, 0, 11) = 11
                Dim dataSize As Long = readBE(tagHeader, 1, 3)
                Dim dataStart As Long = fs.Position
                If tagHeader(0) = 8 And dataSize > 2 Then
                    Dim data() As Byte = reader.ReadBytes(dataSize)
                    Dim payload(data.Length - 2) As Byte
                    ' An AAC sequence header goes as its packet type and the two config bytes that
                    ' the analyzer reads; a raw frame goes without its packet type, whose byte the
                    ' length still counts, so that the analyzer reads the level from the frame.
                    Dim skip As Integer = 1
                    If mOutFormat = "AAC" AndAlso data(1) = 0 Then ReDim payload(2)
                    If mOutFormat = "AAC" AndAlso data(1) = 1 Then ReDim payload(data.Length - 3) : skip = 2
                    Array.Copy(data, skip, payload, 0, payload.Length)
                    If mOutFormat = "MP3" Then
                        audioFormat.AnalyzeFrame(payload, payload.Length, dataStart + 1)
                    Else
                        audioFormat.AnalyzeFrame(payload, payload.Length + skip - 1, dataStart + 2)
                    End If
                    frames += 1
                    ValFramesScanned = frames
                    If cancelAdder Then Throw New Exception("cancelled")
                End If
                fs.Seek(dataStart + dataSize + 4, IO.SeekOrigin.Begin)
            End While
            audioFormat.redimTabsAfterPass()
            mTotalAudioSamples = audioFormat.mTotalAudioSamples
            reader.Close()
            Dim meta As flvMetaInfo = flvMetaDataReader.getFlvMetaInfo(input)
            If meta.HasMetadata AndAlso meta.Duration > 0 Then audioFormat.mDuration = meta.Duration
            Return mTotalAudioSamples > 0
        Catch ex As Exception
            reader.Close()
            Return False
        End Try
    End Function
End Class
