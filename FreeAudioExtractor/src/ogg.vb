''' <summary>
''' Carries the same public fields and table-sizing methods as the mp3 and wav classes, but its
''' AnalyzeFrame returns True without reading the buffer or changing any field. As a result, nothing
''' in this class fills the tables or the totals.
''' </summary>
Public Class ogg
    Public mProfile As String = "OGG"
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
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Sub setTotalFrames(ByVal inVal As Long)
        ' There is no cap here: n gives n + 1 slots per table, and earlier contents are discarded.
        mTotalAudioSamples = inVal
        ReDim mFrameOffsets(inVal)
        ReDim mFrameLens(inVal)
        ReDim mFrameGains(inVal)
        ReDim mFrameDuration(inVal)
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Sub redimTabsAfterPass()
        ' mCurrentSample never advances in this class, so this leaves one slot in each table.
        mTotalAudioSamples = mCurrentSample
        ReDim Preserve mFrameOffsets(mCurrentSample)
        ReDim Preserve mFrameLens(mCurrentSample)
        ReDim Preserve mFrameGains(mCurrentSample)
        ReDim Preserve mFrameDuration(mCurrentSample)
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Function AnalyzeFrame(ByVal xbData() As Byte, ByVal nLength As Long, ByVal inCurrentPosition As Long) As Boolean
        Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
