''' <summary>
''' Parses AAC stream parameters and walks a stream's frames one call at a time. For each frame it
''' records the offset, the length, a gain value read from the frame's first bits and the start
''' time, and it keeps running totals for size, bitrate, duration and gain range. The codec fields
''' come from a two-byte decoder config (read by getSpecificFromData, by the config branch of
''' AnalyzeFrame or by writeAACHeader) or from an ADTS header. The profile, sample-rate index and
''' channel config stored there are what getAACHeader and writeAACHeader later pack into 7-byte ADTS
''' headers. setTotalFrames must size the per-frame arrays before AnalyzeFrame fills them, and
''' redimTabsAfterPass trims them to the frames actually seen.
''' </summary>
Public Class AacAnalyzer
    ''' <summary>
    ''' Holds the ADTS profile field, which is the MPEG-4 object type minus one, so values 0 to 3
    ''' index SAMPLEPROFILES directly; the default 1 is the LC entry.
    ''' </summary>
    Public _aacProfile As Integer = 1
    Public _sampleRateIndex As Integer = 0
    Public _channelConfig As Integer = 0
    Public SAMPLEPROFILES() As String = New String() {"AAC (Main)", "AAC (LC)", "AAC (SSR)", "AAC (LTP)"}
    ''' <summary>
    ''' Ordered by the 4-bit sampling frequency index, so an index read from a header is used as the
    ''' position; the 13 entries cover indexes 0 to 12, and a larger index throws.
    ''' </summary>
    Public SAMPLERATESAAC() As Integer = New Integer() {96000, 88200, 64000, 48000, 44100, 32000, 24000, 22050, 16000, 12000, 11025, 8000, 7350}
    Public mProfile As String = "AAC"
    Public mBitrateSum As Long = 0
    Public mBitRate As Integer = 128  ' in kbps
    Public mSampleRate As Integer = 44100  ' in hz
    Public mMpgVersion As Long = 0 ' 0 = mpeg1; 1 = mpeg2; 2 = mpeg2.5
    Public mChannel As Integer = 2  ' stereo
    Public mGain As Integer = 0
    Public mMinGain As Integer = 255
    Public mMaxGain As Integer = 0
    Public mTotalStreamSize As Long = 0  ' length of Data (in bytes, no id3)
    Public mDuration As Long = 0
    ''' <summary>
    ''' Per-frame tables indexed by mCurrentSample; they stay Nothing until setTotalFrames sizes
    ''' them.
    ''' </summary>
    Public mFrameOffsets() As Long
    Public mFrameLens() As Long
    Public mFrameDuration() As Long
    Public mFrameGains() As Integer
    ''' <summary>
    ''' Number of frames recorded so far, which is also the slot the next frame goes into.
    ''' </summary>
    Private mCurrentSample As Long = 0
    Private mPadding As Integer = 0
    Private mFrameLen As Integer = 0
    Public mTotalAudioSamples As Long = 0
    Public mDemuxF As String = ""

#Region "codage"
    Public Sub setTotalFrames(ByVal inVal As Long)
        mTotalAudioSamples = inVal
        ' ReDim with an upper bound of inVal gives inVal + 1 slots, 0 through inVal, and discards
        ' earlier contents.
        ReDim mFrameOffsets(inVal)
        ReDim mFrameLens(inVal)
        ReDim mFrameGains(inVal)
        ReDim mFrameDuration(inVal)
    End Sub

    Public Sub redimTabsAfterPass()
        ' Replaces the expected count with the number of frames actually analyzed; Preserve keeps
        ' the recorded entries while dropping unused slots past mCurrentSample.
        mTotalAudioSamples = mCurrentSample
        ReDim Preserve mFrameOffsets(mCurrentSample)
        ReDim Preserve mFrameLens(mCurrentSample)
        ReDim Preserve mFrameGains(mCurrentSample)
        ReDim Preserve mFrameDuration(mCurrentSample)
    End Sub

    Public Sub getSpecificFromData(ByVal number1 As Integer, ByVal number2 As Integer)
        mMpgVersion = 4

        Dim hdr As Long
        ' The two config bytes are joined into 16 bits and shifted into the top of the 64-bit
        ' Long; after each Read, the value is shifted left by the width just read so the next
        ' field takes its place.
        Dim temp As Integer = ((number1 And 255) << 8)
        Dim temp2 As Integer = number2 And 255
        hdr = (temp Or temp2)
        hdr = hdr << 48

        ' The fields are a 5-bit object type, a 4-bit rate index and a 4-bit channel config; bytes
        ' 12 10 (hex) split into 2, 4 and 2, giving profile 1 "AAC (LC)" at 44100 Hz.
        _aacProfile = functions.Read(hdr, 5) - 1
        hdr = hdr << 5
        _sampleRateIndex = functions.Read(hdr, 4)
        hdr = hdr << 4
        _channelConfig = functions.Read(hdr, 4)
        hdr = hdr << 4

        mSampleRate = SAMPLERATESAAC(_sampleRateIndex)
        ' Object types past LTP, such as 5 (HE-AAC), keep the profile name "AAC".
        If _aacProfile < SAMPLEPROFILES.Length Then mProfile = SAMPLEPROFILES(_aacProfile)
        ' The channel count is set to 2 whatever _channelConfig holds.
        mChannel = 2

        ' Each AAC frame carries 1024 samples, so frames divided by frames per second gives
        ' seconds: at 44100 Hz there are about 43.07 frames per second, so 4307 frames give 100.
        Dim framesPerSecond As Double = mSampleRate / 1024 ' so steht audiosamples
        mDuration = mTotalAudioSamples / framesPerSecond

    End Sub

    ' information ==> http://wiki.multimedia.cx/index.php?title=ADTS
    Public Sub getSpecificFromDataAAC(ByVal Header() As Byte)
        mMpgVersion = 4
        ' Byte 0 and the top four bits of byte 1 must be the 12 sync ones; the mask &HF6 also
        ' requires both layer bits to be zero while ignoring the ID and protection bits.
        If Header(0) <> &HFFS Or (Header(1) And &HF6S) <> &HF0S Then
            Throw New Exception("No ADTS Header")
        End If
        Dim length As Long = ((Header(3) And &H3) << 11) Or (Header(4) << 3) Or (Header(5) >> 5)

        ' Byte 2 holds the 2-bit profile, the 4-bit rate index and the high channel bit; the other
        ' two channel bits are the top of byte 3.
        _aacProfile = ((Header(2) And &HC0) >> 6) ' 2 bits Profile
        _sampleRateIndex = ((Header(2) And &H3C) >> 2)     ' 4 bits Sample Rate Index
        ' #            4 Private bit, read but not used
        _channelConfig = ((Header(2) And &H1) << 2) Or ((Header(3) And &HC0) >> 6)

        mSampleRate = SAMPLERATESAAC(_sampleRateIndex)
        ' Unlike the config parsers, this profile field is already the ADTS value, so no one is
        ' subtracted.
        mProfile = SAMPLEPROFILES(_aacProfile)
        mChannel = 2

    End Sub

    Public Function getSpecificFrameSizeFromAAC(ByVal Header() As Byte) As Long
        mMpgVersion = 4
        If Header(0) <> &HFFS Or (Header(1) And &HF6S) <> &HF0S Then
            Throw New Exception("No ADTS Header")
        End If
        ' Copying into Short makes s2 << 3 keep all its bits, since a shift done on a Byte value
        ' keeps only eight; bytes 3 to 5 of 00 20 E0 (hex) give 256 + 7 = 263, a length that
        ' includes the header itself.
        Dim s1, s2, s3 As Short
        s1 = Header(3)
        s2 = Header(4)
        s3 = Header(5)
        Dim length As Long = ((s1 And &H3) << 11) Or (s2 << 3) Or (s3 >> 5)
        Return length
    End Function

    Public Function AnalyzeFrame(ByVal xbData() As Byte, _
ByVal nLength As Long, ByVal inCurrentPosition As Long) As Boolean

        ' A runtime error anywhere below skips only the failing statement and execution continues,
        ' so a bad index or conversion does not stop the pass.
        On Error Resume Next
        ' An empty buffer still takes a slot: a zero-length, zero-gain frame is recorded at the
        ' current position, and the current bitrate is counted again in the sum.
        If xbData.Length < 1 Then
            mBitrateSum += mBitRate
            mTotalStreamSize += 0
            mFrameOffsets(mCurrentSample) = inCurrentPosition
            mFrameLens(mCurrentSample) = 0
            mFrameDuration(mCurrentSample) = 0
            mFrameGains(mCurrentSample) = 0
            mGain = 0
            mCurrentSample += 1
            Return 1
        End If

        ' specific infos for each frame 
        ' (begin with header byte 0x00 and length = 0x03)
        If xbData(0) = 0 And xbData.Length = 3 Then
            If xbData.Length < 3 Then
                Return 0
            End If
            mMpgVersion = 4

            Dim offset As Integer = 1
            Dim hdr As Long
            Dim temp As Integer = ((xbData(offset) And 255) << 8)
            Dim temp2 As Integer = xbData(offset + 1) And 255
            hdr = (temp Or temp2)
            hdr = hdr << 48

            _aacProfile = functions.Read(hdr, 5) - 1
            hdr = hdr << 5
            _sampleRateIndex = functions.Read(hdr, 4)
            hdr = hdr << 4
            _channelConfig = functions.Read(hdr, 4)
            hdr = hdr << 4

            mSampleRate = SAMPLERATESAAC(_sampleRateIndex)
            mProfile = SAMPLEPROFILES(_aacProfile)
            mChannel = _channelConfig

            Return 1
        End If

        mBitrateSum += mBitRate
        ' Seven bytes are added per frame for the ADTS header that getAACHeader and writeAACHeader
        ' put in front of each payload, so the size matches the written stream.
        mTotalStreamSize += (nLength + 7)

        mFrameOffsets(mCurrentSample) = inCurrentPosition
        mFrameLens(mCurrentSample) = nLength
        ' gestion de la durée d'une trame
        Dim r As Double = mSampleRate / 1024
        mDuration = mCurrentSample / r

        mGain = 0

        ' gestion du gain !

        If (nLength - 1) < 4 Then
            mGain = 0
        Else

            Dim gainLayout As Integer

            ' The bytes are copied as SByte with the same bit patterns; every use below masks
            ' them, so only the low eight bits of each take part.
            Dim signedData(xbData.Length) As SByte 'signed array
            For u As Integer = 0 To xbData.Length - 1
                If xbData(u) > &H7F Then signedData(u) = Convert.ToSByte(xbData(u) - 256) Else signedData(u) = Convert.ToSByte(xbData(u))
            Next

            gainLayout = (224 And signedData(0)) >> 5 'BitWiseTest 11100000

            Select Case gainLayout
                ' The gain is bits 7 to 14 of the frame, the lowest bit of byte 0 followed by the
                ' top seven bits of byte 1; bytes 01 90 (hex) give 128 + 72 = 200.
                Case 0 ' On ne fait pas varier le niveau ==> gain 100% 
                    ' bits /uint64 codés 7-12

                    mGain = (1 And signedData(0)) << 7 Or (&HFE And signedData(1)) >> 1

                ' Here a variable-length header must be skipped first; mode, taken from bits 1 and
                ' 2 of byte 1, decides the field widths and the fixed bit count.
                Case 1 ' On fait varier le niveau
                    ' bits /uint64 codés 13-20 20-22 23-25 26-28 29-31 32-34 35-41

                    ' mode
                    Dim mode As Integer = (&H60 And signedData(1)) >> 5 'BitWiseTest 01100000

                    ' composante normale: the offsets added below already count every bit from
                    ' the start of the frame, so the count starts at 0.
                    Dim bits As Integer = 0

                    ' unary
                    Dim gainitem As Integer
                    Dim unaryoffset As Integer

                    ' In mode 2, gainitem is the low four bits of byte 1 and unaryoffset is the
                    ' low bit of byte 2 followed by the top bit of byte 3, with 25 fixed bits;
                    ' otherwise gainitem is six bits across bytes 1 and 2, unaryoffset is bits 3
                    ' and 4 of byte 2, and 21 bits are fixed.
                    If mode = 2 Then
                        gainitem = (15 And signedData(1)) ' bitwsieTest 00001111
                        unaryoffset = (&HFE And signedData(1)) >> 1
                        unaryoffset = (&H1 And signedData(2)) << 1 Or (&H80 And signedData(3)) >> 7
                        bits += 25

                    Else
                        gainitem = (15 And signedData(1)) << 2 Or (&HC0 And signedData(2)) >> 6 'bitwsieTest 00001111 11000000
                        unaryoffset = -1
                        unaryoffset = (&H18 And signedData(2)) >> 3 'bitwsieTest 00011000
                        bits += 21

                    End If

                    ' With unaryoffset equal to 1, skipmode ends at 7 for eight short windows, so
                    ' the skip is gainitem * 8 bits; a long window has one group, gainitem bits.
                    If unaryoffset = 1 Then

                        ' Declared inside the block, so it starts at 0 on each frame and stays 0
                        ' outside mode 2.
                        Dim skipmode As Integer
                        If mode = 2 Then
                            For x As Integer = 0 To 7
                                If (unaryoffset And (1 << x)) = 0 Then skipmode += 1
                            Next
                        End If

                        Dim nskipmode As Integer = 1 + skipmode
                        Dim lenunary As Integer = gainitem * nskipmode
                        bits += lenunary

                    End If

                    ' Reads eight bits starting at bit offset bits from the frame start, first bit
                    ' highest, so gainBits ends in the range 0 to 255.
                    Dim gainBits As Integer = 0
                    For y As Integer = 0 To 7

                        Dim bytePosition As Double = (y + bits) / 8

                        ' Subtracting 0.49 before the rounding Integer conversion yields the floor
                        ' of position / 8: position 15 gives 1.875 - 0.49 = 1.385, which rounds to
                        ' 1, and position 16 gives 1.51, which rounds to 2.
                        Dim byteIndex As Integer = bytePosition - 0.49
                        Dim bitInByte As Integer = (y + bits) Mod 8
                        Dim bitShift As Integer = 7 - bitInByte
                        ' Isolates the bit at the position, moves it down to bit 0, then up to bit
                        ' 7 - y; with bits at 21 and y at 0, this is bit 2 of byte 2, placed at
                        ' bit 7.
                        Dim testbits As Integer = ((1 << bitShift) And signedData(byteIndex)) >> bitShift << (7 - y)
                        gainBits += testbits

                    Next
                    mGain = gainBits

            End Select

            ReDim signedData(0)

        End If

        mFrameGains(mCurrentSample) = mGain

        ' A rate of 0 is replaced by 44100 before it is divided into.
        If mSampleRate = 0 Then mSampleRate = 44100
        ' mFrameDuration holds the start time of the frame in milliseconds rather than its length:
        ' frame 43 at 44100 Hz is 43 / 43.07 s, about 998 ms.
        Dim tsampled As Double = mSampleRate / 1024 ' so steht audiosamples
        tsampled = mCurrentSample / tsampled
        tsampled *= 1000
        mFrameDuration(mCurrentSample) = tsampled

        ' From the third frame on, the bitrate is the average frame size times frames per second,
        ' in bits over 1024: 372 bytes per frame at 44100 Hz gives 16020 bytes per second, about
        ' 125.
        If mCurrentSample > 1 Then
            Dim ns As Double = mSampleRate / 1024
            Dim bytesPerFrame As Double = mTotalStreamSize / mCurrentSample
            Dim bytesPerSecond As Long = ns * bytesPerFrame
            mBitRate = bytesPerSecond * 8 / 1024
        End If

        mCurrentSample += 1
        ' mMinGain starts at 255 and mMaxGain at 0, so the first frame sets both.
        If mGain < mMinGain Then mMinGain = mGain
        If mGain > mMaxGain Then mMaxGain = mGain

        Return 1

    End Function

#End Region

    Public Sub writeAACHeader(ByVal chunk() As Byte, _
                              ByVal timeStamp As Integer, _
                              ByVal inDos As System.IO.BinaryWriter)

        ' Empty chunks are ignored; a chunk starting with 0 updates the fields later headers use,
        ' and any other chunk is a frame whose payload starts after its first byte.
        If chunk.Length < 1 Then Exit Sub

        Dim errormsg As String

        If chunk(0) = &H0S Then
            ' Decoder Specific Info
            If chunk.Length < 3 Then Exit Sub
            Dim off As Integer = 1
            Dim hdr As Long
            Dim temp As Integer = ((chunk(off) And 255) << 8)
            Dim temp2 As Integer = chunk(off + 1) And 255
            hdr = (temp Or temp2)
            hdr = hdr << 48

            _aacProfile = functions.Read(hdr, 5) - 1
            hdr = hdr << 5
            _sampleRateIndex = functions.Read(hdr, 4)
            hdr = hdr << 4
            _channelConfig = functions.Read(hdr, 4)
            hdr = hdr << 4

            If _aacProfile < 0 Or _aacProfile > 3 Then
                errormsg = "Unsupported AAC profile."
            End If

            If _sampleRateIndex > 12 Then
                errormsg = "Invalid AAC sample rate index."
            End If

            If _channelConfig > 6 Then
                errormsg = "Invalid AAC channel configuration."
            End If
        Else
            ' Raw ACC frame

            Dim data As Long
            ' The payload is the chunk minus its marker byte, and the 13-bit length field holds
            ' the payload plus the 7 header bytes: a 301-byte chunk writes 300 bytes and a length
            ' of 307.
            Dim length As Integer = chunk.Length - 1

            data = 0
            ' The fields add up to 56 bits, filled from the profile, rate index and channel config
            ' last parsed, or from the defaults 1, 0 and 0 if none was.
            data = functions.Write(data, 12, &HFFF)    ' 12 Sync (all ones)
            data = functions.Write(data, 1, &H0)    '  1 ID (0 == MPEG-4)
            data = functions.Write(data, 2, &H0)    '  2 Layer (0)
            data = functions.Write(data, 1, &H1)    '  1 Protection Absent
            data = functions.Write(data, 2, _aacProfile)    '  2 Profile
            data = functions.Write(data, 4, _sampleRateIndex)    '  4 Sample Rate Index
            data = functions.Write(data, 1, &H0)    '  1 Private
            data = functions.Write(data, 3, _channelConfig)    '  3 Channel Configuration
            data = functions.Write(data, 1, &H0)    '  1 Original/Home
            data = functions.Write(data, 1, &H0)    '  1 Copyright Stream
            data = functions.Write(data, 1, &H0)    '  1 Copyright Start
            data = functions.Write(data, 1, &H0)    '  1 Frame Length (MSB)
            data = functions.Write(data, 13, 7 + length)    ' 13 Frame Length (remaining)
            data = functions.Write(data, 11, &H7FF)    ' 11 Buffer Fullness (?)
            data = functions.Write(data, 2, &H0)    '  2 Number of Data Blocks (-1)

            Try
                Dim tableau(7) As Byte
                ' GetBytes gives the eight bytes of the Long; after the reverse on little-endian
                ' hosts they run most significant first, so writing from index 1 drops the unused
                ' top byte and leaves the 7-byte header. An IOException from either write ends the
                ' call without reaching the caller.
                tableau = BitConverter.GetBytes(data)
                If BitConverter.IsLittleEndian Then Array.Reverse(tableau)
                inDos.Write(tableau, 1, 7)
                inDos.Write(chunk, 1, length)
            Catch ex As IO.IOException
            End Try

        End If

    End Sub

    ''' <summary>
    ''' inLength is the payload length without the header.
    ''' </summary>
    Public Function getAACHeader(ByVal inLength As Long) As Byte()
        Dim length As Integer = inLength
        Dim data As Long
        data = 0
        data = functions.Write(data, 12, &HFFF)    ' 12 Sync (all ones)
        data = functions.Write(data, 1, &H0)    '  1 ID (0 == MPEG-4)
        data = functions.Write(data, 2, &H0)    '  2 Layer (0)
        data = functions.Write(data, 1, &H1)    '  1 Protection Absent
        data = functions.Write(data, 2, _aacProfile)    '  2 Profile
        data = functions.Write(data, 4, _sampleRateIndex)    '  4 Sample Rate Index
        data = functions.Write(data, 1, &H0)    '  1 Private
        data = functions.Write(data, 3, _channelConfig)    '  3 Channel Configuration
        data = functions.Write(data, 1, &H0)    '  1 Original/Home
        data = functions.Write(data, 1, &H0)    '  1 Copyright Stream
        data = functions.Write(data, 1, &H0)    '  1 Copyright Start
        data = functions.Write(data, 1, &H0)    '  1 Frame Length (MSB)
        data = functions.Write(data, 13, 7 + length)    ' 13 Frame Length (remaining)
        data = functions.Write(data, 11, &H7FF)    ' 11 Buffer Fullness (?)
        data = functions.Write(data, 2, &H0)    '  2 Number of Data Blocks (-1)

        Dim tableau(7) As Byte
        Try
            ' All eight bytes are returned most significant first, so the header is at indexes 1
            ' to 7, and index 0 is the unused top byte the caller has to skip.
            tableau = BitConverter.GetBytes(data)
            If BitConverter.IsLittleEndian Then Array.Reverse(tableau)
            Return tableau
        Catch ex As IO.IOException
            Return tableau
        End Try

    End Function

    ''' <summary>
    ''' Rates not listed fall through and return 0, the same as 96000.
    ''' </summary>
    Public Function getIndexFromSampleRate(ByVal rate As Integer) As Integer

        ' Each index returned is the position of that rate in SAMPLERATESAAC, so the two map back
        ' and forth for the listed rates.
        Select Case rate
            Case 96000
                Return 0
            Case 88200
                Return 1
            Case 64000
                Return 2
            Case 48000
                Return 3
            Case 44100
                Return 4
            Case 32000
                Return 5
            Case 24000
                Return 6
            Case 22050
                Return 7
            Case 16000
                Return 8
            Case 12000
                Return 9
            Case 11025
                Return 10
            Case 8000
                Return 11
            Case 7350
                Return 12
        End Select

    End Function


End Class
