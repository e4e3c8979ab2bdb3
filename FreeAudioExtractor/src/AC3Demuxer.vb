' Reads a raw AC-3 stream by finding frames that start with the 0x0B 0x77 sync bytes. isAC3Format
' locates the first sync and creates an Ac3Analyzer in audioFormat. It also estimates the frame
' count from the file length and that frame's size. scanRaw, which needs that analyzer, walks the
' file from the start and resynchronizes whenever a frame does not begin at the current position.
' It passes each whole frame and its offset to AnalyzeFrame and publishes a running count in
' ValFramesScanned.
Imports System.IO


Public Class AC3Demuxer

    Public HASVideo, HASAudio As Boolean
    Public mOutFormat As String = "AC3"
    Public mTotalAudioSamples As Long = 0

    Public audioFormat
    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Dim CurrentStream As Integer

    Dim videoTitle, audioTitle As String

    Dim headerposition As Long = 1
    Dim mPadding As Long = 0

    Public FORMATENTRY As String = "AC3"

    Public Sub release()
        audioFormat.setTotalFrames(0)
    End Sub

    Public Function isAC3Format(ByVal input As String) As Boolean
        Dim fs As FileStream = Nothing
        fs = New FileStream(input, FileMode.Open, FileAccess.Read)
        Dim reader As New BinaryReader(fs)

        Dim header(49) As Byte
        Try
            header = reader.ReadBytes(50)
            ' After seeking back to 0, each try seeks forward I, reads 50 bytes and, on a miss,
            ' seeks back I + 50 to 0 again, so offsets 1 to 2048 from the file start are tested;
            ' on a hit header holds the 50 bytes from that offset.
            If header(0) <> &HB Or header(1) <> &H77 Then
                Dim posmin As Long = 0
                fs.Seek(-posmin - 50, SeekOrigin.Current)

                For I As Integer = 1 To 2048
                    posmin = I
                    fs.Seek(posmin, SeekOrigin.Current)
                    header = reader.ReadBytes(50)

                    If header(0) = &HB And header(1) = &H77 Then Exit For
                    fs.Seek(-posmin - 50, SeekOrigin.Current)

                Next

            End If

            If header(0) = &HB And header(1) = &H77 Then
                audioFormat = New Ac3Analyzer

                Dim frameSize As Long = audioFormat.getFrameSize(header)
                ' The / gives a Double that is rounded into the Long: a 1,000,000-byte file with
                ' 1536-byte frames yields 651.04, stored as 651; the whole file length counts,
                ' including any bytes before the first sync.
                mTotalAudioSamples = fs.Length / frameSize
                audioFormat.setTotalFrames(mTotalAudioSamples)

                HASAudio = True

                reader.Close()
                fs.Close()
                Return True
            Else

                reader.Close()
                fs.Close()
                Return False

            End If

        Catch ex As Exception

            reader.Close()
            fs.Close()
            Return False
        End Try
    End Function

    Public Function scanRaw(ByVal input As String) As Boolean

        Dim checking As Boolean = True

        Dim fs As FileStream = Nothing
        fs = New FileStream(input, FileMode.Open, FileAccess.Read)
        Dim reader As New BinaryReader(fs)

        Dim header(4) As Byte

        Dim pos As Long
        Dim frcnt As Long = 0

        Try
            fs.Seek(0, SeekOrigin.Begin)
            Do While (fs.Position < fs.Length And checking)
                header = reader.ReadBytes(5)

                ' Same search as isAC3Format but relative to the current position p: offsets p+1
                ' to p+2048 are tried, and each miss returns to p.
                If header(0) <> &HB Or header(1) <> &H77 Then
                    fs.Seek(-5, SeekOrigin.Current)
                    For I As Integer = 1 To 2048
                        pos = I
                        fs.Seek(pos, SeekOrigin.Current)
                        header = reader.ReadBytes(5)

                        If header(0) = &HB And header(1) = &H77 Then Exit For
                        fs.Seek(-pos - 5, SeekOrigin.Current)

                    Next
                End If

                If header(0) = &HB And header(1) = &H77 Then
                    pos = audioFormat.getFrameSize(header)
                    If pos < 5 Then Throw New Exception("incorrect frame size")
                    ' The position is 5 bytes into the frame, so remaining bytes plus 5 is what
                    ' the frame has: a 1536-byte frame starting 1000 bytes before the end stops
                    ' the loop unanalyzed.
                    If pos > fs.Length - fs.Position + 5 Then Exit Do

                    ' Recomputed from each frame's own size, so the estimate reflects the last
                    ' frame read.
                    mTotalAudioSamples = fs.Length / pos

                    Dim buff(pos) As Byte
                    fs.Seek(-5, SeekOrigin.Current)
                    buff = reader.ReadBytes(pos)
                    ' Seeking back 5 makes the read cover the full frame, so fs.Position - pos is
                    ' the frame's start offset.
                    audioFormat.AnalyzeFrame(buff, pos, fs.Position - pos)

                    frcnt = frcnt + 1
                    ValFramesScanned = frcnt

                Else

                    ' Reached when no sync turned up within 2048 bytes; pos still holds 2048 from
                    ' the search, and the scan ends while still returning True.
                    fs.Seek(pos - 5, SeekOrigin.Current)
                    checking = False

                End If
            Loop

            fs.Close()
            reader.Close()
            Return True

        Catch ex As Exception

            fs.Close()
            reader.Close()
            Return False
        End Try

    End Function


End Class
