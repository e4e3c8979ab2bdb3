Partial Public Class main
    ''' <summary>
    ''' The drawing surface for the selected file. scrolldraw moves it by setting its Left,
    ''' recadreScrollBar reads its Width, and main_Resize makes its Height follow Panel1.
    ''' </summary>
    Public TabDraw As drawGain
    Public ProgressBars() As ProgressBar
    Private _redrawThread As Threading.Thread
    Private _redrawThreadActive As Boolean
    Private _drawRect As xRect
    Private AddMyFileFunction As Boolean
    ''' <summary>
    ''' While True, startConversion returns at once, and the draw toolbar and the Play menu item
    ''' cannot be enabled through activateToolBarDraw or ActivePlaying.
    ''' </summary>
    Public mIsConverting As Boolean = False
    ''' <summary>
    ''' Cleared at the start of every startConversion and set by CancelBtn_Click.
    ''' </summary>
    Private mCancelAsked As Boolean = False
    ''' <summary>
    ''' Index of the row being saved. It indexes both ListViewFile rows and fileList, and
    ''' CancelBtn_Click cancels the file at this index.
    ''' </summary>
    Private mCurrentIdxConverting As Integer = 0
    ''' <summary>
    ''' True only when startConversion found no checked row and fell back to the selected row.
    ''' </summary>
    Private onlyOneConversion As Boolean = False
    ''' <summary>
    ''' Set while a repaint queued by showvisu is still pending, so at most one is queued at a time.
    ''' </summary>
    Private INVISU As Boolean = False

    ''' <summary>
    ''' InitializeComponent must run first; until it does, every designer control on this form is
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Puts the texts of the loaded language on the menus, buttons and columns.
    ''' </summary>
    Public Sub setUILang()
        ' Each control takes a fixed Langue index. Some texts are shared: 3 for both Save entries,
        ' 11 for both select-all entries, 22 for About and ToolStripButton4, and 24 for Cancel and
        ' stop capture.
        FileToolStripMenuItem.Text = Langue(1)
        AddFileToolStripMenuItem.Text = Langue(2)
        SaveToolStripMenuItem.Text = Langue(3)
        OpenOutputDirectoryToolStripMenuItem.Text = Langue(5)
        ExitToolStripMenuItem.Text = Langue(6)
        LanguageToolStripMenuItem.Text = Langue(7)
        HelpusToTranslateToolStripMenuItem.Text = Langue(8)
        ActionToolStripMenuItem.Text = Langue(9)
        SetModifyTagToolStripMenuItem.Text = Langue(10)
        SelectAllToolStripMenuItem1.Text = Langue(11)
        UnSelectAllToolStripMenuItem1.Text = Langue(12)
        PlayToolStripMenuItem.Text = Langue(13)
        PauseToolStripMenuItem.Text = Langue(14)
        StopToolStripMenuItem1.Text = Langue(15)
        SetStartToCurrentCursorToolStripMenuItem.Text = Langue(16)
        SetEndToCurrentCursorToolStripMenuItem.Text = Langue(17)
        ShareToolStripMenuItem.Text = Langue(18)
        InformationToolStripMenuItem.Text = Langue(19)
        HomepageToolStripMenuItem.Text = Langue(20)
        UpdateToolStripMenuItem.Text = Langue(21)
        AboutToolStripMenuItem.Text = Langue(22)
        ToolStripButton4.Text = Langue(22)
        addFile.Text = Langue(23)
        CancelBtn.Text = Langue(24)
        StopCaptureToolStripMenuItem.Text = Langue(24)
        clearBtn.Text = Langue(25)
        paramBtn.Text = Langue(26)
        ToolStripButton1.Text = Langue(11)
        ToolStripButton8.Text = Langue(27)
        SaveBtn.Text = Langue(3)
        SameFormatAsOriginalToolStripMenuItem.Text = Langue(28)
        ' The Mp3 entry's text depends on whether LAME was found.
        Mp3RecompressToolStripMenuItem.Text = If(mlameFound, Langue(29), Langue(30))
        ' Columns 0 to 4 take Langue(31) to Langue(35), so ListViewFile needs at least five
        ' columns.
        For i As Integer = 0 To 4
            ListViewFile.Columns(i).Text = Langue(31 + i)
        Next
        RenameToolStripMenuItem.Text = Langue(36)
        LaunchToolStripMenuItem.Text = Langue(37)
        SetModifyTagToolStripMenuItem1.Text = Langue(38)
    End Sub

#Region "Drawing and playing"
    ''' <summary>
    ''' Draws the selected file to fit the panel, or the message that nothing is selected.
    ''' </summary>
    Public Sub redrawZoomAll()
        ' Resetting first puts TabDraw back at Left 0 before it is redrawn at the panel width.
        resetscrollbar()
        If ListViewFile.SelectedItems.Count = 0 Then
            TabDraw.drawMessage(Langue(53), Panel1.Width)
            Exit Sub
        End If
        ' The row index is used directly as a fileList index, so the list rows and fileList must
        ' stay in the same order.
        fileList(ListViewFile.SelectedItems(0).Index).draw(TabDraw, Panel1.Width)
        ' Runs after draw because the scroll range depends on the width that draw gives TabDraw.
        recadreScrollBar()
    End Sub

    ''' <summary>
    ''' Fits scrolldraw to the drawing's width; its last position shows the drawing's right edge.
    ''' </summary>
    Public Sub recadreScrollBar()
        ' A scroll bar's Value reaches only Maximum - LargeChange + 1. With TabDraw 3000 wide,
        ' Panel1 800 and LargeChange 100, Maximum is 2299, Value tops out at 2200, and Left -2200
        ' shows the last 800 pixels. Math.Max keeps Maximum at 0 when the drawing is narrower than
        ' the panel.
        scrolldraw.Maximum = Math.Max(0, TabDraw.Width - Panel1.Width + scrolldraw.LargeChange - 1)
    End Sub

    ''' <summary>
    ''' The zoom handlers call this before zooming, so the changed drawing is shown from its left
    ''' edge.
    ''' </summary>
    Public Sub resetscrollbar()
        scrolldraw.Value = 0
        TabDraw.Left = 0
    End Sub

    Public Sub activateToolBarDraw(ByVal enabled As Boolean)
        ' Invoke waits for the UI thread, so a caller on another thread blocks until the toolbar
        ' state is set.
        If Me.InvokeRequired Then
            Me.Invoke(New StatBtnDelegate(AddressOf activateToolBarDraw), New Object() {enabled})
        Else
            ToolStripDraw.Enabled = enabled And Not mIsConverting
        End If
    End Sub

    ''' <summary>
    ''' state 1 playing, 2 stopped by the user, 3 ended. Start and end can be set while playing.
    ''' </summary>
    Public Sub ActivePlaying(ByVal state As Integer)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Integer)(AddressOf ActivePlaying), New Object() {state})
        Else
            ' Any state other than 1 counts as not playing. Play is then enabled, while Pause and
            ' both mark buttons are disabled, because marks can only be set at a live position.
            Dim playing As Boolean = (state = 1)
            tsbPlay.Enabled = Not playing
            PlayToolStripMenuItem.Enabled = Not playing And Not mIsConverting
            tsbPause.Enabled = playing
            PauseToolStripMenuItem.Enabled = playing
            SetStartToCurrentCursorToolStripMenuItem.Enabled = playing
            SetEndToCurrentCursorToolStripMenuItem.Enabled = playing
            ToolStripStartMark.Enabled = playing
            ToolStripEndMark.Enabled = playing
        End If
    End Sub

    ''' <summary>
    ''' Called from the play thread; repaints the play display on the UI thread.
    ''' </summary>
    Public Sub showvisu(ByVal stream As Long)
        ' Calls that arrive while a repaint is still pending are dropped rather than queued.
        If INVISU Then Exit Sub
        INVISU = True
        Try
            ' BeginInvoke does not wait, so the play thread goes on. The flag is cleared on the UI
            ' thread only after the repaint has run.
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 TabDraw.Update()
                                                 INVISU = False
                                             End Sub))
        Catch ex As Exception
            ' If queuing fails, the flag is cleared here so that later calls can queue a repaint
            ' again.
            INVISU = False
        End Try
    End Sub

    ''' <summary>
    ''' Stops every playback, shows the nothing-selected message and releases the drawing before
    ''' resetting the sub scroll bar.
    ''' </summary>
    Public Sub ArretePlayAndUndraw()
        StopPlayAll()
        TabDraw.drawMessage(Langue(53), Panel1.Width)
        TabDraw.release()
        reinitSubScrollbar()
    End Sub

    Private Function selectedFile() As soundfiles
        ' Returns Nothing when no row is selected, which is why every handler checks the result
        ' first.
        If ListViewFile.SelectedItems.Count = 0 Then Return Nothing
        Return fileList(ListViewFile.SelectedItems(0).Index)
    End Function

    Private Sub Play_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayToolStripMenuItem.Click, tsbPlay.Click, LaunchToolStripMenuItem.Click
        Dim mTempo As soundfiles = selectedFile()
        ' A click while the selected file is already playing is ignored.
        If mTempo Is Nothing OrElse mTempo.isPLaying Then Exit Sub
        mTempo.PLayMusicParameter(0, 0)
        mTempo.PlayMusic()
    End Sub

    Private Sub Pause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PauseToolStripMenuItem.Click, tsbPause.Click
        If selectedFile() IsNot Nothing Then selectedFile().stopPlay()
    End Sub

    Private Sub Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopToolStripMenuItem1.Click, tsbStop.Click
        If selectedFile() IsNot Nothing Then selectedFile().sTopGoStart()
    End Sub

    Private Sub ZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        If selectedFile() Is Nothing Then Exit Sub
        resetscrollbar()
        selectedFile().zoomPlus(TabDraw)
    End Sub

    Private Sub ZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        If selectedFile() Is Nothing Then Exit Sub
        resetscrollbar()
        selectedFile().zoomMoins(TabDraw)
    End Sub

    Private Sub ZoomMinimum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        redrawZoomAll()
    End Sub

    Private Sub ZoomMaximum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton10.Click
        If selectedFile() Is Nothing Then Exit Sub
        resetscrollbar()
        selectedFile().zoomMax(TabDraw)
    End Sub

    Private Sub scrolldraw_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles scrolldraw.ValueChanged
        ' The offset is negated, so moving the bar right slides the drawing left.
        TabDraw.Left = -scrolldraw.Value
    End Sub

    Private Sub SetStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetStartToCurrentCursorToolStripMenuItem.Click, ToolStripStartMark.Click
        If selectedFile() IsNot Nothing Then selectedFile().setStartToCurrentPos()
    End Sub

    Private Sub SetEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetEndToCurrentCursorToolStripMenuItem.Click, ToolStripEndMark.Click
        If selectedFile() IsNot Nothing Then selectedFile().setEndToCurrentPos()
    End Sub

    Private Sub main_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize can fire before TabDraw has been assigned.
        If TabDraw Is Nothing Then Exit Sub
        TabDraw.Height = Panel1.Height
        redrawZoomAll()
    End Sub
#End Region

#Region "List, menus and saving"
    Private Sub checkAll(ByVal value As Boolean)
        For Each item As ListViewItem In ListViewFile.Items
            item.Checked = value
        Next
    End Sub

    Private Sub SelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllToolStripMenuItem1.Click, ToolStripButton1.Click
        checkAll(True)
    End Sub

    Private Sub UnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnSelectAllToolStripMenuItem1.Click
        checkAll(False)
    End Sub

    Private Sub FaceBookRecommendToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FaceBookRecommendToolStripMenuItem.Click
        ' Each web menu entry hands a fixed address to ShellExecLaunchFile with empty second and
        ' third arguments. Only the query differs between the share entries.
        ShellExecLaunchFile("http://www.audiotools.example/share.php?to=facebook&soft=FreeAudioExtractor", "", "")
    End Sub

    Private Sub TwitterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TwitterToolStripMenuItem.Click
        ShellExecLaunchFile("http://www.audiotools.example/share.php?to=twitter&soft=FreeAudioExtractor", "", "")
    End Sub

    Private Sub HomepageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HomepageToolStripMenuItem.Click
        ShellExecLaunchFile("http://www.audiotools.example/", "", "")
    End Sub

    Private Sub HelpusToTranslateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpusToTranslateToolStripMenuItem.Click
        ShellExecLaunchFile("http://www.audiotools.example/translate.php?soft=FreeAudioExtractor", "", "")
    End Sub

    Private Sub UpdateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateToolStripMenuItem.Click
        checkUpdate()
    End Sub

    Private Sub AddFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddFileToolStripMenuItem.Click
        AddMyFiles()
    End Sub

    ''' <summary>
    ''' Opens the output folder of the settings, or else the selected file's folder.
    ''' </summary>
    Private Sub OpenOutputDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenOutputDirectoryToolStripMenuItem.Click, ToolStripButton8.Click
        ' A selected file comes first, and its path goes through GetCorrectOutputPath. mOutputPath
        ' is used only when no row is selected, and nothing opens if it is empty as well.
        If selectedFile() IsNot Nothing Then
            ShellExecLaunchFile(GetCorrectOutputPath(selectedFile().FileName), "", "")
        ElseIf mOutputPath <> "" Then
            ShellExecLaunchFile(mOutputPath, "", "")
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ToolStripComboFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripComboFormat.SelectedIndexChanged
        ' Position 1 is Mp3, the same mode that startConversion refuses without LAME. Setting the
        ' index back to 0 raises this event again, and that second pass stores 0 in
        ' mOutSelectedFormat.
        If ToolStripComboFormat.SelectedIndex = 1 And Not mlameFound Then
            ToolStripComboFormat.SelectedIndex = 0
            Exit Sub
        End If
        ' The combo position is the mode number that Save_Click passes to startConversion.
        mOutSelectedFormat = ToolStripComboFormat.SelectedIndex
    End Sub

    ''' <summary>
    ''' Looks for LAME again, so that one installed since the start enables Mp3.
    ''' </summary>
    Private Sub ToolStripComboFormat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripComboFormat.Click, ToolStripComboFormat.DropDown
        If Not mlameFound Then OurLame.searchLame()
    End Sub

    Private Sub paramBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles paramBtn.Click
        Parameters.ShowDialog(Me)
    End Sub

    Private Sub SetModifyTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetModifyTagToolStripMenuItem.Click, SetModifyTagToolStripMenuItem1.Click
        Dim mTempo As soundfiles = selectedFile()
        If mTempo Is Nothing Then Exit Sub
        ' The tag is read again before the dialog opens. myFile must be set before ShowDialog
        ' because tagfrm's Load reads its fields.
        mTempo.retrieveTag()
        tagfrm.myFile = mTempo
        tagfrm.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Saves the checked rows one after another in mode (convertNow's numbers), or the selected
    ''' row alone when none is checked. SaveBtn.Tag keeps the mode for the rest of the batch.
    ''' </summary>
    Private Sub startConversion(ByVal mode As Integer)
        ' A click during a conversion is ignored, as is mode 1 (Mp3) when LAME is missing.
        If mIsConverting Or (mode = 1 And Not mlameFound) Then Exit Sub
        StopPlayAll()
        ' Stored as text; TmrNextConversion_Tick reads it back with CInt for the next checked row.
        SaveBtn.Tag = mode.ToString
        mCancelAsked = False
        onlyOneConversion = False
        ' Checked rows win. For example, with rows 2 and 5 checked, row 2 starts here. The
        ' selected row is saved alone only when no row is checked, and nothing happens when there
        ' is no selection either.
        If convertFirstChecked(mode) OrElse ListViewFile.SelectedItems.Count = 0 Then Exit Sub
        onlyOneConversion = True
        mCurrentIdxConverting = ListViewFile.SelectedItems(0).Index
        fileList(mCurrentIdxConverting).convert(mode)
    End Sub

    ''' <summary>
    ''' Starts saving the first checked row; False when no row is checked.
    ''' </summary>
    Private Function convertFirstChecked(ByVal mode As Integer) As Boolean
        ' The scan always starts from the top, so it returns the same row again for as long as
        ' that row stays checked.
        For Each item As ListViewItem In ListViewFile.Items
            If item.Checked Then
                mCurrentIdxConverting = item.Index
                fileList(mCurrentIdxConverting).convert(mode)
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBtn.ButtonClick, SaveToolStripMenuItem.Click, RenameToolStripMenuItem.Click
        ' Save, Rename and the main save button all use the format chosen in ToolStripComboFormat.
        startConversion(mOutSelectedFormat)
    End Sub

    Private Sub SaveFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SameFormatAsOriginalToolStripMenuItem.Click, Mp3RecompressToolStripMenuItem.Click, WavToolStripMenuItem.Click, OggToolStripMenuItem.Click, FlacToolStripMenuItem.Click, WmaToolStripMenuItem.Click
        ' The sender's position in this array is the mode. Same format is 0, Mp3 1, Wav 2, Ogg 3,
        ' Flac 4 and Wma 5, so the Ogg entry starts mode 3.
        startConversion(Array.IndexOf(New Object() {SameFormatAsOriginalToolStripMenuItem, Mp3RecompressToolStripMenuItem, WavToolStripMenuItem, OggToolStripMenuItem, FlacToolStripMenuItem, WmaToolStripMenuItem}, sender))
    End Sub

    Private Sub TmrNextConversion_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrNextConversion.Tick
        ' The timer is disabled first, so each tick starts at most one file and no second tick
        ' fires while that file starts.
        TmrNextConversion.Enabled = False
        convertFirstChecked(CInt(SaveBtn.Tag))
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        mCancelAsked = True
        ' Stopping the timer keeps the next checked row from starting. Only the file at
        ' mCurrentIdxConverting is told to cancel.
        TmrNextConversion.Enabled = False
        fileList(mCurrentIdxConverting).setCancel()
    End Sub
#End Region

End Class
