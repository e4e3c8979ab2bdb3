''' <summary>
''' The texts of the user interface, read from lang\&lt;name&gt;.lng beside the program: one
''' "index=text" per line.
''' </summary>
Public Module language
    Private mTexts As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' The text at index in the language loaded last, or "" when it has none.
    ''' </summary>
    Public Function Langue(ByVal index As Integer) As String
        Dim text As String = ""
        mTexts.TryGetValue(index, text)
        Return text
    End Function

    Public Sub LoadLangue(ByVal name As String)
        Dim path As String = Application.StartupPath & "\lang\" & name & ".lng"
        If Not IO.File.Exists(path) Then Exit Sub
        mTexts.Clear()
        For Each line As String In IO.File.ReadAllLines(path, System.Text.Encoding.UTF8)
            Dim at As Integer = line.IndexOf("=")
            If at > 0 AndAlso IsNumeric(line.Substring(0, at)) Then
                mTexts(CInt(line.Substring(0, at))) = line.Substring(at + 1).Replace("\n", vbCrLf)
            End If
        Next
    End Sub
End Module
