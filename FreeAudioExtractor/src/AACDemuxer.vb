' Reads a raw AAC stream in two stages. isAACFormat reads the first 8 bytes and hands them to a
' new AacAnalyzer, stored in audioFormat. scanRaw first counts frames by hopping from header to
' header and passes that count to the analyzer. It then walks the file again, handing each frame's
' payload and file offset to AnalyzeFrame. audioFormat is the only shared state, so isAACFormat
' must run before scanRaw or release.
Imports System.IO

Public Class AACDemuxer

    Public HASVideo, HASAudio As Boolean
    Public mOutFormat As String = "AAC"
    Public mTotalAudioSamples As Long = 0

    ''' <summary>
    ''' Declared without a type, so it holds an Object whose members are resolved at run time;
    ''' release and scanRaw call into it without checking for Nothing.
    ''' </summary>
    Public audioFormat
    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Dim CurrentStream As Integer

    Dim videoTitle, audioTitle As String

    Public FORMATENTRY As String = "AAC"

    Public Sub release()
        audioFormat.setTotalFrames(0)
    End Sub

    ''' <summary>
    ''' Returns True whenever 8 bytes could be read and getSpecificFromDataAAC did not throw, so
    ''' success means only that the analyzer accepted the header; any exception closes the file and
    ''' returns False.
    ''' </summary>
    Public Function isAACFormat(ByVal input As String) As Boolean
        Dim fs As FileStream = Nothing
        fs = New FileStream(input, FileMode.Open, FileAccess.Read)
        Dim reader As New BinaryReader(fs)

        Dim header(7) As Byte

        Try
            header = reader.ReadBytes(8)
            audioFormat = New AacAnalyzer
            audioFormat.getSpecificFromDataAAC(header)

            HASVideo = False
            HASAudio = True

            reader.Close()
            fs.Close()
            Return True

        Catch ex As Exception
            reader.Close()
            fs.Close()
            Return False
        End Try
    End Function

    Private Sub getAudioStreamSamples(ByVal input As String)
        Dim fs As FileStream = Nothing
        fs = New FileStream(input, FileMode.Open, FileAccess.Read)
        Dim reader As New BinaryReader(fs)

        Dim header(7) As Byte

        Try
            Dim frameSize As Long
            mTotalAudioSamples = 0
            If audioFormat Is Nothing Then Throw New Exception("audioFormat not initialized")
            ' Each pass reads 8 bytes, asks the analyzer for the frame length, then skips the rest
            ' of the frame: with a frame size of 300 at offset 0 the read ends at 8 and the seek
            ' moves to 300, the next header; a bad size leaves the count reached so far.
            Do While (fs.Position < fs.Length)
                mTotalAudioSamples = mTotalAudioSamples + 1
                header = reader.ReadBytes(8)
                frameSize = audioFormat.getSpecificFrameSizeFromAAC(header)
                If frameSize <= 0 Then Throw New Exception("incorrect frame size")
                fs.Seek(frameSize - 8, SeekOrigin.Current)
            Loop
            mTotalAudioSamples = mTotalAudioSamples + 2
            reader.Close()
            fs.Close()
        Catch ex As Exception
            reader.Close()
            fs.Close()
        End Try
    End Sub

    Public Function scanRaw(ByVal input As String) As Boolean
        Call getAudioStreamSamples(input)
        audioFormat.setTotalFrames(mTotalAudioSamples)

        Dim fs As FileStream = Nothing
        fs = New FileStream(input, FileMode.Open, FileAccess.Read)
        Dim reader As New BinaryReader(fs)

        Dim header(7) As Byte

        Try

            Dim frameSize As Long
            If audioFormat Is Nothing Then Throw New Exception("audioFormat not initialized")

            Do While (fs.Position < fs.Length)
                ' Stops once 16 or fewer bytes remain, so a short tail is never analyzed.
                If fs.Position + 16 >= fs.Length Then Exit Do
                header = reader.ReadBytes(7)
                frameSize = audioFormat.getSpecificFrameSizeFromAAC(header)
                If frameSize <= 0 Then Throw New Exception("incorrect frame size")

                Dim buff(frameSize - 7) As Byte
                buff = reader.ReadBytes(frameSize - 7)
                ' The payload offset is the position after reading minus its length: a 300-byte
                ' frame at 1000 leaves position 1300, giving 1300 - 293 = 1007, just past the
                ' 7-byte header; payloads of 3 bytes or less are skipped.
                If frameSize - 7 > 3 Then audioFormat.AnalyzeFrame(buff, frameSize - 7, fs.Position - (frameSize - 7))
                ' Checked after each frame, so a cancel request makes scanRaw return False.
                If cancelAdder Then Throw New Exception("cancelled")
            Loop

            reader.Close()
            fs.Close()

            Return True

        Catch ex As Exception
            reader.Close()
            fs.Close()
            Return False
        End Try

    End Function


End Class
