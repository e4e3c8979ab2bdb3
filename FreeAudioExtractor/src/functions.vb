''' <summary>
''' The program's shared state, the bit reader and writer of the AAC headers, the INI settings
''' and small helpers used across the forms, the soundfiles and the demuxers.
''' </summary>
Public Module functions
    Public myMain As main
    ''' <summary>
    ''' One soundfiles per row of ListViewFile, at the same index as the row and as
    ''' main.ProgressBars.
    ''' </summary>
    Public fileList As New List(Of soundfiles)
    Public filesToAdd As New List(Of String)
    Public isADDING As Boolean = False
    Public cancelAdder As Boolean = False
    Public ValFramesScanned As Long = 0
    Public _SelectTRACK As Integer = 0
    ''' <summary>
    ''' Index of ToolStripComboFormat: 0 stream copy, 1 Mp3, 2 Wav, 3 Ogg, 4 Flac, 5 Wma.
    ''' </summary>
    Public mOutSelectedFormat As Integer = 0
    Public mlameFound As Boolean = False
    Public mlamePath As String = ""
    Public mOutputPath As String = ""
    Public mFlacQuality As Integer = 5
    Public mp3ParamsStructure As mp3Parameters = New mp3Parameters With {.mMP3BITRATE = 192, .mMP3CHANNEL = 1, .mMP3ORIGINAL = True, .mMP3Method = 4, .mMP3MAXBITRATE = 320, .mMP3QUALITY = 2, .mMP3VBRQUALITY = 4, .mMP3FREQUENCY = 0, .mMP3VBRHEADER = True}
    Public oggParamsStructure As oggParameters = New oggParameters With {.mOGGCHANNEL = 2, .mOGGBITRATE = 128, .mOGGFREQUENCY = 44100, .mOGGQUALITYRATE = 5, .mOGGVBR = True, .mOGGQUALITY = True, .mOGGMINBITRATE = 64, .mOGGMAXBITRATE = 256}
    Public wmaParamsStructure As wmaParameters = New wmaParameters With {.mBITRATE = 128, .mFREQUENCY = 44100}
    Public audioEnumCodecs As codecDetails
    Private mIniPath As String

    Public Delegate Sub StatBtnDelegate(ByVal value As Boolean)

    ''' <summary>
    ''' LAME settings: bitrate and maximum in kbps, channel mode 0 stereo, 1 joint stereo, 2 dual,
    ''' 3 mono, quality and VBR quality 0 (best) to 9, frequency 0 keeps the source's.
    ''' </summary>
    Public Structure mp3Parameters
        Dim mMP3BITRATE As Integer
        Dim mMP3CHANNEL As Integer
        Dim mMP3CRC As Boolean
        Dim mMP3COPYRIGHT As Boolean
        Dim mMP3ORIGINAL As Boolean
        Dim mMP3Private As Boolean
        Dim mMP3VBR As Boolean
        Dim mMP3Method As Integer
        Dim mMP3MAXBITRATE As Integer
        Dim mMP3QUALITY As Integer
        Dim mMP3VBRQUALITY As Integer
        Dim mMP3FREQUENCY As Integer
        Dim mMP3VBRHEADER As Boolean
    End Structure

    ''' <summary>
    ''' Vorbis settings: bitrates in kbps, quality rate 0 to 10, used when mOGGQUALITY is set.
    ''' </summary>
    Public Structure oggParameters
        Dim mOGGCHANNEL As Integer
        Dim mOGGBITRATE As Integer
        Dim mOGGFREQUENCY As Integer
        Dim mOGGQUALITYRATE As Integer
        Dim mOGGVBR As Boolean
        Dim mOGGQUALITY As Boolean
        Dim mOGGMINBITRATE As Integer
        Dim mOGGMAXBITRATE As Integer
    End Structure

    Public Structure wmaParameters
        Dim mBITRATE As Integer
        Dim mFREQUENCY As Integer
    End Structure

    Public Structure xRect
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' The top n bits of hdr; the caller shifts hdr left by n after each read.
    ''' </summary>
    Public Function Read(ByVal hdr As Long, ByVal n As Integer) As Integer
        Return CInt((hdr >> (64 - n)) And ((1L << n) - 1))
    End Function

    ''' <summary>
    ''' Shifts data left by n bits and puts the low n bits of value in their place.
    ''' </summary>
    Public Function Write(ByVal data As Long, ByVal n As Integer, ByVal value As Long) As Long
        Return (data << n) Or (value And ((1L << n) - 1))
    End Function

    ''' <summary>
    ''' 75 gives "01:15"; an hour or more gives "1:02:03".
    ''' </summary>
    Public Function timeToString(ByVal seconds As Double) As String
        Dim t As TimeSpan = TimeSpan.FromSeconds(Math.Max(0, Math.Floor(seconds)))
        If t.TotalHours >= 1 Then
            Return String.Format("{0}:{1:00}:{2:00}", Math.Floor(t.TotalHours), t.Minutes, t.Seconds)
        End If
        Return String.Format("{0:00}:{1:00}", t.Minutes, t.Seconds)
    End Function

    ''' <summary>
    ''' The output folder of the settings, or the source's own folder (the documents folder for a
    ''' track extracted into the temporary folder), with its trailing separator.
    ''' </summary>
    Public Function GetCorrectOutputPath(ByVal sourceFile As String) As String
        Dim outPath As String = mOutputPath
        If outPath = "" OrElse Not IO.Directory.Exists(outPath) Then
            outPath = IO.Path.GetDirectoryName(IO.Path.GetFullPath(sourceFile))
            If sourceFile.StartsWith(getTempPathGeek()) Then outPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If
        If Not outPath.EndsWith(IO.Path.DirectorySeparatorChar) Then outPath = outPath & IO.Path.DirectorySeparatorChar
        Return outPath
    End Function

    ''' <summary>
    ''' The program's temporary folder, GIKTEMP under the temp path, created when missing.
    ''' </summary>
    Public Function getTempPathGeek() As String
        Dim pdirtemp As String = IO.Path.GetTempPath()
        If Right(pdirtemp, 1) <> "\" Then
            pdirtemp = pdirtemp & "\GIKTEMP\"
        Else
            pdirtemp = pdirtemp & "GIKTEMP\"
        End If
        If Not IO.Directory.Exists(pdirtemp) Then IO.Directory.CreateDirectory(pdirtemp)
        Return pdirtemp
    End Function

    ''' <summary>
    ''' Opens a page or a folder with the system's handler; returns 0 when that fails.
    ''' </summary>
    Public Function ShellExecLaunchFile(ByVal url As String, ByVal args As String, ByVal dir As String) As Long
        Try
            Dim info As New ProcessStartInfo(url, args)
            info.UseShellExecute = True
            If dir <> "" Then info.WorkingDirectory = dir
            Process.Start(info)
            Return 1
        Catch ex As Exception
            ' Mono's shell execute does not reach the desktop's handler: ask xdg-open directly.
            Try
                Process.Start("xdg-open", """" & url & """")
                Return 1
            Catch
                Return 0
            End Try
        End Try
    End Function

#Region "INI"
    ''' <summary>
    ''' The settings file, in the user's application data folder.
    ''' </summary>
    Public Sub getDefaultIniPath()
        Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "FreeAudioExtractor")
        If Not IO.Directory.Exists(folder) Then IO.Directory.CreateDirectory(folder)
        mIniPath = IO.Path.Combine(folder, "FreeAudioExtractor.ini")
    End Sub

    ''' <summary>
    ''' The value of key in [section], or "" when either is missing.
    ''' </summary>
    Public Function LireINI(ByVal section As String, ByVal key As String) As String
        If mIniPath Is Nothing Then getDefaultIniPath()
        If Not IO.File.Exists(mIniPath) Then Return ""
        Dim inSection As Boolean = False
        For Each line As String In IO.File.ReadAllLines(mIniPath)
            If line.StartsWith("[") Then
                inSection = String.Equals(line.Trim(), "[" & section & "]", StringComparison.OrdinalIgnoreCase)
            ElseIf inSection AndAlso line.Contains("=") AndAlso String.Equals(line.Substring(0, line.IndexOf("=")).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                Return line.Substring(line.IndexOf("=") + 1)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Sets key in [section], replacing its line or adding it, and the section when needed.
    ''' </summary>
    Public Sub EcrireINI(ByVal section As String, ByVal key As String, ByVal value As String)
        If mIniPath Is Nothing Then getDefaultIniPath()
        Dim lines As New List(Of String)
        If IO.File.Exists(mIniPath) Then lines.AddRange(IO.File.ReadAllLines(mIniPath))
        Dim sectionAt As Integer = -1
        Dim insertAt As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            If lines(i).StartsWith("[") Then
                If sectionAt >= 0 Then Exit For
                If String.Equals(lines(i).Trim(), "[" & section & "]", StringComparison.OrdinalIgnoreCase) Then
                    sectionAt = i
                    insertAt = i + 1
                End If
            ElseIf sectionAt >= 0 AndAlso lines(i).Contains("=") Then
                If String.Equals(lines(i).Substring(0, lines(i).IndexOf("=")).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    lines(i) = key & "=" & value
                    IO.File.WriteAllLines(mIniPath, lines)
                    Exit Sub
                End If
                insertAt = i + 1
            End If
        Next
        If sectionAt < 0 Then
            lines.Add("[" & section & "]")
            insertAt = lines.Count
        End If
        lines.Insert(insertAt, key & "=" & value)
        IO.File.WriteAllLines(mIniPath, lines)
    End Sub

    Private Function readParam(ByVal key As String, ByVal byDefault As Object) As Object
        Dim mvalue As String = LireINI("PARAMETERS", key)
        If mvalue = "" Then Return byDefault
        If TypeOf byDefault Is Boolean Then Return CBool(mvalue)
        If TypeOf byDefault Is String Then Return mvalue
        Return CInt(Val(mvalue))
    End Function

    ''' <summary>
    ''' Reads the language, the output format and folder and the encoder settings;
    ''' each missing key keeps its default.
    ''' </summary>
    Public Sub retrieveCONFIGURATION()
        Dim mLangue As String = LireINI("LANGUE", "VALUE")
        If mLangue = "" Then mLangue = "English"
        LoadLangue(mLangue)
        main.setUILang()
        mOutSelectedFormat = readParam("mOutSelectedFormat", mOutSelectedFormat)
        mOutputPath = readParam("mOutputPath", mOutputPath)
        mFlacQuality = readParam("mFlacQuality", mFlacQuality)
        With mp3ParamsStructure
            .mMP3BITRATE = readParam("mMP3BITRATE", .mMP3BITRATE)
            .mMP3CHANNEL = readParam("mMP3CHANNEL", .mMP3CHANNEL)
            .mMP3VBR = readParam("mMP3VBR", .mMP3VBR)
            .mMP3QUALITY = readParam("mMP3QUALITY", .mMP3QUALITY)
            .mMP3VBRQUALITY = readParam("mMP3VBRQUALITY", .mMP3VBRQUALITY)
            .mMP3FREQUENCY = readParam("mMP3FREQUENCY", .mMP3FREQUENCY)
        End With
        With oggParamsStructure
            .mOGGCHANNEL = readParam("mOGGCHANNEL", .mOGGCHANNEL)
            .mOGGBITRATE = readParam("mOGGBITRATE", .mOGGBITRATE)
            .mOGGFREQUENCY = readParam("mOGGFREQUENCY", .mOGGFREQUENCY)
            .mOGGQUALITYRATE = readParam("mOGGQUALITYRATE", .mOGGQUALITYRATE)
            .mOGGQUALITY = readParam("mOGGQUALITY", .mOGGQUALITY)
        End With
        With wmaParamsStructure
            .mBITRATE = readParam("mWMABITRATE", .mBITRATE)
            .mFREQUENCY = readParam("mWMAFREQUENCY", .mFREQUENCY)
        End With
    End Sub

    Public Sub saveCONFIGURATION()
        EcrireINI("PARAMETERS", "mOutSelectedFormat", mOutSelectedFormat.ToString)
        EcrireINI("PARAMETERS", "mOutputPath", mOutputPath)
        EcrireINI("PARAMETERS", "mFlacQuality", mFlacQuality.ToString)
        With mp3ParamsStructure
            EcrireINI("PARAMETERS", "mMP3BITRATE", .mMP3BITRATE.ToString)
            EcrireINI("PARAMETERS", "mMP3CHANNEL", .mMP3CHANNEL.ToString)
            EcrireINI("PARAMETERS", "mMP3VBR", .mMP3VBR.ToString)
            EcrireINI("PARAMETERS", "mMP3QUALITY", .mMP3QUALITY.ToString)
            EcrireINI("PARAMETERS", "mMP3VBRQUALITY", .mMP3VBRQUALITY.ToString)
            EcrireINI("PARAMETERS", "mMP3FREQUENCY", .mMP3FREQUENCY.ToString)
        End With
        With oggParamsStructure
            EcrireINI("PARAMETERS", "mOGGCHANNEL", .mOGGCHANNEL.ToString)
            EcrireINI("PARAMETERS", "mOGGBITRATE", .mOGGBITRATE.ToString)
            EcrireINI("PARAMETERS", "mOGGFREQUENCY", .mOGGFREQUENCY.ToString)
            EcrireINI("PARAMETERS", "mOGGQUALITYRATE", .mOGGQUALITYRATE.ToString)
            EcrireINI("PARAMETERS", "mOGGQUALITY", .mOGGQUALITY.ToString)
        End With
        With wmaParamsStructure
            EcrireINI("PARAMETERS", "mWMABITRATE", .mBITRATE.ToString)
            EcrireINI("PARAMETERS", "mWMAFREQUENCY", .mFREQUENCY.ToString)
        End With
    End Sub
#End Region
End Module

''' <summary>
''' Created at start as audioEnumCodecs; nothing reads it.
''' </summary>
Public Class codecDetails
End Class
