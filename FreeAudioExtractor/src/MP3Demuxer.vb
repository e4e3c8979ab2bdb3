''' <summary>
''' Scans a raw MP3 or MP2 file: isMP3Format locates the first run of valid headers, then scanRaw
''' counts the frames and feeds each header to the analyzer.
''' </summary>
Public Class Mp3Demuxer
    Public HASVideo As Boolean
    Public HASAudio As Boolean
    Public mOutFormat As String = "MP3"
    Public mTotalAudioSamples As Long = 0
    Public audioFormat As Object 'This format contains ONLY 1 format - So if a frame is needed from a MP3 - set this to a new MP3 and ethen parse a complete frame of data.
    Public xStart As Long = -29 '//time in ms - from begining of track (default) - can be + or -
    Public xEnd As Long = -9999 '//faster to use samples
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Private CurrentStream As Integer '//because the summary of this does not remove them - need to know how many to take off
    Private videoTitle As String
    Private audioTitle As String
    ''' <summary>
    ''' Set by isMP3Format; both frame walks start here, so without that call they start at offset
    ''' 1.
    ''' </summary>
    Private headerposition As Long = 1
    Private mPadding As Long = 0
    Public FORMATENTRY As String = "MP3"

#Region "RIP - Information Start 25664454"
'//This section contains setup variables, and functions needed to startup the demuxing process
    '//Below this is the section (if any) that rips the frames to analyse them - Each format/codec will have its own analysing method of audio frames
    '*****************************************************************************************
    Public Sub release()
        ' audioFormat is created by scanRaw, so calling this before it fails on Nothing.
        audioFormat.setTotalFrames(0)
    End Sub
    Public Function isMP3Format(ByVal input As String) As Boolean
        ' Only the last three characters of the path are checked; Return Nothing gives False.
        If Mid$(input, input.Length - 2, 3).ToLower <> "mp3" And Mid$(input, input.Length - 2, 3).ToLower <> "mp2" Then
            Return Nothing
        End If
        Dim stepper As Long = 0
        Dim stream As System.IO.FileStream
        Dim reader As IO.BinaryReader
        stream = New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        reader = New IO.BinaryReader(stream)
        Dim Buff(3) As Byte
        Dim retries As Long = 0

        Try
            Dim proper As Boolean = False
            Dim counter As Long = 0
loc00:
            Do
                stream.Seek(stepper, IO.SeekOrigin.Begin)
                Buff = reader.ReadBytes(1)
                If stepper > 5000000 Then
                    Exit Do
                End If
                headerposition = stepper
                counter = 0
                ' A start counts only if five headers in a row parse, each read one frame length
                ' further on; any failure restarts the search one byte later.
                For z As Integer = 0 To 4
                    stream.Seek(stepper + counter, IO.SeekOrigin.Begin)
                    Dim _frame(11) As Byte
                    _frame = reader.ReadBytes(12)
                    '//Detect first header address
                    Dim sampleFrameLength As Long = 0
                    Dim sampleHeaderSize As Long = 0
                    Dim aud As New mp3
                    Dim isHeader As Boolean = aud.getFrameLen(_frame, sampleFrameLength, sampleHeaderSize)
                    If isHeader = False Then
                        stepper = stepper + 1
                        GoTo loc00
                    End If

                    counter += sampleFrameLength
                Next
                proper = True
            Loop Until proper

            stream.Seek(headerposition, IO.SeekOrigin.Begin)
            Buff = reader.ReadBytes(1)
            ' The found start must also begin with a 255 byte; otherwise up to 20 more searches
            ' are made, each one byte later.
            If Buff(0) = 255 Then
                HASAudio = True
                stream.Close()
                reader.Close()
                Return True
            Else
                If (retries < 20) Then
                    retries = retries + 1
                    stepper = stepper + 1
                    GoTo loc00
                End If
                stream.Close()
                reader.Close()
                'video only file no sureness
                Return False
            End If
        Catch ex As Exception
            stream.Close()
            reader.Close()
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Counts frames from headerposition into mTotalAudioSamples; an exception leaves the count
    ''' unchanged.
    ''' </summary>
    Private Sub getAudioStreamSamples(ByVal input As String) '//Thread is over in main
        If Mid$(input, input.Length - 2, 3).ToLower <> "mp3" And Mid$(input, input.Length - 2, 3).ToLower <> "mp2" Then
            Return
        End If
        Dim frameCount As Long = 0
        Dim HeaderOffset As Long = 0

        Dim stream As System.IO.FileStream
        Dim reader As IO.BinaryReader
        stream = New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        reader = New IO.BinaryReader(stream)

        Try
            HeaderOffset = headerposition
            stream.Seek(HeaderOffset, IO.SeekOrigin.Begin)
            Dim _audio As New mp3
            While stream.Position < stream.Length

                Dim _frame(11) As Byte
                _frame = reader.ReadBytes(12)
                Dim sampleFrameLength As Long = 0
                Dim sampleHeaderSize As Long = 0
                _audio.getFrameLen(_frame, sampleFrameLength, sampleHeaderSize)
                ' Treating a zero length as 12 keeps the stream moving so the loop cannot stall.
                If sampleFrameLength = 0 Then
                    sampleFrameLength = 12
                End If
                ' ReadBytes already moved 12 bytes, so this lands on the next header: a 417-byte
                ' frame at 1000 reads to 1012 and seeks to 1417.
                stream.Seek(sampleFrameLength - 12, IO.SeekOrigin.Current)
                If _frame(0) <> 255 Then
                    Exit While
                End If
                HeaderOffset = stream.Position - 1 '//includes middle of frame...
                'end loop to find end
                frameCount += 1
            End While

            mTotalAudioSamples = frameCount

            stream.Close()
            reader.Close()

        Catch ex As Exception

            stream.Close()
            reader.Close()

        End Try

    End Sub
#End Region
    '*****************************************************************************************
    '*****************************************************************************************
    '*****************************************************************************************
    Public Function scanRaw(ByVal input As String) As Boolean
        '//this sample is the number of frames
        getAudioStreamSamples(input)
        ' getAudioStreamSamples has already filled mTotalAudioSamples, which setTotalFrames below
        ' needs.
        audioFormat = New mp3
        'do scanning per frame. 
        'Send back the DATA for this frame to be analysed.
        'Most of the diagnostic work for the rip functions is done inside the form (for texbox information etc)
        audioFormat.setTotalFrames(mTotalAudioSamples)

        If Mid$(input, input.Length - 2, 3).ToLower <> "mp3" And Mid$(input, input.Length - 2, 3).ToLower <> "mp2" Then
            Return Nothing
        End If
        Dim HeaderOffset As Long = 0

        Dim stream As System.IO.FileStream
        Dim reader As IO.BinaryReader
        stream = New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        reader = New IO.BinaryReader(stream)

        Try
            HeaderOffset = headerposition
            stream.Seek(HeaderOffset, IO.SeekOrigin.Begin)
            Dim frameNumber As Integer = 1
            While stream.Position < stream.Length
                Dim _frame(11) As Byte
                _frame = reader.ReadBytes(12)
                If _frame(0) <> 255 Then
                    'frame is not a header - third loop 
                    Exit While
                End If
                Dim aud As New mp3
                Dim sampleFrameLength As Long = 0
                Dim sampleHeaderSize As Long = 0
                Dim worked As Boolean = aud.getFrameLen(_frame, sampleFrameLength, sampleHeaderSize)

                ' One unparsable header ends the whole scan with False.
                If worked = False Then
                    stream.Close()
                    reader.Close()
                    Return False
                End If

                stream.Seek(sampleFrameLength - 12, IO.SeekOrigin.Current)

                ' After the seek the position is the frame end, so this is the frame start: 1417 -
                ' 417 = 1000.
                audioFormat.AnalyzeFrame(_frame, sampleFrameLength, stream.Position - sampleFrameLength)

                ' Checked once per frame; the throw reaches the Catch, which closes the file and
                ' returns False.
                If cancelAdder Then
                    Throw New Exception("cancelled")
                End If

                ValFramesScanned = frameNumber
                frameNumber = frameNumber + 1


            End While

            stream.Close()
            reader.Close()
            Return True
        Catch ex As Exception
            stream.Close()
            reader.Close()
            Return False
        End Try

    End Function


End Class
