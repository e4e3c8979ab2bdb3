' Reads an FLV file's onMetaData block at fixed byte offsets and returns its values as a
' flvMetaInfo. getFlvMetaInfo looks for the onMetaData name at byte 27 and then at 138. It then
' reads six doubles in order and a creation date string; getNextDouble and byteArrayToDouble do
' the seeking and byte reversal. Any read error is swallowed, and the values read so far are
' returned.
Imports System.IO
Public Class flvMetaDataReader
    Public Shared Function getFlvMetaInfo(ByRef path As String) As flvMetaInfo
        If File.Exists(path) = False Then
            Throw New Exception("File '" & path & "' doesn't exist for flvMetaDataReader.getFlvMetaInfo(path)")
        End If

        Dim hasMetadata As Boolean = False
        Dim duration As Double = 0
        Dim CanSeek As Double = 0
        Dim Framerate As Double = 0
        Dim videoDataRate As Double = 0
        Dim AudioDataRate As Double = 0
        Dim Filesize As Double = 0
        Dim CreationDate As DateTime = Nothing

        Dim readFileStream As FileStream = New FileStream(path, FileMode.Open, FileAccess.Read)

        Try
            ' Holds 11 bytes but only 10 are read. Mid keeps the first 10 characters, so the zero
            ' in the last slot is dropped before the comparison.
            Dim arr(10) As Byte

            'Onmetadata
            readFileStream.Seek(27, SeekOrigin.Begin)
            Dim readInt As Integer = readFileStream.Read(arr, 0, 10)
            Dim readstr = Mid(Trim(byteArrayToString(arr)), 1, 10)

            If readstr <> "onMetaData" Then
                readFileStream.Seek(138, SeekOrigin.Begin)
                readInt = readFileStream.Read(arr, 0, 10)
                readstr = Mid(Trim(byteArrayToString(arr)), 1, 10)
            End If

            If readstr = "onMetaData" Then
                hasMetadata = True

                'The duration property
                duration = getNextDouble(readFileStream, 16, 8)
                CanSeek = getNextDouble(readFileStream, 8, 8)
                Framerate = getNextDouble(readFileStream, 9, 8)
                videoDataRate = getNextDouble(readFileStream, 16, 8)
                AudioDataRate = getNextDouble(readFileStream, 16, 8)
                Filesize = getNextDouble(readFileStream, 12, 8)
                ' Skips 17 bytes from the current position, then reads 24 bytes of date text into
                ' a 25-byte array.
                readFileStream.Seek(17, SeekOrigin.Current)
                Dim arr2(24) As Byte
                readInt = readFileStream.Read(arr2, 0, 24)

                Dim readstr2 = byteArrayToString(arr2)
                readstr2 = readstr2.Substring(4) 'remove the initial \n

                ' Rejoins, with spaces, characters 0 to 5, then 16 to 19, then 7 to 14 of the text
                ' left after the first four are removed.
                readstr2 = readstr2.Substring(0, 6) & " " & readstr2.Substring(16, 4) & " " & readstr2.Substring(7, 8)

                'Sat Sep 22 14:15:12.830 2007
                '123456789012345678901234567

                Try
                    ' TryParse does not throw on text it cannot read; it returns False and sets
                    ' CreationDate to DateTime.MinValue.
                    DateTime.TryParse(readstr2, CreationDate)
                Catch ex As Exception
                    Try
                        CreationDate = CDate(readstr2)
                    Catch ex2 As Exception

                    End Try
                End Try
            End If

        Catch ex As Exception
        Finally
            ' Runs after any error, which the empty Catch discards, so the caller gets whatever
            ' was read before it.
            readFileStream.Close()

        End Try

        Return New flvMetaInfo(hasMetadata, duration, CanSeek, Framerate, videoDataRate, AudioDataRate, Filesize, CreationDate)

    End Function

    ''' <summary>
    ''' Moves offset bytes forward from the current position and reads length bytes. Every call
    ''' passes 8, and the bytes are reversed so a big-endian value reads correctly on a
    ''' little-endian machine.
    ''' </summary>
    Private Shared Function getNextDouble(ByVal fileStream As FileStream, ByVal offset As Integer, ByVal length As Integer) As Double
        fileStream.Seek(offset, SeekOrigin.Current)
        Dim arr(length - 1) As Byte
        Dim readInt As Integer = fileStream.Read(arr, 0, length)
        Return byteArrayToDouble(arr, True)
    End Function

    Private Shared Function byteArrayToString(ByRef bytes() As Byte) As String
        Dim str As String = String.Empty
        ' Each byte becomes the character with the same code, so zero bytes stay in the string as
        ' null characters.
        For Each chr As Byte In bytes
            str &= Convert.ToChar(chr).ToString
        Next
        Return str
    End Function

    Private Shared Function byteArrayToDouble(ByRef bytes() As Byte, ByVal readInReverse As Boolean) As Double
        ' Any length other than 8 throws. The reversal changes the caller's array in place.
        If bytes.Length <> 8 Then
            Throw New Exception("Bytes must be exactly 8 in length")
        Else
            If readInReverse Then
                Array.Reverse(bytes)
            End If
            Return BitConverter.ToDouble(bytes, 0)
        End If
    End Function

End Class
