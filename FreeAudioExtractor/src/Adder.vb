''' <summary>
''' Reads every path of filesToAdd in turn off the UI thread and adds each file whose audio was
''' read as a row of the main list, keeping rows, fileList and the progress bars at the same index.
''' </summary>
Public Class Adder
    ''' <summary>
    ''' The main form whose list receives the rows; addAll passes it to each soundfiles.init, so it
    ''' must be set before the form is shown.
    ''' </summary>
    Public laMain As main
    Private _addThread As Threading.Thread
    ''' <summary>
    ''' Written by the worker thread and read by Timer1_Tick on the UI thread for the file label.
    ''' </summary>
    Private mCurrentFile As String = ""

    Private Sub Adder_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' VisibleChanged also fires when the form hides, so a worker starts only when the form is
        ' shown.
        If Not Me.Visible Then Exit Sub
        Me.Text = Langue(39)
        CancelButton1.Text = Langue(24)
        ProgressBar1.Style = ProgressBarStyle.Marquee
        ' Cleared before the thread starts, since a cancel left over from an earlier run would
        ' stop the loop before its first file.
        cancelAdder = False
        isADDING = True
        Timer1.Enabled = True
        _addThread = New Threading.Thread(AddressOf addAll)
        _addThread.Name = "add files thread"
        _addThread.SetApartmentState(Threading.ApartmentState.STA)
        _addThread.Start()
    End Sub

    Private Sub addAll()
        Try
            ' Iterates a copy of filesToAdd, so changes to the list during the scan do not disturb
            ' the loop.
            For Each inFile As String In filesToAdd.ToArray()
                If cancelAdder Then Exit For
                mCurrentFile = inFile
                ' Reset for each file so the frames label counts only the current file's frames.
                ValFramesScanned = 0
                Dim mTempo As New soundfiles
                mTempo.init(laMain)
                Dim result As Long = mTempo.scanInfo(inFile)
                ' Checked again after the scan so that a file which finished scanning after Cancel
                ' is not added.
                If cancelAdder Then Exit For
                ' Invoke waits for addResult to finish on the UI thread, so rows are added in file
                ' order and the next scan waits for any message box.
                Me.Invoke(New Action(Of soundfiles, Long, String)(AddressOf addResult), mTempo, result, inFile)
            Next
        Catch ex As Exception
        Finally
            ' Runs after the last file, a cancel or an exception; the form is closed through
            ' BeginInvoke because the worker thread cannot touch it directly.
            isADDING = False
            Me.BeginInvoke(New MethodInvoker(AddressOf Close))
        End Try
    End Sub

    ''' <summary>
    ''' 1 adds the row; 0 (not recognised), 101 (no audio) and 102 (audio not read) tell the user.
    ''' </summary>
    Private Sub addResult(ByVal mTempo As soundfiles, ByVal result As Long, ByVal inFile As String)
        Select Case result
            Case 1
                mTempo.xStartTime = timeToString(0)
                Dim item As New ListViewItem(IO.Path.GetFileName(inFile))
                item.SubItems.Add(mTempo.xStartTime)
                item.SubItems.Add(mTempo.xEndTime)
                item.SubItems.Add(mTempo.Filetype & " " & mTempo.BitRate & " kbps, " & mTempo.SampleRate & " Hz")
                ' This empty fifth column, index 4, holds the progress bar added below.
                item.SubItems.Add("")
                ' Added just before the row so that fileList(i) and row i stay paired.
                fileList.Add(mTempo)
                laMain.ListViewFile.Items.Add(item)
                laMain.ListView_AddProgressBar(laMain.ListViewFile, item.Index, 4)
            Case 101
                MsgBox(Langue(43) & vbCrLf & vbCrLf & inFile, MsgBoxStyle.Information, Application.ProductName)
            Case 102
                MsgBox(Langue(44) & vbCrLf & vbCrLf & inFile, MsgBoxStyle.Information, Application.ProductName)
            Case Else
                MsgBox(Langue(42) & vbCrLf & vbCrLf & inFile, MsgBoxStyle.Information, Application.ProductName)
        End Select
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        LabelFile.Text = Langue(40) & " " & IO.Path.GetFileName(mCurrentFile)
        LabelFrames.Text = Langue(41) & " " & ValFramesScanned.ToString
    End Sub

    Private Sub CancelButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton1.Click
        cancelAdder = True
    End Sub

    Private Sub Adder_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub
End Class
