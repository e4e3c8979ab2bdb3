''' <summary>
''' Reads a fixed-layout PCM WAV header, then records offset, length, peak level and cumulative play
''' time for each data block. analyzeHeader must run first. It accepts only 2-channel 16-bit data,
''' sizes the tables for 20 ms frames and resets the byte total. AnalyzeFrame is then called once
''' per block, and redimTabsAfterPass trims the tables.
''' </summary>
Public Class wav
    Public mProfile As String = "WAV"
    Public mBitrateSum As Long = 0
    Public mBitRate As Integer = 0
    Public mSampleRate As Integer = 0
    Public mMpgVersion As Long = 0
    Public mChannel As Integer = 0
    Public mGain As Integer = 0
    Public mMinGain As Integer = 255
    Public mMaxGain As Integer = 0
    Public mTotalStreamSize As Long = 0
    Public mDuration As Long = 0
    Public mFrameOffsets As Long()
    Public mFrameLens As Long()
    Public mFrameDuration As Long()
    Public mFrameGains As Integer()
    Private mCurrentSample As Long = 0
    Private mPadding As Integer = 0
    Private mFrameLen As Integer = 0
    Public mTotalAudioSamples As Long = 0
    Public mDemuxF As String = ""
    Private m_lBufferSize As Long = 131072
    Public mFrameBytes As Long = 0
    Public mBitsPerSample As Long
    Public mChunkSize As Long
    Public nAvgBytesPerSec As Long
    Public nBlockAlign As Integer
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Sub setTotalFrames(ByVal inVal As Long)
        mTotalAudioSamples = inVal
        ReDim mFrameOffsets(inVal)
        ReDim mFrameLens(inVal)
        ReDim mFrameGains(inVal)
        ReDim mFrameDuration(inVal)
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Sub redimTabsAfterPass()
        mTotalAudioSamples = mCurrentSample
        ReDim Preserve mFrameOffsets(mCurrentSample)
        ReDim Preserve mFrameLens(mCurrentSample)
        ReDim Preserve mFrameGains(mCurrentSample)
        ReDim Preserve mFrameDuration(mCurrentSample)
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function analyzeHeader(ByVal myHeader() As Byte, ByVal val As Long, ByVal TotalSize As Long) As Boolean
        analyzeHeader = True
        'analyze WAV header
        Dim Tmp4Bytes() As Byte = New Byte(3) {}
        Dim Tmp2Bytes() As Byte = New Byte(1) {}
        ' myHeader must hold at least 30 bytes; with no Catch here, a shorter array throws to the
        ' caller.
        Array.Copy(myHeader, 11, Tmp4Bytes, 0, 4)
        mChunkSize = BitConverter.ToInt32(Tmp4Bytes, 0)
        Dim SubChunk1Size As Long = myHeader(15)
        mChannel = myHeader(17)
        Array.Copy(myHeader, 19, Tmp4Bytes, 0, 4)
        mSampleRate = BitConverter.ToInt32(Tmp4Bytes, 0)
        Array.Copy(myHeader, 23, Tmp4Bytes, 0, 4)
        nAvgBytesPerSec = BitConverter.ToInt32(Tmp4Bytes, 0)
        nBlockAlign = myHeader(27)
        mBitsPerSample = myHeader(29)
        ' Gives kbps: 2 × 16 × 44.1 = 1411.2, stored as 1411.
        mBitRate = mChannel * mBitsPerSample * (mSampleRate / 1000)
        If mChannel = 2 And mBitsPerSample = 16 And mSampleRate > 0 Then
            ' At 44100 Hz this gives 1764 samples, so mFrameBytes is 3528 bytes, or 20 ms; rates
            ' below 13 round FrameSize to 0 and fail.
            Dim FrameSize As Integer = CLng(mSampleRate) * mChannel / 50
            If FrameSize <= 0 Then
                Return False
            End If
            analyzeHeader = True
            ' Example: TotalSize 1,764,044 leaves 1,764,000 data bytes, which is 500 frames and 10
            ' s; setTotalFrames then replaces mTotalAudioSamples with frameCount.
            mTotalStreamSize = TotalSize - 44
            mTotalAudioSamples = mTotalStreamSize / 32768
            mFrameBytes = FrameSize * 2
            Dim frameCount As Long = mTotalStreamSize / mFrameBytes
            mDuration = mTotalStreamSize / (CLng(mSampleRate) * mChannel * mBitsPerSample / 8)
            setTotalFrames(frameCount)
            mTotalStreamSize = 0
        Else
            analyzeHeader = False
        End If
    End Function
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function AnalyzeFrame(ByVal xbData() As Byte, ByVal nLength As Long, ByVal inCurrentPosition As Long) As Boolean
        Try
            mTotalStreamSize += nLength
            mFrameOffsets(mCurrentSample) = inCurrentPosition
            mFrameLens(mCurrentSample) = nLength
            ' mGain still holds the previous block's peak here, so the first row gets 0.
            mFrameGains(mCurrentSample) = mGain
            Dim dbTotalStreamSize As Double = mTotalStreamSize
            dbTotalStreamSize = dbTotalStreamSize / ((mSampleRate * mChannel * mBitsPerSample) / 8)
            mDuration = mTotalStreamSize / (mSampleRate * mChannel * mBitsPerSample / 8)
            ' Cumulative milliseconds: one 3528-byte block at 176,400 bytes per second gives 20.
            mFrameDuration(mCurrentSample) = dbTotalStreamSize * 1000
            mCurrentSample += 1
            mGain = 0
            Dim i As Integer
            Dim sample As Integer
            Dim myGain As Integer = 0
            ' Reads byte 1, then every 4 × mChannel bytes, as signed values, so the peak lies in
            ' 0–128.
            For i = 1 To xbData.Length - 1 - 1 Step 4 * mChannel
                If xbData(i) > 127 Then
                    sample = Convert.ToSByte(xbData(i) - 256)
                Else
                    sample = Convert.ToSByte(xbData(i))
                End If
                myGain = Math.Abs(sample)
                If myGain > mGain Then
                    mGain = myGain
                End If
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
