''' <summary>
''' Reads a source file's own tags (ID3v2 or ID3v1, WMA, FLAC, OGG...) through BASS's tag add-on.
''' A field the file lacks leaves the caller's value as it is.
''' </summary>
Public Class bassTagRet
    Public Sub getTag(ByVal demuxer As Object, ByVal fileName As String, ByRef album As String, ByRef artist As String, _
                      ByRef comment As String, ByRef genre As String, ByRef title As String, ByRef track As String, ByRef year As String)
        Dim tags As Un4seen.Bass.AddOn.Tags.TAG_INFO = Un4seen.Bass.AddOn.Tags.BassTags.BASS_TAG_GetFromFile(fileName)
        If tags Is Nothing Then Exit Sub
        If tags.album <> "" Then album = tags.album
        If tags.artist <> "" Then artist = tags.artist
        If tags.comment <> "" Then comment = tags.comment
        If tags.genre <> "" Then genre = tags.genre
        If tags.title <> "" Then title = tags.title
        If tags.track <> "" Then track = tags.track
        If tags.year <> "" Then year = tags.year
    End Sub
End Class
