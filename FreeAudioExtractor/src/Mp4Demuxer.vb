''' <summary>
''' Reads an MP4, M4A or MOV file: the first audio track's sample table and its AAC decoder
''' configuration (or MP3), and the tags of moov/udta/meta/ilst. An AAC frame is recorded at the
''' offset where it starts, with a length one more than its size, as FLV carries it.
''' </summary>
Public Class Mp4Demuxer
    Public HASVideo As Boolean
    Public HASAudio As Boolean
    Public mOutFormat As String = ""
    Public mTotalAudioSamples As Long = 0
    Public audioFormat As Object
    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Public FORMATENTRY As String = "MP4"
    Public m_album As String = ""
    Public m_artist As String = ""
    Public m_comment As String = ""
    Public m_genre As String = ""
    Public m_title As String = ""
    Public m_track As String = ""
    Public m_year As String = ""
    ' The audio track as the boxes describe it.
    Private mHandler As String = ""
    ''' <summary>
    ''' Three bytes: 0, then the first two DecoderSpecificInfo bytes, the same shape as an FLV AAC
    ''' sequence header; it is fed to the analyzer before any frame.
    ''' </summary>
    Private mAacConfig() As Byte
    Private mSizes As New List(Of Long)
    Private mChunkOffsets As New List(Of Long)
    ''' <summary>
    ''' Each run applies from its first chunk until the next entry's first chunk.
    ''' </summary>
    Private mSamplesPerChunk As New List(Of Long()) ' first chunk (1-based), samples per chunk
    ''' <summary>
    ''' Set once a sound track with a recognised format is read; later trak boxes are then skipped,
    ''' so the first such track is used.
    ''' </summary>
    Private mTrackDone As Boolean = False

    Public Sub release()
        audioFormat.setTotalFrames(0)
    End Sub

    Public Function isfileMP4(ByVal input As String) As Boolean
        Try
            Using fs As New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
                Dim reader As New IO.BinaryReader(fs)
                If fs.Length < 8 Then Return False
                fs.Seek(4, IO.SeekOrigin.Begin)
                Dim first As String = Text.Encoding.ASCII.GetString(reader.ReadBytes(4))
                If Array.IndexOf(New String() {"ftyp", "moov", "mdat", "wide", "free", "skip"}, first) < 0 Then Return False
                readBoxes(reader, 0, fs.Length)
            End Using
            ' Any accepted file returns True; HASAudio needs both a recognised format and at least
            ' one sample size.
            HASAudio = audioFormat IsNot Nothing AndAlso mSizes.Count > 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads count bytes as an unsigned big-endian number, e.g. 00 00 01 10 gives 272.
    ''' </summary>
    Private Shared Function readBE(ByVal reader As IO.BinaryReader, ByVal count As Integer) As Long
        Dim value As Long = 0
        For i As Integer = 1 To count
            value = (value << 8) Or reader.ReadByte()
        Next
        Return value
    End Function

    ''' <summary>
    ''' Walks the boxes between start and finish, going down into the containers on the way to the
    ''' audio track's sample table and to the tags.
    ''' </summary>
    Private Sub readBoxes(ByVal reader As IO.BinaryReader, ByVal start As Long, ByVal finish As Long)
        Dim fs As IO.Stream = reader.BaseStream
        Dim position As Long = start
        While position + 8 <= finish
            fs.Seek(position, IO.SeekOrigin.Begin)
            Dim size As Long = readBE(reader, 4)
            ' Code page 28591 maps each byte to one character, so byte 0xA9 becomes "©" and the
            ' ilst names below match; ASCII would turn it into "?".
            Dim type As String = Text.Encoding.GetEncoding(28591).GetString(reader.ReadBytes(4))
            Dim header As Long = 8
            ' Size 1 means a 64-bit size follows the type, making the header 16 bytes; size 0
            ' means the box runs to the end of its parent.
            If size = 1 Then
                size = readBE(reader, 8)
                header = 16
            ElseIf size = 0 Then
                size = finish - position
            End If
            ' A size smaller than the header would not move position forward, so the walk stops
            ' there.
            If size < header Then Exit While
            Dim body As Long = position + header
            Dim bodyEnd As Long = position + size
            Select Case type
                ' Plain containers whose children start right after the header.
                Case "moov", "mdia", "minf", "stbl", "udta", "ilst"
                    readBoxes(reader, body, bodyEnd)
                Case "trak"
                    If Not mTrackDone Then
                        ' Cleared so the hdlr case below records this track's handler.
                        mHandler = ""
                        readBoxes(reader, body, bodyEnd)
                        If mHandler = "soun" And audioFormat IsNot Nothing Then mTrackDone = True
                        If mHandler = "vide" Then HASVideo = True
                        ' A track that is not sound, or whose format was not recognised, leaves
                        ' nothing behind, so its tables cannot mix with those of a later audio
                        ' track.
                        If Not mTrackDone Then
                            audioFormat = Nothing
                            mSizes.Clear()
                            mChunkOffsets.Clear()
                            mSamplesPerChunk.Clear()
                        End If
                    End If
                Case "meta"
                    ' A full box in MP4, a plain container in QuickTime.
                    fs.Seek(body + 8, IO.SeekOrigin.Begin)
                    ' In the full box, version and flags take 4 bytes and the hdlr child's size 4
                    ' more, so its type sits at body+8 and children start at body+4; otherwise
                    ' they start at body.
                    readBoxes(reader, If(Text.Encoding.ASCII.GetString(reader.ReadBytes(4)) = "hdlr", body + 4, body), bodyEnd)
                Case "hdlr"
                    ' The hdlr body holds 4 bytes of version and flags and 4 bytes of pre_defined,
                    ' then the handler type.
                    fs.Seek(body + 8, IO.SeekOrigin.Begin)
                    ' Keeps the first hdlr met after the reset, so a later hdlr in the same track
                    ' does not replace it.
                    If mHandler = "" Then mHandler = Text.Encoding.ASCII.GetString(reader.ReadBytes(4))
                Case "stsd"
                    ' The first sample entry follows 4 bytes of version and flags and the 4-byte
                    ' entry count.
                    If mHandler = "soun" Then readSampleEntry(reader, body + 8, bodyEnd)
                Case "stsz"
                    If mHandler = "soun" Then
                        fs.Seek(body + 4, IO.SeekOrigin.Begin)
                        ' A nonzero sample size means every sample has that size and no per-sample
                        ' table follows.
                        Dim sampleSize As Long = readBE(reader, 4)
                        Dim count As Long = readBE(reader, 4)
                        For i As Long = 1 To count
                            mSizes.Add(If(sampleSize <> 0, sampleSize, readBE(reader, 4)))
                        Next
                    End If
                Case "stco", "co64"
                    If mHandler = "soun" Then
                        fs.Seek(body + 4, IO.SeekOrigin.Begin)
                        Dim count As Long = readBE(reader, 4)
                        For i As Long = 1 To count
                            ' stco offsets are 32-bit and co64 offsets are 64-bit.
                            mChunkOffsets.Add(readBE(reader, If(type = "stco", 4, 8)))
                        Next
                    End If
                Case "stsc"
                    If mHandler = "soun" Then
                        fs.Seek(body + 4, IO.SeekOrigin.Begin)
                        Dim count As Long = readBE(reader, 4)
                        For i As Long = 1 To count
                            ' Each stsc entry is first chunk and samples per chunk; the sample
                            ' description index is read and dropped.
                            mSamplesPerChunk.Add(New Long() {readBE(reader, 4), readBE(reader, 4)})
                            readBE(reader, 4)
                        Next
                    End If
                Case "©alb", "©ART", "©cmt", "©gen", "©nam", "©day", "trkn", "gnre"
                    ' Here body is the item box's content, where readTag expects its data box.
                    readTag(reader, type, body, bodyEnd)
            End Select
            position += size
        End While
    End Sub

    ''' <summary>
    ''' mp4a with an esds of object type 0x40 or 0x67 is AAC (its DecoderSpecificInfo is the
    ''' config); 0x69 or 0x6B, or a ".mp3" entry, is MP3.
    ''' </summary>
    Private Sub readSampleEntry(ByVal reader As IO.BinaryReader, ByVal start As Long, ByVal finish As Long)
        Dim fs As IO.Stream = reader.BaseStream
        ' A sample entry starts with its 4-byte size, then its format.
        fs.Seek(start + 4, IO.SeekOrigin.Begin)
        Dim format As String = Text.Encoding.ASCII.GetString(reader.ReadBytes(4))
        If format = ".mp3" Then
            audioFormat = New mp3
            mOutFormat = "MP3"
            Exit Sub
        End If
        If format <> "mp4a" Then Exit Sub
        fs.Seek(start, IO.SeekOrigin.Begin)
        Dim entry() As Byte = reader.ReadBytes(CInt(finish - start))
        ' esds: ES_Descriptor (tag 3), DecoderConfigDescriptor (tag 4) whose first byte is the
        ' object type and which holds the DecoderSpecificInfo (tag 5).
        Dim p As Integer = Text.Encoding.GetEncoding(28591).GetString(entry).IndexOf("esds") + 8
        ' p lands 8 past the start of "esds", skipping the type and the version and flags; a
        ' missing esds gives -1 + 8 = 7, which p < 8 catches.
        If p < 8 OrElse entry(p) <> 3 Then Exit Sub
        ' After tag 3's length come the 2-byte ES_ID and one flags byte, hence + 3.
        p = skipLength(entry, p + 1) + 3
        If entry(p) <> 4 Then Exit Sub
        p = skipLength(entry, p + 1)
        Dim objectType As Integer = entry(p)
        If objectType = &H69 Or objectType = &H6B Then
            audioFormat = New mp3
            mOutFormat = "MP3"
        ElseIf (objectType = &H40 Or objectType = &H67) AndAlso entry(p + 13) = 5 Then
            p = skipLength(entry, p + 14)
            ' These two bytes begin the AAC AudioSpecificConfig (object type, sampling index,
            ' channels).
            mAacConfig = New Byte() {0, entry(p), entry(p + 1)}
            audioFormat = New AacAnalyzer
            mOutFormat = "AAC"
        End If
    End Sub

    ''' <summary>
    ''' Length bytes with the top bit set continue the length; returns the index after the last one,
    ''' e.g. 80 80 80 22 at p gives p + 4, and a single 22 gives p + 1.
    ''' </summary>
    Private Shared Function skipLength(ByVal entry() As Byte, ByVal p As Integer) As Integer
        While (entry(p) And &H80) <> 0
            p += 1
        End While
        Return p + 1
    End Function

    ''' <summary>
    ''' The value of an ilst item's data box: text, or the number of trkn and gnre.
    ''' </summary>
    Private Sub readTag(ByVal reader As IO.BinaryReader, ByVal type As String, ByVal start As Long, ByVal finish As Long)
        Dim fs As IO.Stream = reader.BaseStream
        fs.Seek(start, IO.SeekOrigin.Begin)
        Dim size As Long = readBE(reader, 4)
        ' The item's first child must be data; its 4-byte type and 4-byte locale follow the
        ' header, so 16 bytes come before the value.
        If Text.Encoding.ASCII.GetString(reader.ReadBytes(4)) <> "data" Or size < 16 Then Exit Sub
        fs.Seek(8, IO.SeekOrigin.Current)
        Dim value() As Byte = reader.ReadBytes(CInt(size - 16))
        Dim tagText As String = System.Text.Encoding.UTF8.GetString(value)
        Select Case type
            Case "©alb" : m_album = tagText
            Case "©ART" : m_artist = tagText
            Case "©cmt" : m_comment = tagText
            Case "©gen" : m_genre = tagText
            Case "©nam" : m_title = tagText
            Case "©day" : m_year = tagText
            ' trkn holds 2 reserved bytes, then the track number, e.g. 00 00 00 05 00 0C gives
            ' "5".
            Case "trkn" : If value.Length >= 4 Then m_track = ((CInt(value(2)) << 8) Or value(3)).ToString
            ' The genre string is the stored number minus one, e.g. 00 11 gives "16".
            Case "gnre" : If value.Length >= 2 Then m_genre = (((CInt(value(0)) << 8) Or value(1)) - 1).ToString
        End Select
    End Sub

    Public Function scanRaw(ByVal input As String) As Boolean
        Dim fs As New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        Dim reader As New IO.BinaryReader(fs)
        Try
            ' The analyzer's tables are sized to the sample count before anything is analysed.
            audioFormat.setTotalFrames(mSizes.Count)
            ' The config goes first, as a 3-byte frame at offset 0.
            If mOutFormat = "AAC" Then audioFormat.AnalyzeFrame(mAacConfig, 3, 0)
            Dim sample As Integer = 0
            For chunk As Integer = 0 To mChunkOffsets.Count - 1
                Dim perChunk As Long = 0
                ' Takes the last entry whose first chunk is at or below this 1-based chunk: with
                ' entries (1, 4) and (3, 2), chunks 1-2 hold 4 samples and chunks 3 onward hold 2.
                For Each entry As Long() In mSamplesPerChunk
                    If entry(0) <= chunk + 1 Then perChunk = entry(1)
                Next
                Dim offset As Long = mChunkOffsets(chunk)
                For s As Long = 1 To perChunk
                    ' Stops when the chunk tables claim more samples than stsz has sizes.
                    If sample >= mSizes.Count Then Exit For
                    fs.Seek(offset, IO.SeekOrigin.Begin)
                    Dim frame() As Byte = reader.ReadBytes(mSizes(sample))
                    If mOutFormat = "AAC" Then
                        ' Counted with one byte more, as FLV's packet type.
                        audioFormat.AnalyzeFrame(frame, frame.Length + 1, offset)
                    Else
                        audioFormat.AnalyzeFrame(frame, frame.Length, offset)
                    End If
                    ' Samples within a chunk lie back to back, so the next one starts right after
                    ' this one.
                    offset += mSizes(sample)
                    sample += 1
                    ValFramesScanned = sample
                    ' A cancel throws into the Catch, so it returns False.
                    If cancelAdder Then Throw New Exception("cancelled")
                Next
            Next
            audioFormat.redimTabsAfterPass()
            mTotalAudioSamples = audioFormat.mTotalAudioSamples
            reader.Close()
            ' No decoded samples counts as failure.
            Return mTotalAudioSamples > 0
        Catch ex As Exception
            reader.Close()
            Return False
        End Try
    End Function
End Class
