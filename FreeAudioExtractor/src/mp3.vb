''' <summary>
''' Parses MPEG audio frame headers and builds tables of file offset, length, gain and cumulative
''' play time for each frame of one stream. getFrameLen decodes version, layer, bitrate, sample rate
''' and padding from header bytes 1 and 2, and returns the frame's byte length. AnalyzeFrame repeats
''' that decoding, reads a channel mode and an 8-bit gain, and appends one row to the tables. The
''' tables must be sized with setTotalFrames, then filled by one AnalyzeFrame call per frame, then
''' trimmed with redimTabsAfterPass. Both parse methods write the same public header fields, so
''' those fields hold the most recent frame's values.
''' </summary>
Public Class mp3
    ''' <summary>
    ''' Bitrates in kbps, indexed by the upper four bits of header byte 2; the zero entries at index
    ''' 0 and 15 are rejected by getFrameLen.
    ''' </summary>
    Private BITRATES_MPEG1_L2 As Integer() = New Integer() {0, 32, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 384, 0}
    Private BITRATES_MPEG1_L3 As Integer() = New Integer() {0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 0}
    Private BITRATES_MPEG2_L3 As Integer() = New Integer() {0, 8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160, 0}
    ''' <summary>
    ''' Sample rates in Hz, indexed by bits 2–3 of header byte 2; index 3 gives 0, which getFrameLen
    ''' rejects.
    ''' </summary>
    Private SAMPLERATES_MPEG1_L2 As Integer() = New Integer() {44100, 48000, 32000, 0}
    Private SAMPLERATES_MPEG1_L3 As Integer() = New Integer() {44100, 48000, 32000, 0}
    Private SAMPLERATES_MPEG2_L3 As Integer() = New Integer() {22050, 24000, 16000, 0}
    '--------------------------------------------------------------------------------------------------------------------------------
    Public mBitrateSum As Long = 0
    Public mBitRate As Integer = 0
    Public mSampleRate As Integer = 0
    Public mMpgVersion As Long = 0
    Public mChannel As Integer = 0
    Public mGain As Integer = 0
    ''' <summary>
    ''' Starts at 255, the top of the 8-bit gain range, so the first counted frame lowers it;
    ''' mMaxGain starts at 0 for the same reason.
    ''' </summary>
    Public mMinGain As Integer = 255
    Public mMaxGain As Integer = 0
    Public mTotalStreamSize As Long = 0
    Public mDuration As Long = 0
    Public mFrameOffsets As Long()
    Public mFrameLens As Long()
    ''' <summary>
    ''' Holds each frame's cumulative end time in milliseconds, not that frame's own length.
    ''' </summary>
    Public mFrameDuration As Long()
    Public mFrameGains As Integer()
    Private mCurrentSample As Long = 0
    Private mPadding As Integer = 0
    Private mFrameLen As Integer = 0
    Public mTotalAudioSamples As Long = 0
    Public mDemuxF As String = ""
    Public mProfile As String
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Sub setTotalFrames(ByVal inVal As Long)
        ' ReDim takes an upper bound, so n gives n + 1 slots per table, capped at 600001; earlier
        ' rows are discarded.
        If inVal > 600000 Then
            inVal = 600000
        End If
        mTotalAudioSamples = inVal
        ReDim mFrameOffsets(inVal)
        ReDim mFrameLens(inVal)
        ReDim mFrameGains(inVal)
        ReDim mFrameDuration(inVal)
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Sub redimTabsAfterPass()
        ' Trims the tables to the rows AnalyzeFrame filled plus one spare slot, keeping their
        ' contents, and stores the frame count; call it after the last frame.
        mTotalAudioSamples = mCurrentSample
        ReDim Preserve mFrameOffsets(mCurrentSample)
        ReDim Preserve mFrameLens(mCurrentSample)
        ReDim Preserve mFrameGains(mCurrentSample)
        ReDim Preserve mFrameDuration(mCurrentSample)
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Function getFrameLen(ByVal xbData() As Byte, ByRef inLen As Long, ByRef inPadding As Integer) As Boolean
        Dim mFrameBytes As Integer
        Dim mMpegLayer As Integer
        ' Only bytes 1 and 2 are read here, and byte 0 is not checked.
        If xbData.Length < 12 Then
            Return False
        End If
        ' Any byte-1 value outside these six returns False and leaves mMpgVersion from the
        ' previous call; 253 and 245 later get the MP2 profile.
        If xbData(1) = 250 Or xbData(1) = 251 Or xbData(1) = 253 Then
            mMpgVersion = 1
        ElseIf xbData(1) = 242 Or xbData(1) = 243 Or xbData(1) = 245 Then
            mMpgVersion = 2
        Else
            Return False
        End If
        ' Subtracting 256 leaves the low eight bits unchanged, so the mask still yields the upper
        ' nibble: byte 0x90 gives index 9, which is 128 in BITRATES_MPEG1_L3.
        Dim BitrateIndex As Integer = (((xbData(2) - 256) And &HF0) >> 4)
        'MpegVersion: 1 = 001 a .1-3 = columns of tables | 2 = 010 a .1-3 = columns of tables | 1.5 = 000
        'BitrateIndex: a = 0-15 = rows of tables | b = 000-111 = column of tables
        'SamplingFreqIndex: a = 0-3 | b = 00-11
        'FrameLayer: b = 00-11
        If mMpgVersion = 1 Then
            If xbData(1) = 253 Then
                mProfile = "MP2"
                mBitRate = BITRATES_MPEG1_L2(BitrateIndex)
                mSampleRate = SAMPLERATES_MPEG1_L2((((xbData(2) - 256) And &HC) >> 2))
            Else
                mProfile = "MP3"
                mBitRate = BITRATES_MPEG1_L3(BitrateIndex)
                mSampleRate = SAMPLERATES_MPEG1_L3((((xbData(2) - 256) And &HC) >> 2))
            End If
        Else
            If xbData(1) = 245 Then
                mProfile = "MP2"
            Else
                mProfile = "MP3"
            End If
            mBitRate = BITRATES_MPEG2_L3(BitrateIndex)
            mSampleRate = SAMPLERATES_MPEG2_L3((((xbData(2) - 256) And &HC) >> 2))
        End If
        ' The layer is 4 minus bits 1–2 of byte 1: 250 gives 1, so layer 3, and 253 gives 2, so
        ' layer 2.
        mMpegLayer = 3 - (xbData(1) >> 1 And &H3) + 1
        If mBitRate = 0 Or mSampleRate = 0 Then
            Return False
        End If
        If mMpgVersion = 1 Then
            If mMpegLayer = 1 Then
                mFrameBytes = 12
            End If
            If mMpegLayer = 2 Then
                mFrameBytes = 144
            End If
            If mMpegLayer = 3 Then
                mFrameBytes = 144
            End If
        Else
            If mMpegLayer = 1 Then
                mFrameBytes = 12
            End If
            If mMpegLayer = 2 Then
                mFrameBytes = 144
            End If
            If mMpegLayer = 3 Then
                mFrameBytes = 72
            End If
        End If
        mPadding = (xbData(2) And &H2) >> 1
        inPadding = mPadding
        ' Example: 144 * 128 * 1000 / 44100 = 417.96; subtracting 0.5 makes Math.Round give 417,
        ' and the padding bit then adds 0 or 1.
        Dim values As Double = ((mFrameBytes * (mBitRate) * 1000) / mSampleRate) - 0.5
        inLen = CLng(Math.Round(values))
        inLen += mPadding
        Return True
    End Function
    '--------------------------------------------------------------------------------------------------------------------------------
    Function AnalyzeFrame(ByVal xbData() As Byte, ByVal nLength As Long, ByVal inCurrentPosition As Long) As Boolean
        Dim mFrameBytes As Integer
        Dim mMpegLayer As Integer
        Dim i As Integer
        Try
            ' Frames failing this test return True with nothing recorded. And does not
            ' short-circuit, so an empty buffer throws on xbData(0) and the Catch returns False.
            If (nLength > 12) And (xbData(0) = 255) Then
                If xbData(1) = 250 Or xbData(1) = 251 Or xbData(1) = 253 Then
                    mMpgVersion = 1
                ElseIf xbData(1) = 242 Or xbData(1) = 243 Or xbData(1) = 245 Then
                    mMpgVersion = 2
                End If
                Dim BitrateIndex As Integer = (((xbData(2) - 256) And &HF0) >> 4)
                'MpegVersion: 1 = 001 a .1-3 = columns of tables | 2 = 010 a .1-3 = columns of tables | 1.5 = 000
                'BitrateIndex: a = 0-15 = rows of tables | b = 000-111 = column of tables
                'SamplingFreqIndex: a = 0-3 | b = 00-11
                'FrameLayer: b = 00-11
                If mMpgVersion = 1 Then
                    If xbData(1) = 253 Then
                        mProfile = "MP2"
                        mBitRate = BITRATES_MPEG1_L2(BitrateIndex)
                        mSampleRate = SAMPLERATES_MPEG1_L2((((xbData(2) - 256) And &HC) >> 2))
                    Else
                        mProfile = "MP3"
                        mBitRate = BITRATES_MPEG1_L3(BitrateIndex)
                        mSampleRate = SAMPLERATES_MPEG1_L3((((xbData(2) - 256) And &HC) >> 2))
                    End If
                Else
                    If xbData(1) = 245 Then
                        mProfile = "MP2"
                    Else
                        mProfile = "MP3"
                    End If
                    mBitRate = BITRATES_MPEG2_L3(BitrateIndex)
                    mSampleRate = SAMPLERATES_MPEG2_L3((((xbData(2) - 256) And &HC) >> 2))
                End If
                mMpegLayer = 3 - (xbData(1) >> 1 And &H3) + 1
                If mMpgVersion = 1 Then
                    If mMpegLayer = 1 Then
                        mFrameBytes = 12
                    End If
                    If mMpegLayer = 2 Then
                        mFrameBytes = 144
                    End If
                    If mMpegLayer = 3 Then
                        mFrameBytes = 144
                    End If
                Else
                    If mMpegLayer = 1 Then
                        mFrameBytes = 12
                    End If
                    If mMpegLayer = 2 Then
                        mFrameBytes = 144
                    End If
                    If mMpegLayer = 3 Then
                        mFrameBytes = 72
                    End If
                End If
                ' Masking a negative SByte gives back the same low bits as the source byte, so the
                ' gain formulas read raw header bits.
                Dim xbData2 As SByte()
                ReDim xbData2(xbData.Length)
                For i = 0 To xbData.Length - 1
                    If xbData(i) > 127 Then
                        xbData2(i) = Convert.ToSByte(xbData(i) - 256)
                    Else
                        xbData2(i) = Convert.ToSByte(xbData(i))
                    End If
                Next
                mPadding = (xbData(2) And &H2) >> 1
                mFrameLen = (mFrameBytes * (mBitRate) * 1000) / mSampleRate + mPadding
                Dim noGainChange As Boolean = False
                ' Both top bits of byte 3 set marks a single-channel frame. The gain bits sit at
                ' different positions for each channel mode and version: the first global gain
                ' of the side information that follows the 4-byte header.
                If ((xbData(3) - 256) And &HC0) = 192 Then
                    mChannel = 1
                    If mMpgVersion = 1 Then
                        mGain = ((xbData2(8) And &H1) << 7) + ((xbData2(9) And &HFE) >> 1)
                    Else
                        mGain = ((xbData2(7) And &H3) << 6) + ((xbData2(8) And &HFC) >> 2)
                    End If
                Else
                    mChannel = 2
                    If mMpgVersion = 1 Then
                        ' This stereo byte pair counts as carrying no gain: mGain becomes 0 and
                        ' noGainChange keeps it out of mMinGain.
                        If (xbData(10) = 0) And (xbData(9) = 105) Then
                            mGain = 0
                            noGainChange = True
                        Else
                            mGain = ((xbData2(9) And &H7F) << 1) + ((xbData2(10) And &H80) >> 7)
                        End If
                    Else
                        mGain = ((xbData2(7) And &H1) << 7) + ((xbData2(8) And &HFE) >> 1)
                    End If
                End If
                ReDim xbData2(0)
                ' The first frame keeps its table bitrate. Later frames replace mBitRate with the
                ' average over every frame so far, this one included. That value drives both
                ' durations below.
                mBitrateSum += mBitRate
                If mCurrentSample > 0 Then
                    ' Example: table rates 128 then 160 give a sum of 288 at the second frame, so
                    ' mBitRate becomes 144.
                    mBitRate = mBitrateSum / (mCurrentSample + 1)
                End If

                ' The stored length is nLength from the caller. If a table write below throws on
                ' unsized or full tables, this total has already grown and the Catch returns
                ' False.
                mTotalStreamSize += nLength
                mFrameOffsets(mCurrentSample) = inCurrentPosition
                mFrameLens(mCurrentSample) = nLength
                mFrameGains(mCurrentSample) = mGain
                ' Dividing kbps by 8 gives bytes per millisecond: 41700 bytes at 128 kbps is
                ' 2606.25 ms, stored as 2606, and mDuration gets 2.606 s, rounded to 3 in the
                ' Long.
                mDuration = mTotalStreamSize / (mBitRate / 8) / 1000
                mFrameDuration(mCurrentSample) = Math.Round(mTotalStreamSize / (mBitRate / 8))
                mCurrentSample += 1
                If ((mGain < mMinGain)) And (Not noGainChange) Then
                    mMinGain = mGain
                End If
                If (mGain > mMaxGain) Then
                    mMaxGain = mGain
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
