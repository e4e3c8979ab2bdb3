' Runs the main form's file list. On load it reads the configuration, builds the language menu
' from .lng files, places the gain drawing control and checks a remote text file for a newer
' version. Files arrive through the open dialog or by drag-and-drop, are gathered in filesToAdd
' and handed to the Adder dialog. Each list row is expected to have a soundfiles entry in fileList
' and a ProgressBar in ProgressBars at the same index. The methods meant for other threads re-run
' themselves on the UI thread through Invoke before touching controls, and ClearAll and the
' closing handlers stop playback and release every entry.
Imports System.Security.Permissions
Imports System.IO
Imports System.Threading
Imports Un4seen.Bass
Imports Un4seen.Bass.Misc
Imports System.Runtime.InteropServices
Partial Public Class main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans backwards for the last backslash and returns everything up to and including it, so
    ''' "C:\app\fae.exe" gives "C:\app\". A name with no backslash returns the empty string built
    ''' just below.
    ''' </summary>
    Private Function getPathFromName(ByVal mFile As String) As String
        Dim mPath As String
        Dim i As Integer
        mPath = New String("")
        For i = mFile.Length To 1 Step -1
            If (Mid(mFile, i, 1) = "\") Then
                mPath = Mid(mFile, 1, i)
                Exit For
            End If
        Next
        getPathFromName = mPath
    End Function
    ''' <summary>
    ''' Downloads the update list into the executable's folder as update.dat and reads it back line
    ''' by line. The first line is taken as the version and the remaining lines are joined with CRLF
    ''' as the feature text. Any exception, such as no network, ends the check without a message.
    ''' </summary>
    Private Sub checkUpdate()
        Dim sourcepath As String = "http://www.audiotools.example/update/UpdateFAE.txt"
        Try
            My.Computer.Network.DownloadFile(sourcepath, getPathFromName(Application.ExecutablePath) & "update.dat")
            Dim MySR As System.IO.StreamReader
            Dim MyLine As String
            Dim mCount As Integer
            Dim nFeature As String
            Dim mVers As String
            MySR = System.IO.File.OpenText(getPathFromName(Application.ExecutablePath) & "update.dat")
            nFeature = ""
            mCount = 0
            MyLine = ""
            mVers = ""

            While Not MySR.EndOfStream
                MyLine = MySR.ReadLine
                ' Only the first line (mCount = 0) is kept as the version; every later line goes
                ' to the feature text.
                If mCount = 0 Then
                    mVers = MyLine
                Else
                    nFeature = nFeature & MyLine & vbCrLf
                End If
                mCount = mCount + 1
            End While
            MySR.Close()
            ' The temporary file is deleted before the dialog opens, so it never stays beside the
            ' executable.
            Kill(getPathFromName(Application.ExecutablePath) & "update.dat")
            ' This is a plain string inequality, so any difference from the running version opens
            ' the dialog, not only a higher number.
            If (mVers <> Application.ProductVersion) Then
                NewVersion.Owner = Me
                NewVersion.TextBox1.Text = nFeature
                NewVersion.ShowDialog(Me)
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Order matters here: the ini path is set first, then the language menu and the configuration
    ''' are loaded, and only after that are the format combo and LAME state read.
    ''' </summary>
    Private Sub main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Application.ProductName & " V" & Application.ProductVersion
        Call getDefaultIniPath()
        getAllLanguage()
        Call retrieveCONFIGURATION()
        audioEnumCodecs = New codecDetails

        ' Starts with a single empty slot. ListView_AddProgressBar grows the array with ReDim
        ' Preserve as rows are added.
        ReDim ProgressBars(0)
        TabDraw = New drawGain()

        Panel1.Controls.Add(TabDraw)
        TabDraw.Dock = DockStyle.None
        TabDraw.Top = 0
        TabDraw.Left = 0
        TabDraw.Height = Panel1.Height
        ' The drawing control is stretched to at least the panel width; a control that is already
        ' wider keeps its width.
        If (TabDraw.Width < Panel1.Width) Then
            TabDraw.Width = Panel1.Width
        End If
        ' Format index 1 needs LAME, so if the saved choice is 1 and LAME was not found, the combo
        ' falls back to index 0.
        If (mOutSelectedFormat = 1 And mlameFound = False) Then
            ToolStripComboFormat.SelectedIndex = 0
        Else
            ToolStripComboFormat.SelectedIndex = mOutSelectedFormat
        End If
        myMain = Me
        If (Not mlameFound) Then
            Call OurLame.searchLame()
        End If

        Dim mvalue As String
        ' LAUNCH/VALUE acts as a first-run flag: the flag is written before the page opens, so the
        ' page is shown once per ini file.
        mvalue = LireINI("LAUNCH", "VALUE")
        If (mvalue <> "True") Then
            EcrireINI("LAUNCH", "VALUE", "True")
            ShellExecLaunchFile("http://www.audiotools.example/setup.php?soft=FreeAudioExtractor", "", "")
        End If

        ' DownloadFile is synchronous, so the form finishes loading only after the update check
        ' returns or fails.
        checkUpdate()
    End Sub
    ''' <summary>
    ''' Lists the lang folder with Dir, skipping "." and ".." and any directories. Every file whose
    ''' name ends in "lng" is loaded with LoadLangue under its name minus the last four characters,
    ''' so "English.lng" becomes "English". A menu item is then added with a flag image taken from
    ''' Langue(4).
    ''' </summary>
    Private Sub getAllLanguage()
        Dim mykey As Integer
        mykey = 0
        Dim myfile As String
        myfile = Dir(Application.StartupPath & "\lang\", FileAttribute.Hidden _
                                            Or FileAttribute.System _
                                            Or FileAttribute.Directory _
                                            Or FileAttribute.Archive)

        Dim mPos As Integer
        Dim mImg As Image

        ' Dir returns an empty string when the listing is used up; the bare Dir() call at the
        ' bottom of the loop fetches the next entry.
        Do Until myfile = ""
            If Not (myfile = "." Or myfile = "..") Then
                If ((GetAttr(Application.StartupPath & "\lang\" & myfile) _
                   And FileAttribute.Directory) <> FileAttribute.Directory) Then
                    If (Mid(myfile, Len(myfile) - 2, 3) = "lng") Then
                        LoadLangue(Mid(myfile, 1, Len(myfile) - 4))

                        ' Finds the first "." in Langue(4) and takes the two characters before it
                        ' as the flag name. For a value "ab.c" this loads lang\flags\ab.png.
                        For mPos = 1 To Len(Langue(4))
                            If Mid(Langue(4), mPos, 1) = "." Then
                                Dim mLang As String
                                mLang = Mid(Langue(4), mPos - 2, 2)
                                mImg = New Bitmap(IO.Path.Combine(Application.StartupPath, "lang", "flags", mLang & ".png"), True)
                                Exit For
                            End If
                        Next

                        ' The menu text is the base file name. languageMenu_Click passes it back
                        ' to LoadLangue and stores it in the ini.
                        Dim languageMenu As New System.Windows.Forms.ToolStripMenuItem(Mid(myfile, 1, Len(myfile) - 4), mImg, New System.EventHandler(AddressOf languageMenu_Click))
                        LanguageToolStripMenuItem.DropDownItems.Add(languageMenu)

                    End If
                End If
            End If
            myfile = Dir()
        Loop

    End Sub
    ''' <summary>
    ''' Reloads the strings for the clicked language, stores the choice under LANGUE/VALUE and
    ''' reapplies the texts to the UI.
    ''' </summary>
    Private Sub languageMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim laquelle As ToolStripMenuItem
        laquelle = sender
        LoadLangue(laquelle.Text)
        EcrireINI("LANGUE", "VALUE", laquelle.Text)
        setUILang()
    End Sub

    ''' <summary>
    ''' A value of True means a conversion ended and the UI may be re-enabled. In batch mode without
    ''' a cancel, the finished row is unchecked first. If another row is still checked,
    ''' TmrNextConversion starts and the method returns with the controls still disabled. For
    ''' example, with rows 0 and 2 checked and row 0 finishing, row 0 is unchecked, row 2 is found
    ''' and the timer starts.
    ''' </summary>
    Public Sub disableDuringConversion(ByVal value As Boolean)
        If (Me.InvokeRequired) Then
            Dim d As New StatBtnDelegate(AddressOf disableDuringConversion)
            Me.Invoke(d, New Object() {value})
        Else
            If (Not onlyOneConversion And value = True And Not mCancelAsked) Then
                ListViewFile.Items(mCurrentIdxConverting).Checked = False
                For a = 0 To ListViewFile.Items.Count - 1
                    If (ListViewFile.Items(a).Checked) Then
                        TmrNextConversion.Enabled = True
                        Exit Sub
                    End If
                Next
            End If
            ' mIsConverting is the inverse of value; the drag-drop handler reads it to refuse
            ' drops during a conversion.
            mIsConverting = Not (value)
            addFile.Enabled = value
            clearBtn.Enabled = value
            SaveBtn.Visible = value

            CancelBtn.Visible = Not (value)

            paramBtn.Enabled = value
            AddFileToolStripMenuItem.Enabled = value
            ToolStripDraw.Enabled = value
            SaveToolStripMenuItem.Enabled = value
            PlayToolStripMenuItem.Enabled = value
            PauseToolStripMenuItem.Enabled = value
            StopToolStripMenuItem1.Enabled = value
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected entry's xStartTime and xEndTime into subitems 1 and 2, writing each only
    ''' when the text differs. With no selection it does nothing, and any exception is swallowed.
    ''' </summary>
    Public Sub UpdateListviewStartEnd()
        If (Me.InvokeRequired) Then
            Me.Invoke(New MethodInvoker(AddressOf UpdateListviewStartEnd))
        Else
            Try
                If (ListViewFile.SelectedItems.Count = 0) Then Exit Sub
                Dim mTempo As soundfiles
                mTempo = fileList(ListViewFile.SelectedItems(0).Index)
                If (mTempo.xStartTime <> ListViewFile.SelectedItems(0).SubItems(1).Text) Then
                    ListViewFile.SelectedItems(0).SubItems(1).Text = mTempo.xStartTime
                End If
                If (mTempo.xEndTime <> ListViewFile.SelectedItems(0).SubItems(2).Text) Then
                    ListViewFile.SelectedItems(0).SubItems(2).Text = mTempo.xEndTime
                End If
                ' DoEvents lets the list repaint the new texts before control returns.
                Application.DoEvents()
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' For every row whose entry has mCONVERTING set, copies the converter's maximum and current
    ''' values into the row's bar. It relies on ProgressBars and fileList having one element per
    ''' row.
    ''' </summary>
    Public Sub updateProgress()
        Try
            If (Me.InvokeRequired) Then
                Me.Invoke(New MethodInvoker(AddressOf updateProgress))
            Else
                Dim mTempo As soundfiles
                For i = 0 To ListViewFile.Items.Count - 1
                    mTempo = fileList(i)
                    If (mTempo.mCONVERTING) Then
                        ' Maximum is updated before Value, so that a new value above the old
                        ' maximum does not throw when it is assigned.
                        If (ProgressBars(i).Maximum <> mTempo.ConverterMaxValue) Then
                            ProgressBars(i).Maximum = mTempo.ConverterMaxValue
                        End If
                        If (ProgressBars(i).Value <> mTempo.ConverterCurValue) Then
                            ProgressBars(i).Value = mTempo.ConverterCurValue
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub UpdateMp3Enable()
        If (Me.InvokeRequired) Then
            Me.Invoke(New MethodInvoker(AddressOf UpdateMp3Enable))
        Else
            Mp3RecompressToolStripMenuItem.Text = Langue(29)
            Mp3RecompressToolStripMenuItem.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Chooses format index 1 only when the ini holds no saved format, so a choice the user has
    ''' already saved is kept.
    ''' </summary>
    Public Sub trySetDefaultMp3()
        If (Me.InvokeRequired) Then
            Me.Invoke(New MethodInvoker(AddressOf trySetDefaultMp3))
        Else
            Dim mvalue As String
            mvalue = LireINI("PARAMETERS", "mOutSelectedFormat")
            If (mvalue = "") Then
                mOutSelectedFormat = 1
                ToolStripComboFormat.SelectedIndex = mOutSelectedFormat
            End If
        End If
    End Sub
    ''' <summary>
    ''' Disables the MP3 recompress entry using the Langue(30) text. If index 1 is selected without
    ''' LAME, it applies the same fallback to index 0 as the load does.
    ''' </summary>
    Public Sub UpdateMp3Disable()
        If (Me.InvokeRequired) Then
            Me.Invoke(New MethodInvoker(AddressOf UpdateMp3Disable))
        Else
            Mp3RecompressToolStripMenuItem.Text = Langue(30)
            Mp3RecompressToolStripMenuItem.Enabled = False
            If (mOutSelectedFormat = 1 And mlameFound = False) Then
                ToolStripComboFormat.SelectedIndex = 0
            End If
        End If
    End Sub
    Private Sub UpdateProgressBars()
        Try
            If (Me.InvokeRequired) Then
                Me.Invoke(New MethodInvoker(AddressOf UpdateProgressBars))
            Else
                Dim barLeft As Long
                barLeft = 0
                ' Columns 0 to 3 are summed to find the left edge of column 4, where the bars sit;
                ' each row's X adds the horizontal scroll.
                For i = 0 To 3
                    barLeft = barLeft + ListViewFile.Columns(i).Width
                Next i
                For i = 0 To ListViewFile.Items.Count - 1
                    Dim rcItem As Rectangle = ListViewFile.Items(i).Bounds
                    ' Rows whose top lies above 15 px are hidden rather than moved. Each bar is
                    ' inset 2 px at the top and bottom, hence the Y + 2 and Height - 4.
                    If (rcItem.Y >= 15) Then ProgressBars(i).SetBounds(rcItem.X + barLeft, rcItem.Y + 2, ListViewFile.Columns(4).Width, rcItem.Height - 4)
                    ProgressBars(i).Visible = (rcItem.Y >= 15)
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub changeSizeColumnThread()
        ' Skips the call when a redraw is already running; UpdateProgressBars runs on the UI thread
        ' through Invoke, so this worker waits for it.
        If _redrawThreadActive Then
            Exit Sub
        End If

        _redrawThreadActive = True


        UpdateProgressBars()

        _redrawThreadActive = False
    End Sub

    ''' <summary>
    ''' Each scroll, wheel or resize event starts a new thread. The real work is marshalled back to
    ''' the UI thread by UpdateProgressBars, and the _redrawThreadActive flag drops overlapping
    ''' requests.
    ''' </summary>
    Private Sub changeSizeColumn()
        _redrawThread = New Threading.Thread(AddressOf changeSizeColumnThread)
        _redrawThread.Name = "redraw thread"
        _redrawThread.Start()
    End Sub

    ''' <summary>
    ''' AddMyFileFunction blocks re-entry while the dialog is open, and Finally clears it even after
    ''' an error. The first filter entry gathers the main supported types under the Langue(52)
    ''' label; the others list one type each.
    ''' </summary>
    Private Sub AddMyFiles()
        Try
            If (AddMyFileFunction = True) Then Exit Sub
            AddMyFileFunction = True
            ArretePlayAndUndraw()
            filesToAdd.Clear()
            OpenFileDialogBox.Reset()
            OpenFileDialogBox.Multiselect = True
            OpenFileDialogBox.Filter = Langue(52) & " (*.*)|*.flv;*.FLV;*.mp4;*.MP4;*.avi;*.AVI;*.mov;*.MOV;*.m4a;*.M4A;*.wmv;*.WMV;*.wma;*.WMA;*.mp3;*.MP3;*.mp2;*.MP2;*.wav;*.WAV;*.aac;*.AAC"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|Avi Files (*.avi)|*.avi;*.AVI"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|Flv Files (*.flv)|*.flv;*.FLV"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|Mp4 Files (*.mp4)|*.mp4;*.MP4"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|Mov Files (*.mov)|*.mov;*.MOV"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|Aac Files (*.aac)|*.aac;*.AAC"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|M4a Files (*.m4a)|*.m4a;*.M4A"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|Mp3 Files (*.mp3)|*.mp3;*.MP3"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|Mp2 Files (*.mp2)|*.mp2;*.MP2"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|Wav Files (*.wav)|*.wav;*.WAV"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|AC3 Files (*.ac3)|*.ac3;*.AC3"
            OpenFileDialogBox.Filter = OpenFileDialogBox.Filter & "|Wmv Files (*.wmv;*.wma;*.asf)|*.wmv;*.WMV;*.wma;*.WMA;*.asf;*.ASF"
            ' The dialog result is not checked. On cancel FileNames is empty, UBound gives -1, the
            ' loop adds nothing and Adder is not shown.
            OpenFileDialogBox.ShowDialog()
            For i = 0 To UBound(OpenFileDialogBox.FileNames)
                filesToAdd.Add(OpenFileDialogBox.FileNames(i).ToString)
            Next
            If (filesToAdd.Count > 0) Then
                ' Adder receives this form before it is shown modally.
                Adder.laMain = Me
                Adder.ShowDialog()
            End If
        Catch ex As Exception
        Finally
            AddMyFileFunction = False
        End Try

    End Sub
    ''' <summary>
    ''' Grows ProgressBars to ListViewItemIndex + 1 elements, keeping the existing bars. ReDim
    ''' Preserve would also shrink the array if a smaller index were passed, so rows are expected to
    ''' be added in order. The bar's X is the row X plus the widths of every column before
    ''' ColumnIndex. For example, with ColumnIndex 4 and earlier widths of 200, 60, 60 and 60, the
    ''' bar starts 380 px into the row.
    ''' </summary>
    Public Sub ListView_AddProgressBar(ByRef pListView As ListView, _
                                            ByVal ListViewItemIndex As Integer, _
                                            ByVal ColumnIndex As Integer)
        ReDim Preserve ProgressBars(ListViewItemIndex)

        ProgressBars(ListViewItemIndex) = New ProgressBar
        Dim rcItem As Rectangle = pListView.Items(ListViewItemIndex).Bounds

        rcItem.Width = pListView.Columns(ColumnIndex).Width
        If (ColumnIndex > 0) Then
            For mcol As Integer = 0 To ColumnIndex - 1
                rcItem.X = rcItem.X + pListView.Columns(mcol).Width
            Next
        End If

        ' Making the list view the parent places the bar in the list's client coordinates,
        ' matching the item Bounds used for its position.
        ProgressBars(ListViewItemIndex).Parent = pListView
        ProgressBars(ListViewItemIndex).SetBounds(rcItem.X, rcItem.Y + 2, rcItem.Width, rcItem.Height - 4)
        ProgressBars(ListViewItemIndex).Visible = True
    End Sub
    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        About.ShowDialog()
    End Sub
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        About.ShowDialog()
    End Sub
    Private Sub addFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addFile.Click
        AddMyFiles()
    End Sub
    Private Sub clearBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearBtn.Click
        ClearAll()
    End Sub
    ''' <summary>
    ''' Kill ends the process at once, so anything still running in it, background threads included,
    ''' stops as well. Process names are upper-cased using the fr-FR culture before they are
    ''' compared.
    ''' </summary>
    Private Sub main_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim aProcess() As Process = Process.GetProcesses()
        For i = 0 To UBound(aProcess)
            ' Only the current process is killed; another running instance is left alone.
            If aProcess(i).ProcessName.ToUpper(New System.Globalization.CultureInfo("fr-FR", False)) = "FREEAUDIOEXTRACTOR" AndAlso aProcess(i).Id = Process.GetCurrentProcess().Id Then
                aProcess(i).Kill()
            End If
        Next
    End Sub
    ''' <summary>
    ''' ClearAll runs before the configuration is saved, so playback and drawing are stopped first.
    ''' The GIKTEMP folder under the temp path is then removed with all its contents, and any error
    ''' is ignored.
    ''' </summary>
    Private Sub main_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ClearAll()
        saveCONFIGURATION()
        Try
            Dim pdirtemp As String
            pdirtemp = System.IO.Path.GetTempPath()
            ' Adds a separator only when the temp path lacks one, so both "C:\Temp" and "C:\Temp\"
            ' give "C:\Temp\GIKTEMP\".
            If (Microsoft.VisualBasic.Mid(pdirtemp, pdirtemp.Length, 1) <> "\") Then
                pdirtemp = pdirtemp & "\GIKTEMP\"
            Else
                pdirtemp = pdirtemp & "GIKTEMP\"
            End If
            If System.IO.Directory.Exists(pdirtemp) Then
                IO.Directory.Delete(pdirtemp, True)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Tears down in order: drawing is aborted, playback is stopped and awaited, bars are disposed,
    ''' entries are released and both lists are emptied. The drawing panel and scrollbars are then
    ''' reset.
    ''' </summary>
    Private Sub ClearAll()
        Try
            abortAllDraw()

            StopPlayAll()
            Dim mCount As Integer
            mCount = 0
            ' mCount is tested before each sleep, so the wait ends after at most 21 sleeps of 100
            ' ms, about 2.1 s, even if something is still playing.
            While (isPlaying())
                If (mCount > 20) Then Exit While
                Thread.Sleep(100)
                mCount = mCount + 1
            End While

            ' The array keeps its length with every slot set to Nothing; ListView_AddProgressBar
            ' later resizes it and fills the slots again.
            For index As Integer = 0 To ProgressBars.Length - 1
                If ProgressBars(index) IsNot Nothing Then ProgressBars(index).Dispose()
                ProgressBars(index) = Nothing
            Next
            Dim mTempo As soundfiles
            ' The loop is bounded by the list view's row count and assumes fileList holds one
            ' entry per row.
            For i = 0 To ListViewFile.Items.Count - 1
                mTempo = fileList(i)
                mTempo.release()
            Next

            fileList.Clear()
            ListViewFile.Items.Clear()
            ToolStripStatusLabel3.Text = ""
            TabDraw.drawMessage(Langue(53), Panel1.Width)
            TabDraw.release()

            recadreScrollBar()
            resetscrollbar()
            Call System.GC.Collect()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Asks every fileList entry to stop its drawing; errors are ignored so that ClearAll can carry
    ''' on.
    ''' </summary>
    Private Sub abortAllDraw()
        Try
            Dim mTempo As soundfiles
            For i = 0 To fileList.Count - 1
                mTempo = fileList(i)
                mTempo.abortDraw()
            Next
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ListViewFile_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewFile.ClientSizeChanged
        changeSizeColumn()
    End Sub
    Private Sub ListViewFile_ColumnWidthChanging(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles ListViewFile.ColumnWidthChanging
        changeSizeColumn()
    End Sub
    ''' <summary>
    ''' Scans backwards for the last dot and compares the text after it, ignoring case, against the
    ''' accepted extensions. For "clip.MP4" the dot is at 5 and "MP4" matches. With no dot the loop
    ''' ends with i = 0, so the whole name is compared.
    ''' </summary>
    Private Function canAddFile(ByVal MonFile As String) As Boolean
        Dim mValue As Boolean
        Dim Exte As String
        Dim i As Integer
        For i = MonFile.Length To 1 Step -1
            If (Mid(MonFile, i, 1) = ".") Then Exit For
        Next
        Exte = Mid(MonFile, i + 1, MonFile.Length - i)
        mValue = False
        If (LCase(Exte) = "avi") Then mValue = True
        If (LCase(Exte) = "divx") Then mValue = True
        If (LCase(Exte) = "mov") Then mValue = True
        If (LCase(Exte) = "mp4") Then mValue = True
        If (LCase(Exte) = "flv") Then mValue = True
        If (LCase(Exte) = "wmv") Then mValue = True
        If (LCase(Exte) = "asf") Then mValue = True
        If (LCase(Exte) = "mp3") Then mValue = True
        If (LCase(Exte) = "wav") Then mValue = True
        If (LCase(Exte) = "m4a") Then mValue = True
        If (LCase(Exte) = "aac") Then mValue = True
        If (LCase(Exte) = "wma") Then mValue = True
        If (LCase(Exte) = "ac3") Then mValue = True
        Return mValue
    End Function

    ''' <summary>
    ''' Drops are ignored while files are being added or a conversion runs. Each unsupported file
    ''' gets its own message box, and the accepted ones go to Adder in one batch.
    ''' </summary>
    Private Sub ListViewFile_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewFile.DragDrop
        If (isADDING) Then Exit Sub
        If (mIsConverting = True) Then Exit Sub

        filesToAdd.Clear()
        Dim droppedFiles() As String
        droppedFiles = e.Data.GetData(DataFormats.FileDrop)
        Dim i As Long
        For i = 0 To droppedFiles.GetUpperBound(0)
            If (canAddFile(droppedFiles(i))) Then
                filesToAdd.Add(droppedFiles(i))
            Else
                MsgBox(Langue(54) & vbCrLf & vbCrLf & droppedFiles(i), MsgBoxStyle.Information, Application.ProductName)
            End If
        Next i

        If (filesToAdd.Count > 0) Then
            Adder.laMain = Me
            Adder.ShowDialog()
        End If
    End Sub
    ''' <summary>
    ''' While files are being added the effect is left untouched; otherwise only file drops are
    ''' accepted, as copies.
    ''' </summary>
    Private Sub ListViewFile_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewFile.DragEnter
        If (isADDING) Then Exit Sub
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub ListViewFile_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewFile.MouseWheel
        changeSizeColumn()
    End Sub
    ''' <summary>
    ''' Column 0 takes the width the other four columns leave, minus a 30 px margin. With a 700 px
    ''' list and four 60 px columns it becomes 700 - 240 - 30 = 430.
    ''' </summary>
    Private Sub ListViewFile_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewFile.Resize
        ListViewFile.Columns(0).Width = _
        ListViewFile.Width - _
        ListViewFile.Columns(1).Width - _
        ListViewFile.Columns(2).Width - _
        ListViewFile.Columns(3).Width - _
        ListViewFile.Columns(4).Width - 30
        changeSizeColumn()
    End Sub
    Public Sub StopPlayAll()
        StopPlayEachFile()
        ToolStripImage.Visible = False
        ToolStripDescription.Text = ""
        TabDraw.drawMessage("", Panel1.Width)
    End Sub
    Public Sub resetPlayingAll()
        Dim i As Integer
        Dim mTempo As soundfiles
        For i = 0 To ListViewFile.Items.Count - 1
            mTempo = fileList(i)
            mTempo.mPlaying = False
        Next
    End Sub
    ''' <summary>
    ''' Returns True as soon as any entry reports playing; an empty list gives False.
    ''' </summary>
    Public Function isPlaying() As Boolean
        Dim playing As Boolean
        playing = False
        Dim i As Integer
        Dim mTempo As soundfiles
        For i = 0 To ListViewFile.Items.Count - 1
            mTempo = fileList(i)
            playing = mTempo.isPLaying
            If (playing) Then Exit For
        Next
        Return (playing)
    End Function
    ''' <summary>
    ''' Stops every entry, and only on the last one calls StopBassAllStream, so it is called once;
    ''' with no rows it is never called. Afterwards the saved toolbar image is restored and
    ''' ActivePlaying(2) runs.
    ''' </summary>
    Public Sub StopPlayEachFile()
        Dim i As Integer
        Dim mTempo As soundfiles

        For i = 0 To ListViewFile.Items.Count - 1
            mTempo = fileList(i)
            mTempo.stopPlay()
            If (i = ListViewFile.Items.Count - 1) Then
                mTempo.StopBassAllStream()
            End If
        Next
        ToolStripImage.Image = ToolStripImageSave.Image
        ActivePlaying(2)
    End Sub
    Private Sub ListViewFile_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewFile.Scroll
        changeSizeColumn()
    End Sub
    ''' <summary>
    ''' addFile is disabled only by disableDuringConversion while a conversion runs, so its state
    ''' tells whether one is in progress.
    ''' </summary>
    Private Function isInConversion() As Boolean
        Return (Not addFile.Enabled)
    End Function
    Private Sub reinitSubScrollbar()
        scrolldraw.Maximum = 0
        scrolldraw.Value = 0
        TabDraw.Left = 0
        TabDraw.Width = Panel1.Width
    End Sub
    ''' <summary>
    ''' Resets the sub-scrollbar first. An empty selection stops playback and clears the status
    ''' texts. Otherwise playback is stopped only when no conversion runs, and the status line is
    ''' built, for example "… (MP3 192 kbps, 44100 Hz, 2 channels)", before the waveform is redrawn.
    ''' </summary>
    Private Sub ListViewFile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewFile.SelectedIndexChanged
        Try
            reinitSubScrollbar()
            If (ListViewFile.SelectedItems.Count = 0) Then
                ArretePlayAndUndraw()
                ToolStripDescription.Text = ""
                ToolStripStatusLabel3.Text = ""
                Exit Sub
            End If

            If (Not isInConversion()) Then
                StopPlayAll()
            End If
            Dim mTempo As soundfiles
            mTempo = fileList(ListViewFile.SelectedItems(0).Index)


            ToolStripImage.Visible = True
            ToolStripDescription.Text = timeToString(mTempo.Duration) & " (" & mTempo.Filetype.ToUpper & " " & mTempo.BitRate.ToString & " kbps, " & mTempo.SampleRate.ToString & " Hz, " & mTempo.Channels.ToString & " channels)"

            TabDraw.Left = 0
            redrawZoomAll()
        Catch ex As Exception
        End Try
    End Sub
End Class
