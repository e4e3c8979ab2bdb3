''' <summary>
''' The caller supplies each frame's gain and position; no audio bytes are parsed.
''' </summary>
Public Class wma
    Public mProfile As String = "WMA"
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
        ' ReDim takes an upper bound, so each table gets inVal + 1 slots. This must run before
        ' AnalyzeFrame, or the table writes throw and AnalyzeFrame returns False.
        mTotalAudioSamples = inVal
        ReDim mFrameOffsets(inVal)
        ReDim mFrameLens(inVal)
        ReDim mFrameGains(inVal)
        ReDim mFrameDuration(inVal)
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Sub redimTabsAfterPass()
        ' mCurrentSample is the last index passed plus one, so after frames 0 to 9 each table
        ' keeps 11 slots, the last one left at zero.
        mTotalAudioSamples = mCurrentSample
        ReDim Preserve mFrameOffsets(mCurrentSample)
        ReDim Preserve mFrameLens(mCurrentSample)
        ReDim Preserve mFrameGains(mCurrentSample)
        ReDim Preserve mFrameDuration(mCurrentSample)
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Public Function AnalyzeFrame(ByVal inGain As Long, ByVal inDuration As Long, ByVal inPosi As Long, ByVal index As Long) As Boolean
        Try
            ' Adding zero leaves the running totals unchanged, so mTotalStreamSize and mDuration
            ' keep their initial zeros, and offsets and lengths are stored as zero.
            mBitrateSum += 0
            mTotalStreamSize += 0
            ' An index past the table bounds throws here, before anything is written for that
            ' frame.
            mFrameOffsets(index) = 0
            mFrameLens(index) = 0
            mFrameGains(index) = inGain
            mFrameDuration(index) = inPosi
            ' The count follows the last index given, not the number of calls, so an out-of-order
            ' final call shortens the trimmed tables.
            mCurrentSample = index + 1
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
