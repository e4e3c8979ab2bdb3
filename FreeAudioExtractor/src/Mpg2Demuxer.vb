''' <summary>
''' Finds the audio tracks in an MPEG-2 program stream made of 2048-byte packs, then copies one
''' chosen track's payload into a temporary file. isMPEG2Format must run first: it resets Langs and
''' fills it from the first 50000 packs. For each pack it reads the start code at bytes 14 to 17 and
''' records each new pair of start code and track id. scanRaw then lets the user pick a track
''' through the selectTracks dialog when more than one was found. extractionTrack reads the whole
''' file again, writes the payload of every matching pack into a .ac3 or .mp2 file under a GIKTEMP
''' temp folder, and returns that file's path.
''' </summary>
Public Class Mpg2Demuxer
    Public HASVideo As Boolean
    Public HASAudio As Boolean
    Public mOutFormat As String = ""
    Public mTotalAudioSamples As Long = 0
    Public audioFormat As Object
    Public xStart As Long = -29
    Public xEnd As Long = -9999
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    ''' <summary>
    ''' Program stream start codes, each compared as one big-endian 32-bit value made of the 00 00
    ''' 01 prefix and a stream id byte. The class treats BD packs as AC3 and C0 packs as MPEG audio.
    ''' </summary>
    Private AUDIOCODEAC3 As Integer = &H1BD
    Private AUDIOCODEMPEG As Integer = &H1C0
    Private VIDEOCODE As Integer = &H1E0
    ''' <summary>
    ''' Base of the eleven ids tested in isMPEG2Format's loop over diff.
    ''' </summary>
    Private AUDIOTRACKBASE As Integer = &H80
    Private CurrentStream As Integer
    Private scanRawboolean As Boolean = False
    Private videoTitle As String
    Private audioTitle As String
    Private inStreamDecodeHeader As Boolean = False
    Public FORMATENTRY As String = "MPEG2"
    ''' <summary>
    ''' One recorded track: the start code it came under and the id byte that tells tracks apart
    ''' within that code.
    ''' </summary>
    Private Structure Lang
        Dim AudioFormat As Integer
        Dim TrackNumber As Integer
    End Structure
    ''' <summary>
    ''' Always ends in one empty slot, because isMPEG2Format starts it at one element and addCode
    ''' fills the last slot before growing the array. The track count is therefore the length minus
    ''' one.
    ''' </summary>
    Private Langs() As Lang

    Public Sub release()
        audioFormat.setTotalFrames(0)
    End Sub

    ''' <summary>
    ''' Records a pair once. The search also covers the empty last slot, whose AudioFormat of 0
    ''' never equals an audio start code. For example, after two tracks the array has three slots: a
    ''' new pair goes into slot 2, and ReDim Preserve adds slot 3.
    ''' </summary>
    Private Sub addCode(ByVal AudioFormat As Integer, ByVal TrackNumber As Integer)
        Dim i As Integer = 0
        Dim Exists As Boolean = False
        For i = 0 To Langs.GetLength(0) - 1
            If Langs(i).AudioFormat = AudioFormat And Langs(i).TrackNumber = TrackNumber Then
                Exists = True
                Exit For
            End If
        Next
        If Exists = False Then
            Langs(Langs.GetLength(0) - 1).AudioFormat = AudioFormat
            Langs(Langs.GetLength(0) - 1).TrackNumber = TrackNumber
            Dim tmpLength As Integer = Langs.GetLength(0)
            ReDim Preserve Langs(tmpLength)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if at least one id passed the checks below. HASAudio can be set even when
    ''' this returns False.
    ''' </summary>
    Public Function isMPEG2Format(ByVal input As String) As Boolean
        ReDim Langs(0)
        Dim mpeg2Stream As Boolean = False
        Dim inFile As System.IO.FileStream = Nothing
        ' The file is opened outside the Try, so a missing or locked file throws to the caller
        ' instead of returning False.
        inFile = New System.IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        Dim reader As New IO.BinaryReader(inFile)
        Dim buffer() As Byte
        Dim bufferlen As Long = 0
        Dim PackSize As Long = 2048
        Dim PacksPerRead As Long = 2500
        Dim ClusterSize As Long = 0
        Dim ShortData As Long = 0
        ' 2048 times 2500 gives 5,120,000 bytes per read.
        bufferlen = PackSize * PacksPerRead
        Try
            ReDim buffer(bufferlen)
            Dim TotalPacks As Long = 0
            Do Until inFile.Position >= inFile.Length
                ' TotalPacks grows by 2500 per read, so the scan stops after 20 reads (102,400,000
                ' bytes) and judges long files by their start only.
                If TotalPacks >= 50000 Then
                    Exit Do
                End If
                ' ReadBytes returns fewer bytes near the end of the file, and indexing past them
                ' raises an exception. The Catch then returns whatever was found so far.
                buffer = reader.ReadBytes(bufferlen)
                ClusterSize = ClusterSize + ShortData * PackSize / 1024
                For i As Integer = 0 To PacksPerRead - 1
                    TotalPacks = TotalPacks + 1
                    Dim bytes As Byte() = New Byte(3) {}
                    ' The fixed MPEG-2 pack header is 14 bytes, so the packet start code sits at
                    ' bytes 14 to 17. Reversing on little-endian machines makes ToInt32 read 00 00
                    ' 01 BD as &H1BD.
                    bytes(0) = buffer(14 + i * PackSize)
                    bytes(1) = buffer(15 + i * PackSize)
                    bytes(2) = buffer(16 + i * PackSize)
                    bytes(3) = buffer(17 + i * PackSize)
                    If BitConverter.IsLittleEndian Then
                        Array.Reverse(bytes)
                    End If
                    Dim headercode As Integer = BitConverter.ToInt32(bytes, 0)
                    If headercode = AUDIOCODEAC3 Or headercode = AUDIOCODEMPEG Then
                        ' Set by any audio start code, before the id is checked.
                        HASAudio = True
                        ' Byte 28 of the pack is the track id of MPEG audio; AC3's follows the PES
                        ' header, whose length is byte 22. Only &HFF and &H80 to &H8A register a
                        ' track.
                        Dim streamID As Integer = buffer(If(headercode = AUDIOCODEAC3, 23 + buffer(22 + i * PackSize), 28) + i * PackSize)
                        If streamID = &HFF Then
                            mpeg2Stream = True
                            addCode(headercode, streamID)

                        End If
                        ' Each match calls addCode, which drops repeats, so a track seen in
                        ' thousands of packs is stored once.
                        For diff As Integer = 0 To 10
                            If streamID = AUDIOTRACKBASE + diff Then
                                mpeg2Stream = True
                                addCode(headercode, streamID)
                            End If
                        Next
                    End If
                Next
            Loop
            reader.Close()
            inFile.Close()
            Return mpeg2Stream
        Catch ex As Exception
            reader.Close()
            inFile.Close()
            Return mpeg2Stream
        Finally
        End Try
    End Function

    'creates temp file
    Private Function extractionTrack(ByVal input As String, ByVal selection As Integer) As String

        mTotalAudioSamples = 0
        Dim reader As System.IO.BinaryReader
        Dim writer As System.IO.BinaryWriter
        ' Output goes into GIKTEMP under the system temp path, with a backslash added only when
        ' the path lacks one. A new GUID name gives each extraction its own file.
        Dim tempFile As String = IO.Path.GetTempPath()
        If Right(tempFile, 1) <> "\" Then
            tempFile = tempFile + "\GIKTEMP\"
        Else
            tempFile = tempFile + "GIKTEMP\"
        End If
        If IO.Directory.Exists(tempFile) = False Then
            IO.Directory.CreateDirectory(tempFile)
        End If
        tempFile = tempFile + Guid.NewGuid.ToString
        Dim packHeaderSize As Long = 0
        ' Bytes skipped at the start of each matching pack: AC3's are set again for each pack from
        ' its header, MPEG audio skips 29 and copies 2019. Any other format gets no extension and
        ' skips 0.
        If Langs(selection).AudioFormat = AUDIOCODEAC3 Then
            tempFile = tempFile + ".ac3"
            packHeaderSize = 36
        ElseIf Langs(selection).AudioFormat = AUDIOCODEMPEG Then
            tempFile = tempFile + ".mp2"
            packHeaderSize = 29
        End If
        Dim outFile As IO.FileStream = Nothing
        Dim writer2 As IO.BinaryWriter = Nothing
        ' FileMode.Create replaces an existing file, and this runs before the Try, so a failure
        ' here throws to the caller.
        outFile = New IO.FileStream(tempFile, IO.FileMode.Create)
        writer2 = New IO.BinaryWriter(outFile)
        Dim inFile As System.IO.FileStream = Nothing
        inFile = New System.IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
        reader = New IO.BinaryReader(inFile)
        Dim buffer() As Byte
        Dim bufferlen As Long = 0
        Dim PackSize As Long = 2048
        Dim PacksPerRead As Long = 2500
        Dim ClusterSize As Long = 0
        Dim ShortData As Long = 0
        bufferlen = PackSize * PacksPerRead
        Try
            ReDim buffer(bufferlen)
            Dim TotalPacks As Long = 0
            Dim TotalBytesWritten As Long = 0
            ' PacksPerRead > 0 ends the loop once less than a whole pack remains, because the
            ' short-read branch then sets it to 0.
            Do While inFile.Position < inFile.Length And PacksPerRead > 0
                If inFile.Position + bufferlen > inFile.Length Then
                    ' Gives the number of whole packs left. For 5000 bytes, 2.44 - 0.5 = 1.94
                    ' rounds to 2; the next pass has 904 bytes, gives -0.06, rounds to 0 and
                    ' leaves that tail unread.
                    Dim ShortBUFFER As Double = ((inFile.Length - inFile.Position) / PackSize) - 0.5
                    PacksPerRead = Math.Round(ShortBUFFER, MidpointRounding.AwayFromZero)
                    bufferlen = PackSize * PacksPerRead
                    buffer = reader.ReadBytes(bufferlen)
                Else
                    PacksPerRead = 2500
                    bufferlen = PackSize * PacksPerRead
                    buffer = reader.ReadBytes(bufferlen)
                End If
                For i As Integer = 0 To PacksPerRead - 1

                    TotalPacks = TotalPacks + 1
                    Dim bytes As Byte() = New Byte(3) {}
                    bytes(0) = buffer(14 + i * PackSize)
                    bytes(1) = buffer(15 + i * PackSize)
                    bytes(2) = buffer(16 + i * PackSize)
                    bytes(3) = buffer(17 + i * PackSize)
                    If BitConverter.IsLittleEndian Then
                        Array.Reverse(bytes)
                    End If
                    Dim headercode As Integer = BitConverter.ToInt32(bytes, 0)
                    ' Packs under any other start code, video included, are skipped.
                    If headercode = Langs(selection).AudioFormat Then
                        Dim streamID As Integer = buffer(If(headercode = AUDIOCODEAC3, 23 + buffer(22 + i * PackSize), 28) + i * PackSize)
                        ' AC3 starts after the track id, its frame count and its 2-byte offset.
                        If headercode = AUDIOCODEAC3 Then packHeaderSize = 27 + buffer(22 + i * PackSize)
                        ' Packs whose id byte is 30 are copied too, and afterwards the skip is 32.
                        ' AC3 packs recompute it from their own header, but MPEG packs keep 32 for
                        ' the rest of the file.
                        If streamID = Langs(selection).TrackNumber Or streamID = 30 Then

                            ' Each pack gives everything after its header up to the 2048-byte
                            ' boundary. An AC3 pack with header length 5 skips 27 + 5 = 32 bytes
                            ' and writes 2016.
                            TotalBytesWritten = TotalBytesWritten + (PackSize - packHeaderSize)
                            writer2.Write(buffer, i * PackSize + packHeaderSize, PackSize - packHeaderSize)
                            If streamID = 30 Then
                                packHeaderSize = 32
                            End If
                        End If
                    End If
                Next
            Loop
            reader.Close()
            inFile.Close()
            writer2.Close()
            outFile.Close()
            Return tempFile
        Catch ex As Exception
            reader.Close()
            inFile.Close()
            writer2.Close()
            outFile.Close()
            ' No track path: scanInfo then recognises nothing.
            Return ""
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns extractionTrack's temp path, or an empty string when extraction failed.
    ''' </summary>
    Public Function scanRaw(ByVal input As String) As String
        Dim response As Boolean = False
        Dim choice As Integer = 0
        'makes sure more than one audio track exists'
        If Langs.GetLength(0) - 1 > 1 Then
            selectTracks.ComboBox1.Items.Clear()
            ' The empty slot has format 0 and adds no item, so item f shows Langs(f) and is
            ' labelled with that index.
            For f As Integer = 0 To Langs.GetLength(0) - 1
                If Langs(f).AudioFormat = AUDIOCODEAC3 Then
                    selectTracks.ComboBox1.Items.Add("AC3 - Track " + f.ToString)
                ElseIf Langs(f).AudioFormat = AUDIOCODEMPEG Then
                    selectTracks.ComboBox1.Items.Add("MP2 - Track " + f.ToString)
                End If
            Next
            selectTracks.ComboBox1.SelectedIndex = 0
            selectTracks.ShowDialog()
            ' Read after the modal dialog returns, and used as an index into Langs.
            choice = _SelectTRACK

        Else
            ' With no track recorded, index 0 is the empty slot, so the temp file gets no
            ' extension.
            choice = 0
        End If
        Dim trackLoc As String = extractionTrack(input, choice)
        Return trackLoc
    End Function
End Class
