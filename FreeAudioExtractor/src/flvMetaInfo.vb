''' <summary>
''' The onMetaData values of an FLV file, as flvMetaDataReader.getFlvMetaInfo reads them.
''' </summary>
Public Class flvMetaInfo
    ''' <summary>
    ''' The fields are ReadOnly, so the constructor is the only place they are set and an instance
    ''' never changes after it is built.
    ''' </summary>
    Public ReadOnly HasMetadata As Boolean
    Public ReadOnly Duration As Double
    Public ReadOnly CanSeekToEnd As Double
    Public ReadOnly FrameRate As Double
    Public ReadOnly VideoDataRate As Double
    Public ReadOnly AudioDataRate As Double
    Public ReadOnly FileSize As Double
    Public ReadOnly CreationDate As DateTime

    Public Sub New(ByVal hasMetadata As Boolean, ByVal duration As Double, ByVal canSeekToEnd As Double, ByVal frameRate As Double, _
                   ByVal videoDataRate As Double, ByVal audioDataRate As Double, ByVal fileSize As Double, ByVal creationDate As DateTime)
        ' Me. is needed here because each parameter has its field's name, and the parameter would
        ' hide the field otherwise.
        Me.HasMetadata = hasMetadata
        Me.Duration = duration
        Me.CanSeekToEnd = canSeekToEnd
        Me.FrameRate = frameRate
        Me.VideoDataRate = videoDataRate
        Me.AudioDataRate = audioDataRate
        Me.FileSize = fileSize
        Me.CreationDate = creationDate
    End Sub
End Class
