''' <summary>
''' Recognises a WAV file by its first and third four-byte tags and passes its header, then its data
''' one frame at a time, to a wav object held in audioFormat. isWAVFormat must run first, because it
''' creates audioFormat and lets it read the header. scanRaw then depends on audioFormat.mFrameBytes
''' for its read size and on the data starting at byte 44. Progress and cancellation go through
''' ValFramesScanned and cancelAdder.
''' </summary>
Public Class WavDemuxer
    Public HASVideo As Boolean
    Public HASAudio As Boolean
    Public mOutFormat As String = "WAV"
    Public mTotalAudioSamples As Long = 0
    Public audioFormat As Object
    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Private CurrentStream As Integer
    Private videoTitle As String
    Private audioTitle As String
    Public FORMATENTRY As String = "WAV"
    Private m_lBufferSize As Long = 131072

    Public Sub release()
        audioFormat.setTotalFrames(0)
    End Sub

    ''' <summary>
    ''' Returns True whenever the first tag matches, even if the third does not. In that case
    ''' HASAudio stays False, so callers need both values.
    ''' </summary>
    Public Function isWAVFormat(ByVal input As String) As Boolean
        Dim inFile As System.IO.FileStream = Nothing
        inFile = New System.IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        Dim reader As New System.IO.BinaryReader(inFile)
        Dim bytes As Byte() = New Byte(3) {}
        Try
            bytes = reader.ReadBytes(4)
            ' The four bytes are reversed on little-endian machines so they compare as one
            ' big-endian number.
            If BitConverter.IsLittleEndian Then Array.Reverse(bytes)
            Dim chunkId = BitConverter.ToInt32(bytes, 0)
            If chunkId = &H52494646 Then
                bytes = reader.ReadBytes(4)
                If BitConverter.IsLittleEndian Then Array.Reverse(bytes)
                ' Read only to move past the size field to the tag at byte 8.
                Dim SizeofRiff = BitConverter.ToInt32(bytes, 0)
                HASVideo = False
                HASAudio = False
                bytes = reader.ReadBytes(4)
                If BitConverter.IsLittleEndian Then Array.Reverse(bytes)
                chunkId = BitConverter.ToInt32(bytes, 0)
                If chunkId = &H57415645 Then
                    HASAudio = True
                    ' analyzeHeader counts its offsets from byte 5 and reads up to the end of
                    ' the 44-byte canonical header.
                    inFile.Seek(5, IO.SeekOrigin.Begin)
                    Dim headerLen As Integer = 39
                    Dim header(headerLen) As Byte
                    header = reader.ReadBytes(headerLen)
                    audioFormat = New wav
                    ' HASAudio is replaced by analyzeHeader's result, so a header that method
                    ' rejects still returns True, but with no audio.
                    HASAudio = audioFormat.analyzeHeader(header, headerLen, inFile.Length)
                End If
                reader.Close()
                inFile.Close()
                Return True
            End If
            reader.Close()
            inFile.Close()
            Return False
        Catch ex As Exception
            reader.Close()
            inFile.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False on any read error or on cancellation. ValFramesScanned counts frames from 1.
    ''' </summary>
    Public Function scanRaw(ByVal input As String) As Boolean
        Dim completed As Boolean = True
        Dim inFile As System.IO.FileStream = Nothing
        inFile = New System.IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        Dim reader As New System.IO.BinaryReader(inFile)
        Dim bytes As Byte() = New Byte(3) {}
        Try
            inFile.Seek(44, IO.SeekOrigin.Begin)
            Dim buffer(audioFormat.mFrameBytes) As Byte
            Dim i As Integer = 1
            Do Until inFile.Position >= inFile.Length
                buffer = reader.ReadBytes(audioFormat.mFrameBytes)
                ' The last argument is the frame's start offset. For example, with 4096-byte
                ' frames the first read ends at 4140 and passes 44. The last read may be shorter.
                audioFormat.AnalyzeFrame(buffer, buffer.Length, inFile.Position - buffer.Length)
                ' Checked after each frame and thrown so the Catch closes the file and returns
                ' False.
                If cancelAdder = True Then
                    Throw New Exception("cancelled")
                End If
                ValFramesScanned = i
                i = i + 1
            Loop
            reader.Close()
            inFile.Close()
            Return completed
        Catch ex As Exception
            reader.Close()
            inFile.Close()
            Return False
        End Try
    End Function
End Class
