''' <summary>
''' Reads AC-3 sync frames one at a time. getFrameSize looks up the sample rate and frame size from
''' byte 4, and AnalyzeFrame decodes the bit stream info with getbits to set the channel count and
''' gain. AnalyzeFrame then records offset, length, gain and end time per frame and keeps a running
''' mean bitrate and a duration. getbits shares the p_bit cursor, which AnalyzeFrame resets to 0 for
''' each frame. setTotalFrames must size the arrays and getFrameSize must set mSampleRate and
''' mBitRate before AnalyzeFrame, and redimTabsAfterPass trims the arrays afterwards.
''' </summary>
Public Class Ac3Analyzer
    Public mProfile As String = "AC3"
    Public mBitrateSum As Long = 0
    Public mBitRate As Integer = 0 ' in kbps
    Public mSampleRate As Integer = 0 ' in hz
    Public mMpgVersion As Long = 0 ' 0 = mpeg1; 1 = mpeg2; 2 = mpeg2.5
    Public mChannel As Integer = 0
    Public mGain As Integer = 0
    Public mMinGain As Integer = 255
    Public mMaxGain As Integer = 0
    Public mTotalStreamSize As Long = 0  ' length of Data (in bytes, no id3)
    Public mDuration As Long = 0
    Public mFrameOffsets() As Long
    Public mFrameLens() As Long
    Public mFrameDuration() As Long
    Public mFrameGains() As Integer
    Private mCurrentSample As Long = 0
    Private mPadding As Integer = 0
    Private mFrameLen As Integer = 0
    Public mTotalAudioSamples As Long = 0
    Public mDemuxF As String = ""

    Public fscod As Long
    ''' <summary>
    ''' Indexed by the 6-bit frame size code; each rate appears twice because the code's low bit
    ''' changes only the frame size.
    ''' </summary>
    Private tabBitRate() As Integer = New Integer() _
 {32, 32, 40, 40, 48, 48, 56, 56, _
  64, 64, 80, 80, 96, 96, 112, 112, _
  128, 128, 160, 160, 192, 192, 224, 224, _
  256, 256, 320, 320, 384, 384, 448, 448, _
  512, 512, 576, 576, 640, 640}

    ''' <summary>
    ''' Frame sizes in 16-bit words, one row per frame size code and one column per rate code, for
    ''' 48000, 44100 and 32000 Hz.
    ''' </summary>
    Public tableauFrame(,) As Integer = New Integer(,) _
{{64, 69, 96}, {64, 70, 96}, _
{80, 87, 120}, {80, 88, 120}, _
{96, 104, 144}, {96, 105, 144}, _
{112, 121, 168}, {112, 122, 168}, _
{128, 139, 192}, {128, 140, 192}, _
{160, 174, 240}, {160, 175, 240}, _
{192, 208, 288}, {192, 209, 288}, _
{224, 243, 336}, {224, 244, 336}, _
{256, 278, 384}, {256, 279, 384}, _
{320, 348, 480}, {320, 349, 480}, _
{384, 417, 576}, {384, 418, 576}, _
{448, 487, 672}, {448, 488, 672}, _
{512, 557, 768}, {512, 558, 768}, _
{640, 696, 960}, {640, 697, 960}, _
{768, 835, 1152}, {768, 836, 1152}, _
{896, 975, 1344}, {896, 976, 1344}, _
{1024, 1114, 1536}, {1024, 1115, 1536}, _
{1152, 1253, 1728}, {1152, 1254, 1728}, _
{1280, 1393, 1920}, {1280, 1394, 1920}}

#Region "codage"
    Public Sub setTotalFrames(ByVal inVal As Long)
        mTotalAudioSamples = inVal
        ReDim mFrameOffsets(inVal)
        ReDim mFrameLens(inVal)
        ReDim mFrameGains(inVal)
        ReDim mFrameDuration(inVal)
    End Sub

    Public Sub redimTabsAfterPass()
        mTotalAudioSamples = mCurrentSample
        ReDim Preserve mFrameOffsets(mCurrentSample)
        ReDim Preserve mFrameLens(mCurrentSample)
        ReDim Preserve mFrameGains(mCurrentSample)
        ReDim Preserve mFrameDuration(mCurrentSample)
    End Sub

    Dim p_bit As Long

    ''' <summary>
    ''' Returns the next number bits MSB-first starting at p_bit and advances p_bit, taking the
    ''' bytes up to the one holding the end position and shifting out bits past the end: 16 bits
    ''' from 0 combine bytes 0 to 2, shift right 8 and mask, giving bytes 0 and 1. Only spans of up
    ''' to three bytes are handled, which holds for reads of up to 16 bits, and the byte at the end
    ''' position is read even when it adds no bits.
    ''' </summary>
    Public Function getbits(ByVal number As Integer, ByRef p_frame() As Byte) As Integer
        Dim i_byte1 As Integer = p_bit \ 8
        Dim j_bit1 As Integer = p_bit Mod 8

        p_bit += number

        Dim i_byte2 As Integer = p_bit \ 8
        Dim j_bit2 As Integer = p_bit Mod 8


        Dim result As Integer
        If i_byte2 = i_byte1 Then
            result = p_frame(i_byte2)
        ElseIf (i_byte2 = i_byte1 + 1) Then
            result = p_frame(i_byte2 - 1) * &H100 + p_frame(i_byte2)
        Else
            result = p_frame(i_byte2 - 2) * &H10000 + p_frame(i_byte2 - 1) * &H100 + p_frame(i_byte2)
        End If

        result = result >> (8 - j_bit2)
        result = result And ((1 << number) - 1)

        Return result

    End Function

    Public Function getFrameSize(ByVal xbData() As Byte) As Long

        ' ne gère pas les fichier avec header
        Try

            ' Byte 4 holds the 2-bit rate code above the 6-bit frame size code; a byte 4 of 14
            ' (hex) gives codes 0 and 20, 192 kbps and 384 words, so 768 bytes.
            fscod = (xbData(4) And 192) >> 6
            Select Case fscod

                Case 0
                    mSampleRate = 48000
                Case 1
                    mSampleRate = 44100
                Case 2
                    mSampleRate = 32000
                Case Else
                    mSampleRate = 0
            End Select

            Dim frmsizecod As Long = (xbData(4) And 63)
            mBitRate = tabBitRate(frmsizecod)

            ' Rate code 3, a frame size code above 37 or data shorter than 5 bytes goes out of
            ' range and returns 10.
            Return tableauFrame(frmsizecod, fscod) * 2

        Catch ex As Exception
            Return 10
        End Try

    End Function

    Public Sub AnalyzeFrame(ByVal xbData() As Byte, _
    ByVal nLength As Long, ByVal inCurrentPosition As Long)

        Dim cmixlev, dsurmod, compr As Integer

        Try

            ' 6144 bytes is one frame's 1536 samples as 16-bit stereo PCM, so this is the decoded
            ' playing time in ms, 32 ms per frame at 48000 Hz; while mSampleRate is 0 the result
            ' is infinite, its conversion to Long throws, and the frame is dropped before anything
            ' is recorded.
            Dim totalBytes As Long = mTotalAudioSamples * 6144
            Dim bytesPerSecond As Double = mSampleRate * 2 * 2
            Dim seconds As Double = totalBytes / bytesPerSecond
            mDuration = seconds * 1000

            p_bit = 0

            Dim syncword As Integer = 0
            Dim surmixlev As Integer = 0

            ' The fields follow the AC-3 sync info and bit stream info order; crc1 is read only to
            ' advance p_bit.
            syncword = getbits(16, xbData)
            Dim crc1 = getbits(16, xbData)
            fscod = getbits(2, xbData)

            Dim frmsizecod As Integer = getbits(6, xbData)
            Dim bsid As Integer = getbits(5, xbData)
            Dim bsmod As Integer = getbits(3, xbData)
            Dim acmod As Integer = getbits(3, xbData)

            ' Values 5 to 7 all map to 6, and the LFE flag is not counted.
            If acmod = 0 Then mChannel = 2 ' dual mono
            If acmod = 1 Then mChannel = 1 ' mono
            If acmod = 2 Then mChannel = 2 ' stereo
            If acmod = 3 Then mChannel = 3 ' 3 front
            If acmod = 4 Then mChannel = 3 ' 2F1R
            If acmod = 5 Then mChannel = 6 ' 3F1R
            If acmod = 6 Then mChannel = 6 ' 2F2R
            If acmod = 7 Then mChannel = 6 ' 3F2R


            ' Boolean True becomes -1 in the And, so this is nonzero only for odd acmod other than
            ' 1, that is 3, 5 and 7; these optional reads keep p_bit aligned so lfeon and dialnorm
            ' come from the right bits.
            If ((acmod And 1) And (acmod <> 1)) > 0 Then
                cmixlev = getbits(2, xbData)
            End If

            If (acmod And 4) > 0 Then
                surmixlev = getbits(2, xbData)
            End If

            If (acmod = 2) Then
                dsurmod = getbits(2, xbData)
            End If

            Dim lfeon As Integer = getbits(1, xbData)
            Dim dialnorm As Integer = getbits(5, xbData)
            Dim compre As Integer = getbits(1, xbData)

            If compre > 0 Then
                compr = getbits(8, xbData)
            End If

            ' The 5-bit dialog normalization becomes the frame gain, from 0 to 31.
            mGain = dialnorm

            ' mBitRate here is the table rate getFrameSize set; it is then replaced by the mean
            ' over all frames including this one, so rates 192, 192 and 384 give 256 after the
            ' third.
            mBitrateSum += mBitRate

            If (mCurrentSample > 0) Then

                mBitRate = mBitrateSum / (mCurrentSample + 1)

            End If

            mTotalStreamSize += nLength ' longueur du fichier 
            mFrameOffsets(mCurrentSample) = inCurrentPosition
            mFrameLens(mCurrentSample) = nLength
            mFrameGains(mCurrentSample) = mGain

            ' Bytes divided by kbps / 8 gives milliseconds: 768000 bytes at 192 kbps is 32000 ms,
            ' stored as 32 s in mDuration and as this frame's end time in mFrameDuration.
            mDuration = mTotalStreamSize / (mBitRate / 8) / 1000

            mFrameDuration(mCurrentSample) = (mTotalStreamSize / (mBitRate / 8))

            mCurrentSample += 1
            If mGain < mMinGain Then mMinGain = mGain
            If mGain > mMaxGain Then mMaxGain = mGain

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
