''' <summary>
''' The 128-byte ID3v1.1 tag at the end of a file: "TAG", title, artist and album of 30 bytes,
''' year of 4, comment of 28, a zero byte, the track number and the genre number. Update writes
''' the fields over an existing tag or appends a new one.
''' </summary>
Public Class id3v1
    Public Enum FrameTypes
        Title
        Artist
        Album
        Year
        Comment
        Track
        Genre
    End Enum

    Private mFileName As String
    ''' <summary>
    ''' Holds one entry per FrameTypes value, so the Item property never meets a missing key.
    ''' </summary>
    Private mFields As New Dictionary(Of FrameTypes, String)
    Private mTagExists As Boolean

    Public Sub New(ByVal fileName As String)
        mFileName = fileName
        ' Every field starts as "", so a file with no tag reads as empty fields that Update can
        ' still write.
        For Each frame As FrameTypes In [Enum].GetValues(GetType(FrameTypes))
            mFields(frame) = ""
        Next
        Dim tag() As Byte = readTag()
        If tag Is Nothing Then Exit Sub
        mTagExists = True
        mFields(FrameTypes.Title) = getText(tag, 3, 30)
        mFields(FrameTypes.Artist) = getText(tag, 33, 30)
        mFields(FrameTypes.Album) = getText(tag, 63, 30)
        mFields(FrameTypes.Year) = getText(tag, 93, 4)
        mFields(FrameTypes.Comment) = getText(tag, 97, 28)
        ' A zero byte 125 followed by a nonzero byte 126 marks a track number; otherwise both
        ' bytes belong to the comment and Track stays "".
        If tag(125) = 0 AndAlso tag(126) <> 0 Then mFields(FrameTypes.Track) = tag(126).ToString
        mFields(FrameTypes.Genre) = tag(127).ToString
    End Sub

    Public ReadOnly Property TagExists() As Boolean
        Get
            Return mTagExists
        End Get
    End Property

    Default Public Property Item(ByVal frame As FrameTypes) As String
        Get
            Return mFields(frame)
        End Get
        Set(ByVal value As String)
            ' Nothing becomes "", so Update always has a string to encode or pass to Val.
            mFields(frame) = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The last 128 bytes when they start with "TAG", else Nothing.
    ''' </summary>
    Private Function readTag() As Byte()
        Using fs As New IO.FileStream(mFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            ' Files under 128 bytes cannot hold a tag.
            If fs.Length < 128 Then Return Nothing
            Dim tag(127) As Byte
            fs.Seek(-128, IO.SeekOrigin.End)
            fs.Read(tag, 0, 128)
            ' 84, 65 and 71 are the character codes of "T", "A" and "G".
            If tag(0) <> 84 Or tag(1) <> 65 Or tag(2) <> 71 Then Return Nothing
            Return tag
        End Using
    End Function

    Private Shared Function getText(ByVal tag() As Byte, ByVal offset As Integer, ByVal length As Integer) As String
        ' Code page 28591 maps one byte to one character; the text stops at the first zero byte
        ' and is trimmed, so "Song" padded with zeros gives "Song".
        Return Text.Encoding.GetEncoding(28591).GetString(tag, offset, length).Split(Chr(0))(0).Trim()
    End Function

    Private Shared Sub putText(ByVal tag() As Byte, ByVal offset As Integer, ByVal length As Integer, ByVal value As String)
        Dim bytes() As Byte = Text.Encoding.GetEncoding(28591).GetBytes(value)
        ' Longer values are cut to length; shorter ones leave the zeros of the new array as
        ' padding.
        Array.Copy(bytes, 0, tag, offset, Math.Min(bytes.Length, length))
    End Sub

    Public Sub Update()
        Dim tag(127) As Byte
        tag(0) = 84 '"T"
        tag(1) = 65 '"A"
        tag(2) = 71 '"G"
        putText(tag, 3, 30, mFields(FrameTypes.Title))
        putText(tag, 33, 30, mFields(FrameTypes.Artist))
        putText(tag, 63, 30, mFields(FrameTypes.Album))
        putText(tag, 93, 4, mFields(FrameTypes.Year))
        putText(tag, 97, 28, mFields(FrameTypes.Comment))
        ' Val("12") gives 12, "300" is clamped to 255, and blank or non-numeric text gives 0.
        tag(126) = CByte(Math.Min(255, Math.Max(0, Val(mFields(FrameTypes.Track)))))
        ' 255 is "no genre".
        tag(127) = If(mFields(FrameTypes.Genre) = "", CByte(255), CByte(Math.Min(255, Math.Max(0, Val(mFields(FrameTypes.Genre))))))
        Using fs As New IO.FileStream(mFileName, IO.FileMode.Open, IO.FileAccess.ReadWrite)
            ' An existing tag is overwritten in place, otherwise the tag is appended; setting
            ' mTagExists afterwards makes a second Update overwrite rather than append again.
            If mTagExists Then
                fs.Seek(-128, IO.SeekOrigin.End)
            Else
                fs.Seek(0, IO.SeekOrigin.End)
            End If
            fs.Write(tag, 0, 128)
        End Using
        mTagExists = True
    End Sub
End Class
