Imports MKVDemuxerLib
''' <summary>
''' Wraps the MKVDemuxerLib demuxer: picks one audio track, maps its codec id to an analyzer, then
''' walks every sample of that track and hands frame data to the analyzer.
''' </summary>
Public Class MKVDemuxer
    Public HASVideo As Boolean
    Public HASAudio As Boolean
    Public mOutFormat As String = "" 'will be set later
    Public mTotalAudioSamples As Long = 0
    Public audioFormat As Object 'This format contains ONLY 1 format - So if a frame is needed from a MP3 - set this to a new MP3 and ethen parse a complete frame of data.
    Public xStart As Long = -29 '//time in ms - from begining of track (default) - can be + or -
    Public xEnd As Long = -9999 '//faster to use samples
    Public xStartSample As Long = 0
    Public xEndSample As Long = -1
    Private CurrentStream As Integer '//because the summary of this does not remove them - need to know how many to take off
    Private scanRawboolean As Boolean = False
    Private videoTitle As String
    Private audioTitle As String
    Private inStreamDecodeHeader As Boolean = False
    Public FORMATENTRY As String = "MKV"

#Region "RIP - Information Strict 25664454"
'This part of the demuxer is used for ripping files - to gather information about bandwidth and channels.
    '--------*****************************************************
    'Ean_Audio_Profile
    'LC
    'LC_PS
    'LC_SBR
    'Main
    'SSR
    'LTP
    '-------------****************************************************************
    'ac3 is 1536 bytes per frame
    'AAC varies with speed
    'mp3 varies - (number of channels * 1152) / 8 = Audio Frame Size
    'Other raw formats?
#End Region
    '*****************************************************************************************
    '*****************************************************************************************
    Private WithEvents myMKV As demuxer

    'Ripping Information
    Private _bitReporter As Long = 0
    Private mFirstFrame As Boolean
    Private memoryHeader(12) As Byte '
    Private counter As Long = 0
    ''' <summary>
    ''' When a 12-byte header straddles two samples, HeaderTransFrame keeps the bytes from the end
    ''' of the first sample and HeaderLeft counts how many must still come from the start of the
    ''' next.
    ''' </summary>
    Private HeaderInProgress As Boolean = False
    Private HeaderLeft As Integer = 0
    Private HeaderTransFrame(12) As Byte

    Private Structure Lang
        Dim AudioFormat As Integer '//Hold the number of the object in the Langs array that that lang relates to.
        Dim TrackNumber As Integer
    End Structure
    Private Langs() As Lang

    ''' <summary>
    ''' myMKV is only created here, so this must run before scanRaw.
    ''' </summary>
    Public Function isMKVFormat(ByVal input As String) As Boolean
        myMKV = New demuxer
        Dim success As Integer
        myMKV.isMKV(input, success)
        Dim count As Integer
        If success = 1 Then
            myMKV.readInfo(input)
            myMKV.getTrackCount(count)
            If count > 0 Then
                HASAudio = True
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function
    '*****************************************************************
    Public Function scanRaw(ByVal input As String) As String
        Dim Format, audioCodec, audioLanguage As String
        Dim Chan, samplingRate, tn As Integer

        Dim codecDescription As String
        Dim trackCount As Integer
        myMKV.getTrackCount(trackCount)
        ' Entries are added in track index order, so the chosen list index is the track index.
        If trackCount > 1 Then
            selectTracks.ComboBox1.Items.Clear()
            For z As Integer = 0 To trackCount - 1
                myMKV.setSelectedTrack(z)
                myMKV.getInfoTrack(Chan, samplingRate, tn, audioCodec, audioLanguage)
                If audioLanguage = "" Then
                    selectTracks.ComboBox1.Items.Add(audioCodec + " (" + samplingRate.ToString + ", " + Chan.ToString + " Channels)")
                Else
                    selectTracks.ComboBox1.Items.Add(audioLanguage)
                End If
            Next
            selectTracks.ComboBox1.SelectedIndex = 0
            selectTracks.ShowDialog()
            myMKV.setSelectedTrack(_SelectTRACK)
        Else
            myMKV.setSelectedTrack(0)
            myMKV.getInfoTrack(Chan, samplingRate, tn, audioCodec, audioLanguage)
            _SelectTRACK = 0
        End If

        ' Reselect and requery, because after the listing loop Chan, tn and audioCodec describe
        ' the last track rather than the chosen one.
        myMKV.setSelectedTrack(functions._SelectTRACK)
        myMKV.getInfoTrack(Chan, samplingRate, tn, audioCodec, audioLanguage)
        myMKV.readSamplesFromTrack(tn)
        Format = ""
        ' Exact codec ids are tested before prefix matches; MPEG layer 2 also goes to the mp3
        ' analyzer. An unmatched id leaves Format empty, so no sample is analyzed.
        If audioCodec = "A_AC3" Then
            audioFormat = New Ac3Analyzer
            Format = "AC3"
        ElseIf audioCodec = "A_MP3" Then
            audioFormat = New mp3
            Format = "MP3"
        ElseIf audioCodec = "A_MPEG/L3" Then
            audioFormat = New mp3
            Format = "MP3"
        ElseIf audioCodec = "A_MPEG/L2" Then
            audioFormat = New mp3
            Format = "MP3"
        ElseIf Left$(audioCodec, 5) = "A_AAC" Then
            audioFormat = New AacAnalyzer
            Format = "AAC"
        ElseIf Left$(audioCodec, 5) = "A_AC3" Then
            audioFormat = New Ac3Analyzer
            Format = "AC3"
        ElseIf Left$(audioCodec, 3) = "AC3" Then
            audioFormat = New Ac3Analyzer
            Format = "AC3"
        ElseIf Left$(audioCodec, 3) = "MP3" Then
            audioFormat = New mp3
            Format = "MP3"
        ElseIf Left$(audioCodec, 10) = "MPEG-4 AAC" Then
            audioFormat = New AacAnalyzer
            Format = "AAC"
        ElseIf Left$(audioCodec, 10) = "MPEG-2 AAC" Then
            audioFormat = New AacAnalyzer
            Format = "AAC"
        End If

        mOutFormat = Format
        '******************************************************************
        If audioFormat Is Nothing = False Then
            Dim sampleDuration, sampleCount, sampleSize, sampleDelta, dataSize As Long
            Dim from As Long = 0

            myMKV.getDuration(sampleDuration)
            audioFormat.mDuration = sampleDuration
            audioFormat.mBitRate = 0
            audioFormat.mProfile = ""
            myMKV.getSampleCount(sampleCount)
            audioFormat.setTotalFrames(sampleCount)

            Dim stream As System.IO.FileStream
            Dim reader As IO.BinaryReader
            stream = New IO.FileStream(input, IO.FileMode.Open, IO.FileAccess.Read)
            reader = New IO.BinaryReader(stream)

            mFirstFrame = True


            For i As Integer = 0 To sampleCount - 1
                myMKV.getSampleInfo(i, sampleSize, sampleDelta, dataSize, from)
                ' Skips samples whose offset or length falls outside the file; the
                ' Integer.MaxValue bound is needed because ReadBytes takes an Int32 count.
                If from < 0 OrElse dataSize < 0 OrElse dataSize > Integer.MaxValue OrElse from > stream.Length OrElse dataSize > stream.Length - from Then
                    Continue For
                End If
                Dim frame() As Byte
                stream.Seek(from, IO.SeekOrigin.Begin)
                frame = reader.ReadBytes(dataSize)
                ' ReadBytes can return fewer bytes at end of file, so the later bounds use the
                ' real length.
                dataSize = frame.Length

                'For Audio frames (this method only parses one frame at a time) - Video frames are skipped.

                If Format = "MP3" Then
                    'round robin

                    Dim lag As Long = 0
                    Dim ValFrameLength As Long = 0
                    Dim ValFrameCount As Integer = 0
                    Dim ValTotalProcess As Long = 0
                    Dim gatheredFrame(12) As Byte

                    ' Runs once per scan: finds the first offset where five headers in a row
                    ' parse, each reached by adding the previous frame length. With 417-byte
                    ' frames from offset 0 it checks 0, 417, 834, 1251 and 1668. A failed parse
                    ' moves the candidate on by one byte.
                    If mFirstFrame Then
                        'need to find out how many frames per header
                        mFirstFrame = False
                        Dim ValProcessCount As Long = 0
                        Dim ValFirstHeaderFound As Boolean = False
                        Dim ValFrameLengths As Long = 0
                        Dim ValGatheredFrame(12) As Byte
                        'perform tests to count up from the current byte to get 5 frames - if test fails - keep going

                        While ValFirstHeaderFound = False 'loop until found or not found
                            If ValProcessCount > 100000 Then
                                'get used to warnings!
                                Exit While
                            End If
                            ValProcessCount = ValTotalProcess
                            ValFrameLengths = 0
                            Dim counting As Integer = 0
                            Do
                                ' All five headers must fit inside this sample; otherwise the
                                ' search stops at the current candidate.
                                If (ValTotalProcess + ValFrameLengths + 12) > dataSize Then
                                    GoTo SkipProcess
                                End If
                                Array.Copy(frame, ValTotalProcess + ValFrameLengths, ValGatheredFrame, 0, 12)
                                Dim newMp3 As New mp3
                                Dim sampleFrameLength As Long = 0
                                Dim sampleHeaderSize As Long = 0
                                Dim valHeader As Boolean = newMp3.getFrameLen(ValGatheredFrame, sampleFrameLength, sampleHeaderSize)
                                ValFrameLengths += sampleFrameLength
                                If valHeader = False Then
                                    ValTotalProcess += 1
                                    GoTo loc01
                                End If
                                'get next length
                                counting += 1
                            Loop Until counting > 4
                            ValFirstHeaderFound = True
loc01:
                        End While
SkipProcess:

                        _bitReporter = ValProcessCount
                    End If

                    If _bitReporter > dataSize Then
                        _bitReporter = 0
                    End If


                    'For Audio frames (this method only parses one frame to the other) - Video frames are skipped.
                    Do While (lag + _bitReporter) < dataSize
                        'NOTE: The value is how far into the file, NOT how many bytes to be read!
                        'This allows file positions to be found quickly!
                        '//Deal with Audio
                        '//Check if header has been split in to two

                        counter += 1
                        functions.ValFramesScanned = counter
                        ' Completes a header split at the end of the previous sample. With 5 bytes
                        ' saved, HeaderLeft is 7 and bytes 0 to 6 of this sample fill positions 5
                        ' to 11.
                        If HeaderInProgress Then
                            HeaderInProgress = False
                            If HeaderLeft > dataSize Then
                                _bitReporter = 0
                                Continue For
                            End If
                            Array.Copy(frame, 0, HeaderTransFrame, 12 - HeaderLeft, HeaderLeft)
                            audioFormat.getFrameLen(HeaderTransFrame, ValFrameLength, ValFrameCount)

                            ' The next header lies ValFrameLength minus the bytes already taken
                            ' from the previous sample.
                            _bitReporter = ValFrameLength - (12 - HeaderLeft)

                            If _bitReporter >= 0 AndAlso (lag + _bitReporter + 12) <= dataSize Then

                                Array.Copy(frame, lag + _bitReporter, gatheredFrame, 0, 12)
                            Else
                                _bitReporter = 0
                            End If
                        Else
                            If (lag + _bitReporter + 12) > dataSize Then
                                HeaderInProgress = True
                                HeaderLeft = 12 - ((dataSize) - (lag + _bitReporter))
                                Array.Copy(frame, lag + _bitReporter, HeaderTransFrame, 0, (dataSize) - (lag + _bitReporter))
                                'reporter should be 0 for next sample
                                _bitReporter = 0
                                GoTo jump
                            End If

                            Array.Copy(frame, lag + _bitReporter, gatheredFrame, 0, 12)
                            If gatheredFrame(0) = 255 Then
                                'correct
                            Else
                                ' FindLag returns 0 when nothing matches, the only meaning 0
                                ' can have here, since the search starts on a byte that is not
                                ' 255. The rest of the sample is then skipped, as when the next
                                ' header lies too close to its end.
                                lag = FindLag(frame, dataSize, lag + _bitReporter) - _bitReporter
                                If (lag + _bitReporter) = 0 OrElse (lag + _bitReporter + 12) > dataSize Then
                                    Continue For
                                Else
                                    Array.Copy(frame, lag + _bitReporter, gatheredFrame, 0, 12)
                                End If
                            End If
                        End If

                        If (lag + _bitReporter + 1) >= dataSize Then
                            _bitReporter = 0
                            Continue For
                        End If
                        If (frame(lag + _bitReporter + 1) = 250 Or frame(lag + _bitReporter + 1) = 251 Or frame(lag + _bitReporter + 1) = 253 Or frame(lag + _bitReporter + 1) = 242 Or frame(lag + _bitReporter + 1) = 243 Or frame(lag + _bitReporter + 1) = 245) Then
                            'Yes - Number at start - most likely to be a number
                        Else
                            'means we are at bad place in file
                            _bitReporter = 0
                            ' Continue For skips AnalyzeFrame for the whole sample, unlike GoTo
                            ' jump.
                            Continue For
                        End If

                        audioFormat.getFrameLen(gatheredFrame, ValFrameLength, ValFrameCount)

                        ' A zero length would never advance lag, so the walk stops.
                        If ValFrameLength = 0 Then
                            _bitReporter = 0
                            GoTo jump
                        Else
                            lag += ValFrameLength
                        End If

                        If (lag + _bitReporter) < dataSize Then

                        Else
                            ' Carries the overshoot into the next sample: with a 1000-byte sample
                            ' and the next header at 1100, the next sample starts at offset 100.
                            _bitReporter = (lag + _bitReporter) - dataSize
                            GoTo jump
                        End If

                    Loop

jump:

                    ' Called once per sample with the last header gathered, the sample length and
                    ' its file offset.
                    audioFormat.AnalyzeFrame(gatheredFrame, dataSize, from)

                ElseIf Format = "AAC" Then
                    audioFormat.AnalyzeFrame(frame, dataSize, from)
                ElseIf Format = "AC3" Then
                    audioFormat.getFrameSize(frame)
                    audioFormat.AnalyzeFrame(frame, dataSize, from)
                End If
            Next
            reader.Close()
            stream.Close()
            ' The Boolean becomes the string "True" for this String function.
            Return True

        End If
        Return codecDescription
    End Function

    ''' <summary>
    ''' Returns the first index from start where a 255 byte is followed by one of the six
    ''' second-byte values also accepted in scanRaw. The upper bound keeps index o + 1 inside both
    ''' the array and paddedLength. A result of 0 also means no match.
    ''' </summary>
    Private Function FindLag(ByRef xbdata() As Byte, ByVal paddedLength As Long, ByVal start As Long) As Long
        Dim index As Long = 0
        For o As Integer = start To Math.Min(paddedLength, xbdata.Length) - 2
            If (xbdata(0 + o) = 255 AndAlso (xbdata(1 + o) = 250 Or xbdata(1 + o) = 251 Or xbdata(1 + o) = 253 Or xbdata(1 + o) = 242 Or xbdata(1 + o) = 243 Or xbdata(1 + o) = 245)) Then
                index = o
                Exit For
            End If
        Next
        Return index
    End Function

End Class
