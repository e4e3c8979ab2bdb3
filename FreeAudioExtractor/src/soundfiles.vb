' Reads one audio source, draws its gain curve, plays a selected range and exports that range,
' optionally re-encoding it. scanInfo must run first: it chooses a demuxer object and copies its
' stream facts into the public fields, and every later call reads the demuxer's per-frame tables
' for byte offset, length, timestamp in milliseconds and gain. xStartSample and xEndSample are
' frame indices into those tables, and they are shared by drawing, playback and export. Playback
' runs on its own thread and streams the selection through BASS in windows of at most
' SECONDBUFFERING seconds. Export runs doExtract on another thread, which copies frames, calls
' convertNow to encode and then writes ID3v1 tags.
Imports Un4seen.Bass
Imports Un4seen.Bass.AddOn.Aac
Imports Un4seen.Bass.AddOn.Ac3
Imports Un4seen.Bass.AddOn.Wma
Imports System.Threading
Imports System.Runtime.InteropServices
Imports avLib
Imports WMVDemuxLib
Imports xListView
Public Class soundfiles
    Public FileName As String
    Public numFrames As Long
    Public SamplesPerFrame As Long
    Public FrameGains As Long
    Public FileSizeBytes As Long
    Public AvgBitrateKbps As Long
    Public SampleRate As Long
    Public Channels As Long
    Public Filetype As String
    Public BitrateSum As Long
    Public BitRate As Long
    Public MpgVersion As Long
    Public MinGain As Integer
    Public MaxGain As Integer
    Public TotalStreamSize As Long
    Public Duration As Long
    ''' <summary>
    ''' First selected frame, used as an index into the demuxer's frame tables; 0 is the start of
    ''' the stream.
    ''' </summary>
    Public xStartSample As Long
    ''' <summary>
    ''' Last selected frame; 0 or below means the selection runs to the end. Both doExtract and the
    ''' playback checks test for xEndSample &gt; 0.
    ''' </summary>
    Public xEndSample As Long
    Public xStartTime As String
    Public xEndTime As String
    ''' <summary>
    ''' Export progress, read by myMain.updateProgress on a 0–100 scale. When a conversion follows
    ''' the copy, the copy fills 0–50 and the converter events fill the rest.
    ''' </summary>
    Public ConverterMaxValue As Long
    Public ConverterCurValue As Long
    Private oldCurrentValue As Long
    ''' <summary>
    ''' Set by doExtract and cleared by setCancel or when the export ends. The frame copy loop and
    ''' convertNow poll it to stop early.
    ''' </summary>
    Public mCONVERTING As Boolean
    Public mPlaying As Boolean
    ''' <summary>
    ''' Late-bound demuxer chosen by scanInfo. Its members (FORMATENTRY, mOutFormat, audioFormat and
    ''' its frame tables) are resolved at run time.
    ''' </summary>
    Public myDemuxer As Object
    Private _workerThread As Thread
    Private _playThread As Thread
    Private _converterThread As Thread
    ''' <summary>
    ''' Pins buffer while BASS reads it from memory. It is freed after each window, in DoPlay's
    ''' Finally block and in release.
    ''' </summary>
    Private _hGCFile As GCHandle
    Private _myStreamCreateUser As BASS_FILEPROCS
    Private _mStartPlayTime As Double
    Private _mEndPlayTime As Double
    ''' <summary>
    ''' Holds the current playback window of encoded frames, filled by LoadBuffer.
    ''' </summary>
    Dim buffer() As Byte
    Dim _fs As IO.FileStream
    Dim iTerator As Long
    ''' <summary>
    ''' Number of bytes of buffer actually filled, passed to BASS as the stream length.
    ''' </summary>
    Dim lengthloaded As Long
    ''' <summary>
    ''' BASS channel handle for the current window, or 0 when none is open.
    ''' </summary>
    Dim Stream As Integer
    Private Delegate Sub ShowButtonPlay(ByVal ActivePlaying As Integer)
    Private Delegate Sub ShowVisuThread(ByVal str As Long)
    Private _ShowVisuThread As ShowVisuThread
    Private _ShowButtonPlay As ShowButtonPlay
    Private WithEvents mOut As drawGain
    ''' <summary>
    ''' Set when PLayMusicParameter chooses the window end itself, so DoPlay loads the next window
    ''' when this one ends. It is cleared once the selection end is reached.
    ''' </summary>
    Dim PlayAllFileAsked As Boolean
    ''' <summary>
    ''' Start time of the current window in seconds. BASS counts from the start of the in-memory
    ''' window, so this is added to get the position in the whole file.
    ''' </summary>
    Dim alreadyPlayed As Double
    ''' <summary>
    ''' Set by the stop methods so DoPlay does not chain another window after the channel stops.
    ''' </summary>
    Public _mStopped As Boolean
    ''' <summary>
    ''' Playback position in seconds within the whole file. It is used by the marker setters and as
    ''' the start of the next window.
    ''' </summary>
    Public mCurrentPosPlayer As Double
    ''' <summary>
    ''' This is the length in seconds of each in-memory playback window.
    ''' </summary>
    Private Const SECONDBUFFERING As Integer = 60
    ''' <summary>
    ''' Guards mOut_clickOn against reentry and is reset on every exit of that handler and of
    ''' DoPlay.
    ''' </summary>
    Dim MOVINGPLAYCURSOR As Boolean
    ''' <summary>
    ''' First frame of the current playback window. stopPlay moves it forward to the frame reached.
    ''' </summary>
    Dim mStartSample As Long
    ''' <summary>
    ''' Last frame of the current playback window, set by LoadBuffer. It becomes the next window's
    ''' first frame.
    ''' </summary>
    Dim mEndSample As Long
    ''' <summary>
    ''' Drawing width in pixels, changed by the zoom methods and passed to drawNow.
    ''' </summary>
    Dim mWidth As Long
    ''' <summary>
    ''' True while LoadBuffer runs; the DoPlay loop skips display updates meanwhile.
    ''' </summary>
    Dim CURRENTBUFFERING As Boolean
    ''' <summary>
    ''' Output mode chosen in convert: 0 keeps the demuxed format, 1 gives MP3, 2 WAV, 3 OGG, 4 FLAC
    ''' and 5 WMA, as convertNow's extensions show.
    ''' </summary>
    Dim mModeOut As Integer
    Private WithEvents myConverter As avLib.converter
    ''' <summary>
    ''' Progress offset for the converter events: 0 before the frame copy finishes and 50 after it.
    ''' </summary>
    Dim baseStat As Integer
    Private WithEvents myWMVconvert As WMVDemuxLib.Demuxer
    ''' <summary>
    ''' Set by a click on the waveform. DoPlay leaves its polling loop, recomputes the window from
    ''' _calcTimeDeb and restarts at StartRe.
    ''' </summary>
    Dim mASKSTOPReload As Boolean
    ''' <summary>
    ''' Start time in seconds of the frame clicked last, used when DoPlay reloads.
    ''' </summary>
    Dim _calcTimeDeb As Double
    ''' <summary>
    ''' Asks the DoPlay loop to redraw the start and end markers once after the selection changed.
    ''' </summary>
    Dim ASKRetraceLimits As Boolean
    Public m_album As String
    Public m_artist As String
    Public m_comment As String
    Public m_genre As String
    Public m_title As String
    Public m_track As String
    Public m_year As String
    ''' <summary>
    ''' Path of the file that gets the ID3v1 tag: the frame copy, or the final output of convertNow.
    ''' </summary>
    Public taggableFileName As String
    ''' <summary>
    ''' Stops retrieveTag from reading the tags through bassTagRet more than once per file.
    ''' </summary>
    Public TagGetDone As Boolean
    ''' <summary>
    ''' Cancels an export: the copy loop and convertNow see the cleared flag, and a converter that
    ''' is running is told to cancel.
    ''' </summary>
    Public Sub setCancel()
        If mCONVERTING Then
            mCONVERTING = False
        End If
        If Not myConverter Is Nothing Then
            myConverter.cancel()
        End If
    End Sub
    ''' <summary>
    ''' Export path, run on the converter thread: pick an output name, copy the selected frames (or
    ''' export WMV through the demuxer library), then encode in convertNow when needed and tag MP3
    ''' or WAV results. The user interface is disabled for the whole run and enabled again at the
    ''' end.
    ''' </summary>
    Private Sub doExtract()
        Dim byteout() As Byte
        Dim written As Boolean = True
        Dim outFileName As String
        Dim needconvert As Boolean
        baseStat = 0
        mCONVERTING = True
        myMain.disableDuringConversion(False)
        ConverterMaxValue = 100
        ConverterCurValue = 0
        myMain.updateProgress()
        Dim myTag As id3v1
        ' A selection that covers the whole source (starting at frame 0 and ending at 0 or within
        ' the last 10 frames) of an MP3, WAV, AAC, WMV or AC3 container skips the copy. The source
        ' itself goes to convertNow, and written = False keeps it from being deleted.
        If myDemuxer.FORMATENTRY = "MP3" And xStartSample = 0 And (xEndSample <= 0 Or xEndSample > myDemuxer.mTotalAudioSamples - 10) Then
            'let's convert only if needed
            written = False
            needconvert = True
            outFileName = FileName
        ElseIf myDemuxer.FORMATENTRY = "WAV" And xStartSample = 0 And (xEndSample <= 0 Or xEndSample > myDemuxer.mTotalAudioSamples - 10) Then
            written = False
            needconvert = True
            outFileName = FileName
        ElseIf myDemuxer.FORMATENTRY = "AAC" And xStartSample = 0 And (xEndSample <= 0 Or xEndSample > myDemuxer.mTotalAudioSamples - 10) Then
            written = False
            needconvert = True
            outFileName = FileName
        ElseIf myDemuxer.FORMATENTRY = "WMV" And xStartSample = 0 And (xEndSample <= 0 Or xEndSample > myDemuxer.mTotalAudioSamples - 10) Then
            written = False
            needconvert = True
            outFileName = FileName
        ElseIf myDemuxer.FORMATENTRY = "AC3" And xStartSample = 0 And (xEndSample <= 0 Or xEndSample > myDemuxer.mTotalAudioSamples - 10) Then
            written = False
            needconvert = True
            outFileName = FileName
        Else
            ' Any mode from 1 to 5 needs a conversion after the copy. In mode 0 the copied frames
            ' are the final file.
            If mModeOut = 2 Then
                needconvert = True
            End If
            If mModeOut = 4 Then
                needconvert = True
            End If
            If mModeOut = 1 Then
                needconvert = True
            End If
            If mModeOut = 3 Then
                needconvert = True
            End If
            If mModeOut = 5 Then
                needconvert = True
            End If
            ' Mode 0 writes straight into the output folder under a free name: if song.mp3 exists,
            ' the loop tries song(1).mp3, then song(2).mp3, and so on.
            If mModeOut = 0 Then
                outFileName = GetCorrectOutputPath(FileName) & IO.Path.GetFileNameWithoutExtension(FileName) & "." & myDemuxer.mOutFormat.tolower
                Dim cpt As Integer = 1
                While IO.File.Exists(outFileName)
                    outFileName = GetCorrectOutputPath(FileName) & IO.Path.GetFileNameWithoutExtension(FileName) & "(" & cpt.ToString & ")" & "." & myDemuxer.mOutFormat.tolower
                    cpt += 1
                End While
            Else
                ' Other modes copy into a temporary file with a GUID name, which convertNow
                ' deletes after encoding because written is still True.
                outFileName = getTempPathGeek() & System.Guid.NewGuid().ToString & "." & myDemuxer.mOutFormat.tolower
            End If
            taggableFileName = outFileName
            Dim DemuxStartSample As Long
            Dim aacHeader() As Byte
            Dim aacLen As Integer
            iTerator = mStartSample
            ' Byte offset in the source of the first selected frame.
            DemuxStartSample = myDemuxer.audioFormat.mFrameOffsets(xStartSample)
            ' An open-ended selection is fixed to the last frame here, and this changes the shared
            ' xEndSample field.
            If xEndSample <= 0 Then
                xEndSample = myDemuxer.audioFormat.mTotalAudioSamples - 1
            End If
            ' WMV containers are exported by the WMV demuxer library. It reports progress through
            ' doneEx while baseStat is still 0.
            If myDemuxer.FORMATENTRY = "WMV" Then
                myWMVconvert = New WMVDemuxLib.Demuxer
                myWMVconvert.exportWMV(FileName, outFileName, xStartSample, xEndSample)
            Else
                ' The source is opened read-only. _fs is the same field LoadBuffer uses, so an
                ' export and playback running at once share it.
                _fs = IO.File.OpenRead(FileName)
                _fs.Seek(DemuxStartSample, IO.SeekOrigin.Begin)
                Dim myStream As IO.FileStream = Nothing
                Dim myWrite As IO.BinaryWriter = Nothing
                myStream = New IO.FileStream(outFileName, IO.FileMode.Create)
                myWrite = New IO.BinaryWriter(myStream)
                ' ReDim takes an upper bound, so the buffer gets one byte more than the first
                ' frame. It grows below when a frame as long as the buffer appears, as an AAC
                ' source reads one byte more than the frame.
                ReDim byteout(myDemuxer.audioFormat.mFrameLens(0))
                ConverterMaxValue = 100
                oldCurrentValue = 0
                ConverterCurValue = 0
                ' The WAV data length must be known before the header, so the frame lengths of the
                ' selection are summed first. For example, 10 frames of 4608 bytes give 46080.
                If myDemuxer.mOutFormat = "WAV" Then
                    Dim lenheader As Long = 0
                    For j As Integer = xStartSample To xEndSample
                        lenheader += myDemuxer.audioFormat.mFrameLens(j)
                    Next
                    Dim wavHeader() As Byte
                    ReDim wavHeader(44)
                    setHeaderWav(wavHeader, lenheader)
                    myWrite.Write(wavHeader, 0, 44)
                End If
                Dim i As Integer
                ' Frames are copied one at a time from xStartSample to xEndSample inclusive, and a
                ' cancel takes effect at the next frame.
                For i = xStartSample To xEndSample
                    If xStartSample > xEndSample Then Exit For
                    If Not mCONVERTING Then Exit For
                    ' Each raw AAC frame is preceded by a 7-byte header taken from index 1 of what
                    ' getAACHeader returns. For non-AAC containers, the length given to the header
                    ' is one less, which matches bytesToWrite below.
                    If myDemuxer.mOutFormat = "AAC" Then
                        If myDemuxer.FORMATENTRY = "AAC" Then
                            aacLen = myDemuxer.audioFormat.mFrameLens(i)
                        Else
                            aacLen = myDemuxer.audioFormat.mFrameLens(i) - 1
                        End If
                        aacHeader = myDemuxer.audioFormat.getAACHeader(aacLen)
                        myWrite.Write(aacHeader, 1, 7)
                    End If
                    ' When a frame is as long as the buffer or longer, the buffer is reallocated
                    ' to fit the read below.
                    If myDemuxer.audioFormat.mFrameLens(i) >= byteout.GetLength(0) Then
                        If myDemuxer.FORMATENTRY = "AAC" Then
                            aacLen = myDemuxer.audioFormat.mFrameLens(i) + 1
                        Else
                            aacLen = myDemuxer.audioFormat.mFrameLens(i)
                        End If
                        ReDim byteout(aacLen)
                    End If
                    ' Each frame is read from its own offset, so the frames need not be adjacent
                    ' in the source.
                    _fs.Seek(myDemuxer.audioFormat.mFrameOffsets(i), IO.SeekOrigin.Begin)
                    Dim dataread As Integer
                    If myDemuxer.FORMATENTRY = "AAC" Then
                        aacLen = myDemuxer.audioFormat.mFrameLens(i) + 1
                    Else
                        aacLen = myDemuxer.audioFormat.mFrameLens(i)
                    End If
                    ' For an AAC source one extra byte is read beyond the frame length. Only
                    ' bytesToWrite bytes reach the output.
                    dataread = _fs.Read(byteout, 0, aacLen)
                    ' bytesToWrite is the number of frame bytes that reach the output. For AAC
                    ' output from a non-AAC container it is one byte shorter, and it is clamped so it
                    ' is never negative.
                    Dim bytesToWrite As Long = myDemuxer.audioFormat.mFrameLens(i)
                    If myDemuxer.mOutFormat = "AAC" And myDemuxer.FORMATENTRY <> "AAC" Then
                        bytesToWrite -= 1
                    End If
                    If bytesToWrite < 0 Then bytesToWrite = 0
                    myWrite.Write(byteout, 0, bytesToWrite)
                    Dim donePercent As Double = i - xStartSample
                    ' A selection of one frame is done once that frame is copied.
                    donePercent = If(xEndSample > xStartSample, donePercent / (xEndSample - xStartSample), 1)
                    donePercent *= 100
                    ' Example: a selection from frame 0 to 200 at frame 100 gives 50%, which
                    ' becomes 25 when a conversion still follows.
                    ConverterCurValue = Math.Round(donePercent)
                    If needconvert Then
                        ConverterCurValue /= 2
                    End If
                    ' The form is updated only when the rounded percentage changes, not once per
                    ' frame.
                    If ConverterCurValue <> oldCurrentValue Then
                        oldCurrentValue = ConverterCurValue
                        myMain.updateProgress()
                    End If
                Next
                _fs.Close()
                myWrite.Close()
                myStream.Close()
                ' From here on, the converter events scale their 0–100 into the range 50–100.
                baseStat = 50
            End If
        End If
        'to write
        retrieveTag()
        ' retrieveTag has just filled the tag fields that convertNow passes to the WMA and OGG
        ' encoders. A cancel clears mCONVERTING, so no conversion runs and the temporary copy is
        ' deleted.
        If needconvert And mCONVERTING Then
            ' written doubles as convertNow's delOrigin flag: the temporary copy is deleted after
            ' encoding, and the untouched source is not.
            convertNow(outFileName, ConverterCurValue, written)
        ElseIf needconvert And written Then
            IO.File.Delete(outFileName)
        End If
        ' Only MP3 and WAV results get an ID3v1 tag: modes 1 and 2, or mode 0 when the demuxed
        ' format is MP3 or WAV.
        If (mModeOut = 2 Or mModeOut = 1 Or (myDemuxer.mOutFormat = "MP3" And mModeOut = 0) Or (myDemuxer.mOutFormat = "WAV" And mModeOut = 0)) And IO.File.Exists(taggableFileName) Then
            myTag = New id3v1(taggableFileName)
            myTag(id3v1.FrameTypes.Album) = m_album
            myTag(id3v1.FrameTypes.Artist) = m_artist
            myTag(id3v1.FrameTypes.Comment) = m_comment
            myTag(id3v1.FrameTypes.Title) = m_title
            myTag(id3v1.FrameTypes.Track) = m_track
            ' A genre of up to 3 digits is taken as an ID3v1 genre number. A name is matched
            ' against the genre list by position, and if nothing matches the genre is left unset.
            If Len(m_genre) <= 3 And Not m_genre Like "*[!0-9]*" Then
                ' Val turns the digit string into its number, for example "17" into 17.
                myTag(id3v1.FrameTypes.Genre) = Val(m_genre)
            Else
                ' The genre's position in the form's genre list is used as its number.
                For genreIdx As Integer = 0 To tagfrm.genreText.Items.Count - 1
                    If m_genre = tagfrm.genreText.Items.Item(genreIdx) Then
                        myTag(id3v1.FrameTypes.Genre) = genreIdx.ToString()
                        Exit For
                    End If
                Next
            End If
            myTag(id3v1.FrameTypes.Year) = m_year
            myTag.Update()
        End If
        ' The export is over: the flag is cleared so a later setCancel does nothing, and the
        ' controls are enabled again.
        mCONVERTING = False
        myMain.disableDuringConversion(True)
    End Sub
    ''' <summary>
    ''' Fills the m_ tag fields for doExtract and convertNow. The bassTagRet reader runs once per
    ''' file.
    ''' </summary>
    Public Sub retrieveTag()
        If Not TagGetDone Then
            Dim taginstance As New bassTagRet
            taginstance.getTag(myDemuxer, FileName, m_album, m_artist, m_comment, m_genre, m_title, m_track, m_year)
            TagGetDone = True
        End If
        ' An empty track number causes the source's own ID3v1 tag to be read. When that tag
        ' exists, it replaces every field, not just the track.
        If m_track = "" Then
            Dim myTag As New id3v1(FileName)
            If myTag.TagExists Then
                m_album = myTag(id3v1.FrameTypes.Album)
                m_artist = myTag(id3v1.FrameTypes.Artist)
                m_comment = myTag(id3v1.FrameTypes.Comment)
                m_title = myTag(id3v1.FrameTypes.Title)
                m_track = myTag(id3v1.FrameTypes.Track)
                m_genre = myTag(id3v1.FrameTypes.Genre)
                m_year = myTag(id3v1.FrameTypes.Year)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Encodes inFile into the output folder according to mModeOut. The converter runs on this
    ''' thread and reports progress through its done event. Afterwards inFile is deleted when
    ''' delOrigin is True.
    ''' </summary>
    Private Sub convertNow(ByVal inFile As String, ByVal BaseStat As Integer, Optional ByVal delOrigin As Boolean = True)
        If Not mCONVERTING Then
            Exit Sub
        End If
        Dim ext As String
        If mModeOut = 2 Then
            ext = ".wav"
        End If
        If mModeOut = 1 Then
            ext = ".mp3"
        End If
        If mModeOut = 3 Then
            ext = ".ogg"
        End If
        If mModeOut = 4 Then
            ext = ".flac"
        End If
        If mModeOut = 5 Then
            ext = ".wma"
        End If
        If mModeOut = 0 Then
            ' In mode 0 the extension comes from the first three letters of the profile, so a
            ' profile of "MP3" gives ".mp3"; WMV sources get ".wma".
            If myDemuxer.FORMATENTRY = "WMV" Then 'to avoid reencoding and switch in mp3 format with WMV
                ext = ".wma"
            Else
                ext = "." & Left(myDemuxer.audioformat.mProfile, 3).ToLower
            End If
        End If
        ' A name that already exists gets a suffix "(1)", "(2)" and so on, as in doExtract.
        Dim outputFile As String = GetCorrectOutputPath(FileName) & IO.Path.GetFileNameWithoutExtension(FileName) & ext
        Dim cpt As Integer = 1
        While IO.File.Exists(outputFile)
            outputFile = GetCorrectOutputPath(FileName) & IO.Path.GetFileNameWithoutExtension(FileName) & "(" & cpt.ToString & ")" & ext
            cpt += 1
        End While
        ' The tag step in doExtract must find the encoded file, not the temporary copy.
        taggableFileName = outputFile
        myConverter = New avLib.converter
        Dim out2, out1 As Long
        out1 = 0
        out2 = 0
        ' BASS output is stopped so playback does not run during encoding.
        Bass.BASS_Stop()
        ' The encoder is given mlamePath. out1 and out2 start at 0 and are passed to init.
        myConverter.init(mlamePath, out1, out2)
        If mModeOut = 2 Then
            myConverter.toWAV(inFile, outputFile)
        ElseIf mModeOut = 1 Then
            myConverter.setMp3Parameters(mp3ParamsStructure.mMP3BITRATE, _
                                    mp3ParamsStructure.mMP3CHANNEL, _
                                    mp3ParamsStructure.mMP3CRC, _
                                    mp3ParamsStructure.mMP3COPYRIGHT, _
                                    mp3ParamsStructure.mMP3ORIGINAL, _
                                    mp3ParamsStructure.mMP3Private, _
                                    mp3ParamsStructure.mMP3VBR, _
                                    mp3ParamsStructure.mMP3Method, _
                                    mp3ParamsStructure.mMP3MAXBITRATE, _
                                    mp3ParamsStructure.mMP3QUALITY, _
                                    mp3ParamsStructure.mMP3VBRQUALITY, _
                                    mp3ParamsStructure.mMP3FREQUENCY, _
                                    mp3ParamsStructure.mMP3VBRHEADER)
            myConverter.toMP3(inFile, outputFile, 1)
        ElseIf mModeOut = 4 Then
            myConverter.setFLACQuality(mFlacQuality)
            myConverter.toFLAC(inFile, outputFile, 1)
        ElseIf mModeOut = 5 Then
            ' WMA needs a genre name. A number is turned into the entry at that position in the
            ' form's list, "Rock" is kept when no position matches, and any other text is passed
            ' through as it is.
            Dim genre As String = "Rock"
            If Len(m_genre) <= 3 And Not m_genre Like "*[!0-9]*" Then
                For genreIdx As Integer = 0 To tagfrm.genreText.Items.Count - 1
                    If Val(m_genre) = genreIdx Then
                        genre = tagfrm.genreText.Items.Item(genreIdx)
                        Exit For
                    End If
                Next
            Else
                genre = m_genre
            End If
            ' The WMA bitrate setting is in kbit/s and is multiplied by 1000 for the converter, so
            ' 128 becomes 128000.
            myConverter.setWmaParameters(wmaParamsStructure.mBITRATE * 1000, _
                                       wmaParamsStructure.mFREQUENCY, 2)
            ' Fields that are Nothing are set to empty strings before they are passed to
            ' setTaginfo.
            If m_album Is Nothing Then m_album = ""
            If m_artist Is Nothing Then m_artist = ""
            If m_comment Is Nothing Then m_comment = ""
            If genre Is Nothing Then genre = ""
            If m_title Is Nothing Then m_title = ""
            If m_track Is Nothing Then m_track = ""
            If m_year Is Nothing Then m_year = ""
            myConverter.setTaginfo(m_album, m_artist, m_comment, genre, m_title, m_track, m_year)
            myConverter.toWMA(inFile, outputFile)
        ElseIf mModeOut = 3 Then
            Dim vbr As Long = 0
            Dim vol As Long = 0
            ' The two OGG Boolean options are passed as bytes with the value 0 or 1.
            If oggParamsStructure.mOGGVBR Then vbr = 1
            If oggParamsStructure.mOGGQUALITY Then vol = 1
            If m_album Is Nothing Then m_album = ""
            If m_artist Is Nothing Then m_artist = ""
            If m_comment Is Nothing Then m_comment = ""
            If m_genre Is Nothing Then m_genre = ""
            If m_title Is Nothing Then m_title = ""
            If m_track Is Nothing Then m_track = ""
            If m_year Is Nothing Then m_year = ""
            myConverter.setTaginfo(m_album, m_artist, m_comment, m_genre, m_title, m_track, m_year)
            myConverter.setOggParameter(oggParamsStructure.mOGGCHANNEL, oggParamsStructure.mOGGBITRATE, oggParamsStructure.mOGGFREQUENCY, oggParamsStructure.mOGGQUALITYRATE, CByte(vbr), CByte(vol), oggParamsStructure.mOGGMINBITRATE, oggParamsStructure.mOGGMAXBITRATE)
            myConverter.toOgg(inFile, outputFile, 1)
        ElseIf mModeOut = 0 Then
            ' Mode 0 just copies the file under the final name and reports 100%.
            IO.File.Copy(inFile, outputFile)
            ConverterCurValue = 100
            myMain.updateProgress()
        End If
        ' The reference is dropped so a later setCancel has no converter to cancel.
        myConverter = Nothing
        If delOrigin Then
            IO.File.Delete(inFile)
        End If
    End Sub
    ''' <summary>
    ''' After a frame copy (baseStat 50), the library's 0–100 is halved onto the range 50–100: a
    ''' value of 40 shows as 70.
    ''' </summary>
    Private Sub myWMVconvert_doneEx(ByVal value As Integer) Handles myWMVconvert.doneEx
        If baseStat = 50 Then
            value /= 2
        End If
        ConverterCurValue = baseStat + value
        myMain.updateProgress()
    End Sub
    ''' <summary>
    ''' Converter progress, scaled the same way as the WMV export: with baseStat 50, a value of 80
    ''' shows as 90.
    ''' </summary>
    Private Sub myConverter_done(ByVal value As Integer) Handles myConverter.done
        If baseStat = 50 Then
            value /= 2
        End If
        ConverterCurValue = baseStat + value
        myMain.updateProgress()
    End Sub
    ''' <summary>
    ''' Starts the export on its own thread and returns at once. Progress and the end of the export
    ''' reach the form through myMain.
    ''' </summary>
    Public Sub convert(ByVal modeOut As Integer)
        mModeOut = modeOut
        myMain = main
        _converterThread = New Thread(AddressOf doExtract)
        _converterThread.Name = "convert stream thread"
        _converterThread.Priority = Threading.ThreadPriority.Normal ' Default
        _converterThread.Start()
    End Sub
    ''' <summary>
    ''' Must run before playback or export, since those call back into myMain; it also registers the
    ''' BASS library.
    ''' </summary>
    Public Sub init(ByVal inMain As main)
        myMain = inMain
        BassNet.Registration("registration@audiotools.example", "YOUR_BASS_REGISTRATION_KEY")
    End Sub
    ''' <summary>
    ''' Moves the selection start to the first frame whose timestamp is at or after the playback
    ''' position. For example, at 12.3 s with frames at 12280 and 12306 ms, frame 12306 is chosen.
    ''' When no frame qualifies, nothing changes.
    ''' </summary>
    Public Sub setStartToCurrentPos()
        Dim i As Integer
        For i = 0 To myDemuxer.audioFormat.mFrameDuration.length - 1
            Dim currentTime As Double
            currentTime = myDemuxer.audioFormat.mFrameDuration(i) / 1000
            If currentTime >= mCurrentPosPlayer Then
                xStartSample = i
                xStartTime = timeToString(myDemuxer.audioFormat.mFrameDuration(xStartSample) / 1000)
                myDemuxer.xStartSample = i
                mOut.reCalculXStartXEnd()
                ASKRetraceLimits = True
                myMain.UpdateListviewStartEnd()
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Moves the selection end the same way, then asks the drawing and the list view to show the
    ''' new limits.
    ''' </summary>
    Public Sub setEndToCurrentPos()
        Dim i As Integer
        For i = 0 To myDemuxer.audioFormat.mFrameDuration.length - 1
            Dim currentTime As Double
            currentTime = myDemuxer.audioFormat.mFrameDuration(i) / 1000
            If currentTime >= mCurrentPosPlayer Then
                xEndSample = i
                xEndTime = timeToString(myDemuxer.audioFormat.mFrameDuration(xEndSample) / 1000)
                myDemuxer.xEndSample = i
                mOut.reCalculXStartXEnd()
                ASKRetraceLimits = True
                myMain.UpdateListviewStartEnd()
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Called when the markers are moved in the drawing. It copies the demuxer's selection into
    ''' this object, clamps it to the frame tables and refreshes the times shown. Any exception is
    ''' ignored.
    ''' </summary>
    Private Sub mOut_OnChangeStartEnd(ByVal myDemux As Object) Handles mOut.OnChangeStartEnd
        Try
            Dim lastframe As Long
            If myDemux.Equals(myDemuxer) Then
                xStartSample = myDemux.xStartSample
                xEndSample = myDemux.xEndSample
                If xStartSample < 0 Then xStartSample = 0
                ' With 1000 timestamps, a start above 998 is clamped to 998.
                lastframe = myDemuxer.audioFormat.mFrameDuration.GetLength(0) - 2
                If xStartSample > lastframe Then
                    xStartSample = lastframe
                End If
                xStartTime = timeToString(myDemuxer.audioFormat.mFrameDuration(xStartSample) / 1000)
                ' An end below 2 counts as the end of the stream for the displayed time, and
                ' xEndSample keeps its value.
                If xEndSample < 2 Then
                    lastframe = myDemuxer.audioFormat.mFrameDuration.GetLength(0) - 2
                    xEndTime = timeToString(myDemuxer.audioFormat.mFrameDuration(lastframe) / 1000)
                Else
                    ' With 1000 timestamps, an end above 997 is clamped to 997, and the displayed
                    ' time is then taken from frame 995.
                    If xEndSample > myDemuxer.audioFormat.mFrameDuration.GetLength(0) - 3 Then
                        xEndSample = myDemuxer.audioFormat.mFrameDuration.GetLength(0) - 3
                    End If

                    xEndTime = timeToString(myDemuxer.audioFormat.mFrameDuration(xEndSample - 2) / 1000)
                End If
                main.UpdateListviewStartEnd()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' MOVINGPLAYCURSOR drops clicks that arrive while one is being handled. A click past the
    ''' selection end jumps back to the selection start.
    ''' </summary>
    Private Sub mOut_clickOn(ByVal frameIndex As Double, ByVal myDemux As Object) Handles mOut.clickOn
        Try
            If myDemux.Equals(myDemuxer) Then
                If MOVINGPLAYCURSOR Then Exit Try
                MOVINGPLAYCURSOR = True
                If frameIndex < xStartSample Then frameIndex = xStartSample
                If xEndSample > 0 AndAlso frameIndex > xEndSample Then frameIndex = xStartSample
                ' A WMA stream is read from the file by BASS, so a click only seeks the open
                ' channel and needs no reload.
                If Mid(myDemuxer.mOutFormat, 1, 3) = "WMA" Then
                    Bass.BASS_ChannelSetPosition(Stream, myDemuxer.audioFormat.mFrameDuration(frameIndex) / 1000)
                    MOVINGPLAYCURSOR = False
                    mASKSTOPReload = False
                    mCurrentPosPlayer = 0
                    Exit Try
                End If

                ' Other formats rebuild the window from the clicked frame. Setting mASKSTOPReload
                ' makes a running DoPlay leave its loop and reload; if no play thread is alive, a
                ' new one starts here.
                _mStartPlayTime = 0
                _mEndPlayTime = 0
                alreadyPlayed = 0
                mCurrentPosPlayer = 0
                mStartSample = frameIndex
                _calcTimeDeb = myDemuxer.audioFormat.mFrameDuration(frameIndex) / 1000
                If Mid(myDemuxer.mOutFormat, 1, 3) <> "WMA" Then
                    mASKSTOPReload = True
                End If
                If _playThread Is Nothing Then
                    PLayMusicParameter(_calcTimeDeb, 0)
                    PlayMusic()
                ElseIf _playThread.IsAlive = False Then
                    PLayMusicParameter(_calcTimeDeb, 0)
                    PlayMusic()
                End If
            End If
        Catch ex As Exception
        Finally
            MOVINGPLAYCURSOR = False
        End Try
    End Sub
    Public Function isPLaying() As Boolean
        Return mPlaying
    End Function
    ''' <summary>
    ''' Sets the playback window in seconds. A positive starttime replaces the position and
    ''' RestartFromZero resets it. A start before the selection or after its end is reset to the
    ''' selection start. An endtime of 0 lets the window run SECONDBUFFERING seconds, cut at
    ''' Duration.
    ''' </summary>
    Public Sub PLayMusicParameter(ByVal starttime As Double, _
                                  ByVal endtime As Double, _
                                  Optional ByVal RestartFromZero As Boolean = False)
        alreadyPlayed = 0
        _mStopped = False
        If starttime > 0 Then mCurrentPosPlayer = starttime
        If RestartFromZero Then mCurrentPosPlayer = 0
        _mStartPlayTime = mCurrentPosPlayer
        alreadyPlayed = mCurrentPosPlayer
        _mEndPlayTime = endtime
        ' Timestamps are in milliseconds, hence the division by 1000.
        Dim seconds As Double = myDemuxer.audioFormat.mFrameDuration(xStartSample) / 1000
        If _mStartPlayTime < seconds Then
            _mStartPlayTime = seconds
            alreadyPlayed = seconds
            mCurrentPosPlayer = seconds
            mStartSample = xStartSample
        End If
        If xEndSample > 0 Then
            Dim endSeconds As Double = myDemuxer.audioFormat.mFrameDuration(xEndSample) / 1000
            ' Trailing frames with a timestamp of 0 are skipped by moving xEndSample back, and
            ' this changes the shared field.
            While endSeconds = 0 And xEndSample > 0
                xEndSample -= 1
                endSeconds = myDemuxer.audioFormat.mFrameDuration(xEndSample) / 1000
            End While
            If _mStartPlayTime > endSeconds Then
                _mStartPlayTime = seconds
                alreadyPlayed = seconds
                mCurrentPosPlayer = seconds
                mStartSample = xStartSample
            End If
        End If
        ' Example with Duration 200: a position of 30 gives an end of 90, and a position of 170
        ' gives 200 because 170 + 60 > 200.
        If _mEndPlayTime = 0 Then
            If Duration <= SECONDBUFFERING Then
                _mEndPlayTime = Duration
                PlayAllFileAsked = True
            ElseIf mCurrentPosPlayer + SECONDBUFFERING > Duration Then
                _mEndPlayTime = Duration
                PlayAllFileAsked = True
            Else
                _mEndPlayTime = mCurrentPosPlayer + SECONDBUFFERING
                PlayAllFileAsked = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Starts DoPlay on a new thread unless one is still alive, so a second call while playing does
    ''' nothing.
    ''' </summary>
    Public Sub PlayMusic()
        Dim isOk As Boolean
        If _playThread Is Nothing Then
            isOk = True
        Else
            If _playThread.IsAlive = False Then
                isOk = True
            Else
                isOk = False
            End If
        End If
        If isOk Then
            _playThread = New Thread(AddressOf DoPlay)
            _playThread.Name = "play stream thread"
            _playThread.Start()
        End If
    End Sub
    ''' <summary>
    ''' Writes a 44-byte PCM WAV header into tab, which must have at least 44 entries. length is the
    ''' data size in bytes. BitConverter yields little-endian bytes on the usual platforms, and only
    ''' the low 4 bytes of each value are stored.
    ''' </summary>
    Private Sub setHeaderWav(ByRef tab() As Byte, ByVal length As Long)
        tab(0) = 82 '"R"
        tab(1) = 73 '"I"
        tab(2) = 70 '"F"
        tab(3) = 70 '"F"
        ' The RIFF size is the file size minus 8: a data length of 1000 gives 1036.
        Dim myByte() As Byte = BitConverter.GetBytes(length + 44 - 8)
        tab(4) = myByte(0)
        tab(5) = myByte(1)
        tab(6) = myByte(2)
        tab(7) = myByte(3)
        tab(8) = 87 '"W"
        tab(9) = 65 '"A"
        tab(10) = 86 '"V"
        tab(11) = 69 '"E"
        tab(12) = 102 '"f"
        tab(13) = 109 '"m"
        tab(14) = 116 '"t"
        tab(15) = 32 '"space"
        ' The fmt chunk size, channel count, block align and bit depth each fill only their low
        ' byte, and the high bytes are written as 0.
        tab(16) = myDemuxer.audioFormat.mChunkSize
        tab(17) = 0
        tab(18) = 0
        tab(19) = 0
        ' Audio format 1 marks uncompressed PCM.
        tab(20) = 1
        tab(21) = 0
        tab(22) = myDemuxer.audioFormat.mChannel
        tab(23) = 0
        myByte = System.BitConverter.GetBytes(myDemuxer.audioFormat.mSampleRate)
        tab(24) = myByte(0)
        tab(25) = myByte(1)
        tab(26) = myByte(2)
        tab(27) = myByte(3)
        myByte = System.BitConverter.GetBytes(myDemuxer.audioFormat.nAvgBytesPerSec)
        tab(28) = myByte(0)
        tab(29) = myByte(1)
        tab(30) = myByte(2)
        tab(31) = myByte(3)
        tab(32) = myDemuxer.audioFormat.nBlockAlign
        tab(33) = 0
        tab(34) = myDemuxer.audioFormat.mBitsPerSample
        tab(35) = 0
        ' Bytes 36–39 spell "data" in ASCII, and the data size follows.
        tab(36) = 100
        tab(37) = 97
        tab(38) = 116
        tab(39) = 97
        myByte = BitConverter.GetBytes(length)
        tab(40) = myByte(0)
        tab(41) = myByte(1)
        tab(42) = myByte(2)
        tab(43) = myByte(3)
    End Sub
    ''' <summary>
    ''' Fills buffer with the encoded frames of the current window, from mStartSample onward, so
    ''' BASS can play them from memory. An AAC frame gets a 7-byte header in front of it, and a WAV
    ''' window starts with a header.
    ''' </summary>
    Private Sub LoadBuffer()
        _fs = IO.File.OpenRead(FileName)
        Try
            CURRENTBUFFERING = True
            Dim frameOffset As Long = 0
            Dim lastFrame As Long = 0
            Dim frameNumber As Long = 0
            Dim x As Long
            frameNumber = mStartSample
            frameOffset = myDemuxer.audioFormat.mFrameOffsets(mStartSample)
            ' An end of 0 or equal to Duration takes the window to the last frame. Otherwise the
            ' window ends at the first frame whose timestamp reaches one second before
            ' _mEndPlayTime: an end of 90 s stops at the first frame at or after 89000 ms.
            If _mEndPlayTime = 0 Then
                x = myDemuxer.audioFormat.mframeGains.GetLength(0) - 1
                lastFrame = myDemuxer.audioFormat.mFrameOffsets(x)
                mEndSample = myDemuxer.audioFormat.mFrameGains.GetLength(0) - 1
            ElseIf _mEndPlayTime = Duration Then
                x = myDemuxer.audioFormat.mFrameGains.GetLength(0) - 1
                lastFrame = myDemuxer.audioFormat.mFrameOffsets(x)
                mEndSample = myDemuxer.audioFormat.mFrameGains.GetLength(0) - 1
            Else
                For x = frameNumber To myDemuxer.audioFormat.mFrameGains.GetLength(0) - 1
                    Dim time_to_last As Long = ((_mEndPlayTime - 1) * 1000)
                    If myDemuxer.audioFormat.mFrameDuration(x) >= time_to_last Then
                        lastFrame = myDemuxer.audioFormat.mFrameOffsets(x)
                        mEndSample = x
                        Exit For
                    End If
                Next
            End If
            ' The buffer size is the sum of the window's frame lengths, plus 7 per frame for AAC
            ' and 44 once for WAV.
            Dim Ts As Long = 0
            For frmx As Integer = frameNumber To x
                Ts += myDemuxer.audioFormat.mFrameLens(frmx)
                If myDemuxer.mOutFormat = "AAC" Then
                    Ts += 7
                End If
            Next

            If myDemuxer.mOutFormat = "WAV" Then
                Ts += 44
            End If

            ' The WAV header's data size excludes the 44 header bytes themselves.
            ReDim buffer(Ts)
            Dim beyond As Long = 0
            lengthloaded = 0
            If myDemuxer.mOutFormat = "WAV" Then
                setHeaderWav(buffer, Ts - 44)
                beyond += 44
            End If

            ' beyond is the write position in buffer. lengthloaded follows it, so BASS sees only
            ' the bytes actually read.
            While frameNumber < x
                Dim mbuffering(myDemuxer.audioFormat.mFrameLens(frameNumber) - 1) As Byte
                _fs.Seek(frameOffset, IO.SeekOrigin.Begin)
                Dim r As Integer = _fs.Read(mbuffering, 0, myDemuxer.audioFormat.mFrameLens(frameNumber))
                If myDemuxer.mOutFormat = "AAC" Then
                    Dim aacHeader() As Byte = myDemuxer.audioFormat.getAACHeader(myDemuxer.audioFormat.mFrameLens(frameNumber))
                    Array.Copy(aacHeader, 1, buffer, beyond, 7)
                    beyond += 7
                End If
                If r > 0 Then
                    Array.Copy(mbuffering, 0, buffer, beyond, r)
                End If
                beyond += r
                lengthloaded = beyond
                frameNumber += 1
                ' The next frame's offset is read again at each step, as frames need not be
                ' adjacent in the file.
                frameOffset = myDemuxer.audioFormat.mFrameOffsets(frameNumber)
            End While
            _fs.Close()
        Catch ex As Exception
            ' DoPlay must not play a window that was not loaded.
            Throw
        Finally
            CURRENTBUFFERING = False
        End Try
    End Sub
    ''' <summary>
    ''' Play thread. It builds a window and opens a BASS stream on it, then polls the position every
    ''' 50 ms to update the display and stop at the selection end. Afterwards it either chains the
    ''' next window or reloads after a click by jumping back to StartRe.
    ''' </summary>
    Private Sub DoPlay()
        Try
' Every reload and every following window re-enters here.
StartRe:
            ' A click during playback asks for the window to be recomputed from the clicked time.
            If mASKSTOPReload Then
                PLayMusicParameter(_calcTimeDeb, 0, False)
            End If
            mASKSTOPReload = False
            ' BASS is initialised on every pass, and after the first pass the call changes
            ' nothing.
            Bass.BASS_Init(-1, 44100, BASSInit.BASS_DEVICE_DEFAULT, IntPtr.Zero)
            Bass.BASS_Start()
            mPlaying = True
            If Mid(myDemuxer.mOutFormat, 1, 3) <> "WMA" Then
                LoadBuffer()
            End If
            If Mid(myDemuxer.mOutFormat, 1, 3) <> "WMA" Then
                ' Pinning keeps the buffer's address fixed while BASS reads the memory passed by
                ' pointer.
                _hGCFile = GCHandle.Alloc(buffer, GCHandleType.Pinned)
            End If
            If myDemuxer.mOutFormat = "AAC" Then
                Stream = BassAac.BASS_AAC_StreamCreateFile(_hGCFile.AddrOfPinnedObject(), 0, lengthloaded, BASSFlag.BASS_SAMPLE_FLOAT)
            ElseIf myDemuxer.mOutFormat = "AC3" Then
                Stream = BassAc3.BASS_AC3_StreamCreateFile(_hGCFile.AddrOfPinnedObject(), 0, lengthloaded, BASSFlag.BASS_SAMPLE_FLOAT)
            ElseIf Mid(myDemuxer.mOutFormat, 1, 3) = "WMA" Then
                ' A WMA stream is opened from the file, so its BASS position is already absolute.
                ' The start time is used for a seek, and alreadyPlayed is then set to 0 so it is
                ' not added a second time.
                Stream = BassWma.BASS_WMA_StreamCreateFile(FileName, 0, lengthloaded, BASSFlag.BASS_SAMPLE_FLOAT)
                Dim startSeconds As Double = alreadyPlayed
                alreadyPlayed = 0
                Bass.BASS_ChannelSetPosition(Stream, startSeconds)
            Else
                Stream = Bass.BASS_StreamCreateFile(_hGCFile.AddrOfPinnedObject(), 0, lengthloaded, BASSFlag.BASS_SAMPLE_FLOAT)
            End If
            ' A stream handle of 0 or a failed play shows the BASS error code in the drawing and
            ' ends playback through Finally.
            If Stream <> 0 AndAlso Bass.BASS_ChannelPlay(Stream, False) Then
                mOut.drawStartEndMarkers(False)
                myMain.ActivePlaying(1)
            Else
                mPlaying = False
                If Not mOut Is Nothing Then
                    mOut.drawPlayMessage("Error: " & Bass.BASS_ErrorGetCode().ToString())
                End If
                Exit Try
            End If
            MOVINGPLAYCURSOR = False
            ' The loop runs while the channel is active and no reload is requested.
            While CBool(Bass.BASS_ChannelIsActive(Stream)) And (Not mASKSTOPReload)
                ' end position in bytes
                Dim length As Long = Bass.BASS_ChannelGetLength(Stream)
                ' CURRENT Position
                Dim position As Long = Bass.BASS_ChannelGetPosition(Stream)
                Dim time_end As Double
                Dim time_current As Double
                Dim time_delay As Double
                time_end = Bass.BASS_ChannelBytes2Seconds(Stream, length)
                time_current = Bass.BASS_ChannelBytes2Seconds(Stream, position)
                time_delay = time_end - time_current
                ' While a window loads, the time display and the visualisation are not updated.
                If CURRENTBUFFERING = False Then
                    If mOut IsNot Nothing Then
                        Dim timespan As String
                        ' Positions beyond one hour switch to an hours format.
                        If time_current + alreadyPlayed > 3600 Then
                            timespan = "HHMMSS"
                        Else
                            timespan = "MMSSF"
                        End If

                        mOut.setTimeInfo(Utils.FixTimespan(time_current + alreadyPlayed, timespan), time_current + alreadyPlayed)
                        If ASKRetraceLimits Then
                            ASKRetraceLimits = False
                            If Not mOut Is Nothing Then
                                mOut.drawStartEndMarkers(False)
                            End If

                        End If
                    End If
                    myMain.showvisu(Stream)
                End If
                mCurrentPosPlayer = time_current + alreadyPlayed
                ' Playback stops at the selection end. PlayAllFileAsked is cleared so no further
                ' window is chained.
                If xEndSample > 0 Then
                    Dim seconds As Double = myDemuxer.audioFormat.mFrameDuration(xEndSample) / 1000
                    If mCurrentPosPlayer >= seconds Then
                        PlayAllFileAsked = False
                        Exit While
                    End If
                End If
                ' For WMA, once the channel is within a second of Duration, the offsets are reset
                ' to 0.
                If time_current + 1 >= Duration And Mid(myDemuxer.mOutFormat, 1, 3) = "WMA" Then
                    alreadyPlayed = 0
                    _mStartPlayTime = 0
                    mCurrentPosPlayer = 0
                End If
                Threading.Thread.Sleep(50)
            End While
            ' The stream is freed and the buffer unpinned and shrunk before a new window is
            ' loaded.
            Bass.BASS_StreamFree(Stream)
            Stream = 0
            If _hGCFile.IsAllocated Then
                _hGCFile.Free()
            End If
            ReDim buffer(0)
            If Mid(myDemuxer.mOutFormat, 1, 3) <> "WMA" Then
                ' Chaining: the next window starts where this one stopped, and its end moves
                ' forward by SECONDBUFFERING seconds, cut at Duration. With Duration 200, the ends
                ' are 60, 120, 180 and then 200.
                If PlayAllFileAsked And _mEndPlayTime < Duration And Not _mStopped And Not mASKSTOPReload Then
                    _mStartPlayTime = mCurrentPosPlayer
                    alreadyPlayed = mCurrentPosPlayer
                    mStartSample = mEndSample

                    ' Once the end equals Duration, the test above fails and playback finishes.
                    If _mEndPlayTime + SECONDBUFFERING > Duration Then
                        _mEndPlayTime = Duration
                    Else
                        _mEndPlayTime += SECONDBUFFERING
                    End If
                    GoTo StartRe
                End If
            End If

            ' A click during the window ended the loop, so playback restarts at the clicked frame.
            If mASKSTOPReload Then
                GoTo StartRe
            End If
        Catch ex As Exception

        Finally
            ' This runs on every exit, including errors and early exits, so the pinned buffer, the
            ' markers, the BASS output and the play button are always reset.
            MOVINGPLAYCURSOR = False
            If Not mOut Is Nothing Then
                mOut.drawStartEndMarkers(True)
            End If
            If _hGCFile.IsAllocated Then _hGCFile.Free()
            Bass.BASS_Stop()
            mPlaying = False
            myMain.ActivePlaying(3)
        End Try
    End Sub
    ''' <summary>
    ''' Stops playback and resets the position to 0. _mStopped keeps DoPlay from chaining another
    ''' window, and exceptions are ignored.
    ''' </summary>
    Public Sub sTopGoStart()
        Try
            _mStopped = True
            If CBool(Bass.BASS_ChannelIsActive(Stream)) Then
                If Stream <> 0 Then
                    Bass.BASS_ChannelStop(Stream)
                End If
            End If
            statPlayErase()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Clears the window and position state and moves the drawn cursor to 00:00.
    ''' </summary>
    Private Sub statPlayErase()
        _mStartPlayTime = 0
        _mEndPlayTime = 0
        mStartSample = 0
        mEndSample = 0
        alreadyPlayed = 0
        mCurrentPosPlayer = 0
        If Not mOut Is Nothing Then
            mOut.drawPlayPosition("00:00", 0)
        End If
    End Sub
    ''' <summary>
    ''' Stops playback but keeps the place. mStartSample is moved to the first frame at or after the
    ''' window start plus the BASS position. For example, a window starting at 30000 ms with 4.5 s
    ''' played moves it to the first frame at or after 34500 ms.
    ''' </summary>
    Public Sub stopPlay()
        Try
            Dim justCheckThisFrame As Integer
            _mStopped = True
            If CBool(Bass.BASS_ChannelIsActive(Stream)) Then
                Dim position As Long = Bass.BASS_ChannelGetPosition(Stream)
                Dim time_current As Double
                time_current = Bass.BASS_ChannelBytes2Seconds(Stream, position)
                If Stream <> 0 Then
                    Bass.BASS_ChannelStop(Stream)
                End If
                ' If no frame reaches that time, mStartSample stays unchanged.
                For justCheckThisFrame = mStartSample To myDemuxer.audioFormat.mFrameDuration.GetLength(0) - 1
                    If myDemuxer.audioFormat.mFrameDuration(justCheckThisFrame) >= (myDemuxer.audioFormat.mFrameDuration(mStartSample) + (time_current * 1000)) Then
                        mStartSample = justCheckThisFrame
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub StopBassAllStream()
        Bass.BASS_Stop()
    End Sub
    ''' <summary>
    ''' Zooms out to one pixel per frame, but no wider than 20000 pixels. The redraw runs on a
    ''' worker thread.
    ''' </summary>
    Public Sub zoomMax(ByVal dest As drawGain)

        ' A stream of 5000 frames gives a width of 4999; one of 50000 frames gives 20000.
        If 20000 > myDemuxer.audioFormat.mFrameGains.Length - 1 Then
            mWidth = myDemuxer.audioFormat.mFrameGains.Length - 1
        Else
            mWidth = 20000
        End If
        mOut = dest
        mOut.Width = myDemuxer.audioFormat.mFrameGains.GetLength(0) - 1
        ' The scroll range is the drawing width minus the panel width plus 100, and never below 0.
        main.scrolldraw.Maximum = Math.Max(0, mWidth - myMain.Panel1.Width + 100)
        main.TabDraw.Width = mWidth
        _workerThread = New Thread(AddressOf DoDraw)
        _workerThread.Name = "Draw flow thread"
        _workerThread.Start()
    End Sub
    ''' <summary>
    ''' Widens the drawing by 2000 pixels, but not past one pixel per frame.
    ''' </summary>
    Public Sub zoomPlus(ByVal dest As drawGain)
        If mWidth + 2000 > myDemuxer.audioFormat.mFrameGains.Length - 1 Then
            mWidth = myDemuxer.audioFormat.mFrameGains.Length - 1
        Else
            mWidth += 2000
        End If
        mOut = dest
        mOut.Width = myDemuxer.audioFormat.mFrameGains.GetLength(0) - 1

        main.scrolldraw.Maximum = Math.Max(0, mWidth - myMain.Panel1.Width + 100)
        main.TabDraw.Width = mWidth
        _workerThread = New Thread(AddressOf DoDraw)
        _workerThread.Name = "Draw flow thread"
        _workerThread.Start()
    End Sub
    ''' <summary>
    ''' Narrows the drawing by 2000 pixels, but not below the panel width: 3000 with a 1500-pixel
    ''' panel gives 1500.
    ''' </summary>
    Public Sub zoomMoins(ByVal dest As drawGain)
        If mWidth - 2000 < main.Panel1.Width Then
            mWidth = main.Panel1.Width
        Else
            mWidth -= 2000
        End If
        mOut = dest
        mOut.Width = myDemuxer.audioFormat.mFrameGains.GetLength(0) - 1
        ' Here the scroll maximum is set without the lower bound of 0 used in zoomMax and
        ' zoomPlus.
        main.scrolldraw.Maximum = mWidth - myMain.Panel1.Width + 100
        main.TabDraw.Width = mWidth
        _workerThread = New Thread(AddressOf DoDraw)
        _workerThread.Name = "Draw flow thread"
        _workerThread.Start()
    End Sub
    ''' <summary>
    ''' Redraws at a width chosen by the caller. The scroll range and the tab width follow it.
    ''' </summary>
    Public Sub draw(ByVal dest As drawGain, ByVal mywidth As Long)
        mOut = dest
        mOut.Width = myDemuxer.audioFormat.mFrameGains.GetLength(0) - 1
        myMain.scrolldraw.Maximum = mywidth - myMain.Panel1.Width + 100

        mWidth = mywidth

        myMain.TabDraw.Width = mywidth
        _workerThread = New Thread(AddressOf DoDraw)
        _workerThread.Name = "Draw flow thread"
        _workerThread.Start()
    End Sub
    ''' <summary>
    ''' Aborts a draw that is still running; any exception is ignored.
    ''' </summary>
    Public Sub abortDraw()
        Try
            If Not _workerThread Is Nothing Then
                If _workerThread.IsAlive Then
                    _workerThread.Abort()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Draw thread. The toolbar is disabled while drawNow renders the gain curve. Exceptions,
    ''' including the abort from abortDraw, are ignored.
    ''' </summary>
    Private Sub DoDraw()
        Try
            myMain.activateToolBarDraw(False)
            mOut.setTimeInfo(Utils.FixTimespan(mCurrentPosPlayer, "MMSS"), mCurrentPosPlayer)
            mOut.drawNow(myDemuxer, mWidth, myMain.Panel1.Width)
            myMain.activateToolBarDraw(True)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Picks a demuxer by extension and checks it with its probe method, then scans the audio. It
    ''' returns 1 on success, 0 for an unknown or unrecognised file, 101 when there is no audio and
    ''' 102 when the audio scan fails. The loop body runs only once, since every path without Exit
    ''' While reaches Return 0.
    ''' </summary>
    Public Function scanInfo(ByVal inFile As String) As Long
        Dim isTrouve As Boolean = False
        While (Not isTrouve)
            Dim ext3 As String = Right(inFile, 3).ToLower()
            ' For MPEG program files with audio, scanRaw returns another file path and ext3 is
            ' taken from it, so the checks below probe that file instead.
            If ext3 = "vob" Or ext3 = "mpg" Or Right(inFile, 4).ToLower = "mpeg" Or Right(inFile, 5).ToLower = "mpeg2" Then
                myDemuxer = New Mpg2Demuxer
                isTrouve = myDemuxer.isMPEG2Format(inFile)
                If myDemuxer.HASAudio = True Then
                    inFile = myDemuxer.scanRaw(inFile)
                End If
                ext3 = Right(inFile, 3).ToLower()
            End If
            ' These extensions are probed as FLV first and as MP4 when that fails.
            If ext3 = "flv" Or ext3 = "mp4" Or ext3 = "m4v" Or ext3 = "mov" Or ext3 = "m4a" Then
                myDemuxer = New FlvDemuxer
                isTrouve = myDemuxer.isFLVFormat(inFile)
                If isTrouve Then Exit While
                myDemuxer = New Mp4Demuxer
                isTrouve = myDemuxer.isfileMP4(inFile)
                If isTrouve Then Exit While
            End If
            If ext3 = "aac" Then
                myDemuxer = New AACDemuxer
                isTrouve = myDemuxer.isAACFormat(inFile)
                If isTrouve Then Exit While
            End If
            If ext3 = "avi" Then
                myDemuxer = New AviDemuxer
                isTrouve = myDemuxer.isfileAVI(inFile)
                If isTrouve Then Exit While
            End If
            If ext3 = "ac3" Then
                myDemuxer = New AC3Demuxer
                isTrouve = myDemuxer.isAC3Format(inFile)
                If isTrouve Then Exit While
            End If
            If ext3 = "mp3" Or ext3 = "mp2" Then
                myDemuxer = New Mp3Demuxer
                isTrouve = myDemuxer.isMP3Format(inFile)
                If isTrouve Then Exit While
            End If
            If ext3 = "wmv" Or ext3 = "wma" Or ext3 = "asf" Then
                myDemuxer = New WmvDemuxer
                isTrouve = myDemuxer.isWMVFormat(inFile)
                If isTrouve Then Exit While
            End If
            If ext3 = "mkv" Then
                myDemuxer = New MKVDemuxer
                isTrouve = myDemuxer.isMKVFormat(inFile)
                If isTrouve Then Exit While
            End If
            If ext3 = "wav" Or ext3 = "pcm" Then
                myDemuxer = New WavDemuxer
                isTrouve = myDemuxer.isWAVFormat(inFile)
                If isTrouve Then Exit While
            End If
            Return 0
        End While
        ' FileName becomes the probed path, which may be the file returned for an MPEG source
        ' rather than the one passed in.
        FileName = inFile
        If myDemuxer.HASAudio Then

            ' scanRaw fills audioFormat. Its values are copied into the public fields that the
            ' form displays.
            If myDemuxer.scanRaw(inFile) = True Then
                Filetype = myDemuxer.audioFormat.mProfile
                BitrateSum = myDemuxer.audioFormat.mBitrateSum
                BitRate = myDemuxer.audioFormat.mBitRate
                SampleRate = myDemuxer.audioFormat.mSampleRate
                MpgVersion = myDemuxer.audioFormat.mMpgVersion
                Channels = myDemuxer.audioFormat.mChannel
                MinGain = myDemuxer.audioFormat.mMinGain
                MaxGain = myDemuxer.audioFormat.mMaxGain
                TotalStreamSize = myDemuxer.audioFormat.mTotalStreamSize
                Duration = myDemuxer.audioFormat.mDuration
                xEndTime = timeToString(Duration)
                ' MP3 scans call redimTabsAfterPass on the frame tables once the scan is finished.
                If myDemuxer.audioFormat.mProfile = "MP3" Then
                    myDemuxer.audioFormat.redimTabsAfterPass()
                End If
                ' MP4 tags come from the demuxer at once; other formats are read later by
                ' retrieveTag.
                If myDemuxer.formatEntry <> "MP4" Then
                    TagGetDone = False
                Else
                    m_album = myDemuxer.m_album
                    m_artist = myDemuxer.m_artist
                    m_comment = myDemuxer.m_comment
                    m_genre = myDemuxer.m_genre
                    m_title = myDemuxer.m_title
                    m_track = myDemuxer.m_track
                    m_year = myDemuxer.m_year
                    TagGetDone = True
                End If
                Return 1
            Else
                Return 102
            End If
        Else
            Return 101
        End If
    End Function
    ''' <summary>
    ''' Drops the converter references, the playback buffer and the demuxer, stops BASS output and
    ''' unpins the buffer. Any exception is ignored.
    ''' </summary>
    Public Sub release()
        Try
            If Not myConverter Is Nothing Then myConverter = Nothing
            If Not myWMVconvert Is Nothing Then myWMVconvert = Nothing
            ReDim buffer(0)
            myDemuxer.release()
            myDemuxer.audioFormat = Nothing
            myDemuxer = Nothing
            Bass.BASS_Stop()
            If _hGCFile.IsAllocated Then
                ' Free the handle
                _hGCFile.Free()
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
