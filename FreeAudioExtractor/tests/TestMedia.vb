<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
''' <summary>
''' Makes small media files with ffmpeg and adds them to the program as the user would.
''' </summary>
Public Module TestMedia
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "fae-tests-" & Guid.NewGuid().ToString("N"))

    Public Function Make(ByVal name As String, ByVal args As String) As String
        Directory.CreateDirectory(Folder)
        Dim file As String = Path.Combine(Folder, name)
        Run("ffmpeg", "-v error -y " & args & " " & file)
        Return file
    End Function

    Public Function Sine(ByVal name As String, ByVal codec As String, Optional ByVal seconds As Integer = 5) As String
        Return Make(name, "-f lavfi -i sine=frequency=440:duration=" & seconds & " -ac 2 " & codec)
    End Function

    Public Function Video(ByVal name As String, ByVal codecs As String) As String
        Return Make(name, "-f lavfi -i testsrc=size=160x120:rate=10:duration=5 -f lavfi -i sine=frequency=440:duration=5 " & codecs)
    End Function

    Public Function Run(ByVal program As String, ByVal args As String) As String
        Dim info As New ProcessStartInfo(program, args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using p As Process = Process.Start(info)
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text.Trim()
        End Using
    End Function

    Public Function Probe(ByVal file As String, ByVal entries As String) As String
        Return Run("ffprobe", "-v error -show_entries " & entries & " -of csv=p=0 " & file)
    End Function

    ''' <summary>
    ''' The main form of this thread, as the program's own code reaches it, emptied.
    ''' </summary>
    Public Function MainForm() As main
        Dim m As main = Free_Audio_Extractor.My.MyProject.Forms.main
        myMain = m
        If m.TabDraw Is Nothing Then
            ' The list's window is made, as the shown program's is, so that it keeps a selection.
            Dim window As IntPtr = m.ListViewFile.Handle
            m.TabDraw = New drawGain()
            m.Panel1.Controls.Add(m.TabDraw)
            ReDim m.ProgressBars(0)
        End If
        fileList.Clear()
        m.ListViewFile.Items.Clear()
        Return m
    End Function

    ''' <summary>
    ''' Adds the files through the Adder dialog and returns their soundfiles.
    ''' </summary>
    Public Function Add(ByVal m As main, ByVal ParamArray files() As String) As soundfiles
        filesToAdd.Clear()
        filesToAdd.AddRange(files)
        Dim dialog As New Adder
        dialog.laMain = m
        dialog.ShowDialog()
        Return fileList(fileList.Count - 1)
    End Function

    Public Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 60)
        Dim until As Date = Now.AddSeconds(seconds)
        Threading.Thread.Sleep(200)
        While Not condition() And Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>
    ''' Saves the file's row in mode and returns the file written.
    ''' </summary>
    Public Function Save(ByVal m As main, ByVal file As soundfiles, ByVal mode As Integer) As String
        Dim before As New List(Of String)(Directory.GetFiles(Folder))
        m.ListViewFile.Items(fileList.IndexOf(file)).Checked = True
        Dim items() As ToolStripItem = {m.SameFormatAsOriginalToolStripMenuItem, m.Mp3RecompressToolStripMenuItem, m.WavToolStripMenuItem, m.OggToolStripMenuItem, m.FlacToolStripMenuItem, m.WmaToolStripMenuItem}
        items(mode).PerformClick()
        WaitFor(Function() Not file.mCONVERTING And Not m.mIsConverting And m.addFile.Enabled)
        For Each written As String In Directory.GetFiles(Folder)
            If Not before.Contains(written) Then Return written
        Next
        Return Nothing
    End Function
End Module
