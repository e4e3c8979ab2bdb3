Partial Class main
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(main))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LaunchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetModifyTagToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.ListViewFile = New xListView.listViewx()
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.scrolldraw = New System.Windows.Forms.HScrollBar()
        Me.ToolStripDraw = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripStartMark = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripEndMark = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbPlay = New System.Windows.Forms.ToolStripButton()
        Me.tsbPause = New System.Windows.Forms.ToolStripButton()
        Me.tsbStop = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripDescription = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripImage = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripImageSave = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripComboFormat = New System.Windows.Forms.ToolStripComboBox()
        Me.ContextTray = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ShowWindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.StartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseFreeDownloaderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FolderBrowser = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialogBox = New System.Windows.Forms.OpenFileDialog()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.addFile = New System.Windows.Forms.ToolStripButton()
        Me.SaveBtn = New System.Windows.Forms.ToolStripSplitButton()
        Me.SameFormatAsOriginalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.Mp3RecompressToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WavToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OggToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlacToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WmaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CancelBtn = New System.Windows.Forms.ToolStripButton()
        Me.clearBtn = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.paramBtn = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.TmrNextConversion = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StopCaptureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenOutputDirectoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LanguageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpusToTranslateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ActionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetModifyTagToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnSelectAllToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.PlayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PauseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StopToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetStartToCurrentCursorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetEndToCurrentCursorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaceBookRecommendToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TwitterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HomepageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.UpdateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ToolStripDraw.SuspendLayout()
        Me.ContextTray.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 458)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(753, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(243, 17)
        Me.ToolStripStatusLabel1.Text = "Northwind Studio 2011 - http://www.northwind.example"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel2.Text = "|"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(485, 17)
        Me.ToolStripStatusLabel3.Spring = True
        Me.ToolStripStatusLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RenameToolStripMenuItem, Me.LaunchToolStripMenuItem, Me.SetModifyTagToolStripMenuItem1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(202, 70)
        '
        'RenameToolStripMenuItem
        '
        Me.RenameToolStripMenuItem.Image = CType(resources.GetObject("RenameToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
        Me.RenameToolStripMenuItem.Size = New System.Drawing.Size(201, 22)
        Me.RenameToolStripMenuItem.Text = "Save Audio (Ctrl+S)"
        '
        'LaunchToolStripMenuItem
        '
        Me.LaunchToolStripMenuItem.Image = CType(resources.GetObject("LaunchToolStripMenuItem.Image"), System.Drawing.Image)
        Me.LaunchToolStripMenuItem.Name = "LaunchToolStripMenuItem"
        Me.LaunchToolStripMenuItem.Size = New System.Drawing.Size(201, 22)
        Me.LaunchToolStripMenuItem.Text = "Play this file (Ctrl+P)"
        '
        'SetModifyTagToolStripMenuItem1
        '
        Me.SetModifyTagToolStripMenuItem1.Name = "SetModifyTagToolStripMenuItem1"
        Me.SetModifyTagToolStripMenuItem1.Size = New System.Drawing.Size(201, 22)
        Me.SetModifyTagToolStripMenuItem1.Text = "Set/Modify Tag (Ctrl+T)"
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer2.IsSplitterFixed = True
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 78)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.ListViewFile)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TableLayoutPanel1)
        Me.SplitContainer2.Panel2MinSize = 150
        Me.SplitContainer2.Size = New System.Drawing.Size(753, 380)
        Me.SplitContainer2.SplitterDistance = 226
        Me.SplitContainer2.TabIndex = 8
        '
        'ListViewFile
        '
        Me.ListViewFile.AllowDrop = True
        Me.ListViewFile.CheckBoxes = True
        Me.ListViewFile.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader8, Me.ColumnHeader9, Me.ColumnHeader10})
        Me.ListViewFile.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ListViewFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewFile.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListViewFile.FullRowSelect = True
        Me.ListViewFile.GridLines = True
        Me.ListViewFile.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewFile.HideSelection = False
        Me.ListViewFile.Location = New System.Drawing.Point(0, 0)
        Me.ListViewFile.MultiSelect = False
        Me.ListViewFile.Name = "ListViewFile"
        Me.ListViewFile.Size = New System.Drawing.Size(753, 226)
        Me.ListViewFile.TabIndex = 2
        Me.ListViewFile.UseCompatibleStateImageBehavior = False
        Me.ListViewFile.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "FileName"
        Me.ColumnHeader6.Width = 343
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Start"
        Me.ColumnHeader7.Width = 58
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "End"
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Informations"
        Me.ColumnHeader9.Width = 163
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Text = "Progress"
        Me.ColumnHeader10.Width = 98
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ToolStripDraw, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.89404!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 84.10596!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(753, 150)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.scrolldraw)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 23)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(753, 127)
        Me.Panel1.TabIndex = 2
        '
        'scrolldraw
        '
        Me.scrolldraw.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.scrolldraw.LargeChange = 101
        Me.scrolldraw.Location = New System.Drawing.Point(0, 109)
        Me.scrolldraw.Name = "scrolldraw"
        Me.scrolldraw.Size = New System.Drawing.Size(753, 18)
        Me.scrolldraw.SmallChange = 100
        Me.scrolldraw.TabIndex = 0
        '
        'ToolStripDraw
        '
        Me.ToolStripDraw.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton3, Me.ToolStripButton5, Me.ToolStripButton7, Me.ToolStripButton10, Me.ToolStripSeparator4, Me.ToolStripStartMark, Me.ToolStripEndMark, Me.ToolStripSeparator7, Me.tsbPlay, Me.tsbPause, Me.tsbStop, Me.ToolStripSeparator6, Me.ToolStripDescription, Me.ToolStripImage, Me.ToolStripImageSave, Me.ToolStripComboFormat})
        Me.ToolStripDraw.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripDraw.Name = "ToolStripDraw"
        Me.ToolStripDraw.Size = New System.Drawing.Size(753, 23)
        Me.ToolStripDraw.TabIndex = 0
        Me.ToolStripDraw.Text = "ToolStripDraw"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton3.ToolTipText = "Zoom In"
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = CType(resources.GetObject("ToolStripButton5.Image"), System.Drawing.Image)
        Me.ToolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton5.ToolTipText = "Zoom Out"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = CType(resources.GetObject("ToolStripButton7.Image"), System.Drawing.Image)
        Me.ToolStripButton7.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton7.Name = "ToolStripButton7"
        Me.ToolStripButton7.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton7.ToolTipText = "Zoom Minimum"
        '
        'ToolStripButton10
        '
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = CType(resources.GetObject("ToolStripButton10.Image"), System.Drawing.Image)
        Me.ToolStripButton10.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton10.Name = "ToolStripButton10"
        Me.ToolStripButton10.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton10.ToolTipText = "Zoom Maximum"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 23)
        '
        'ToolStripStartMark
        '
        Me.ToolStripStartMark.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripStartMark.Enabled = False
        Me.ToolStripStartMark.Image = CType(resources.GetObject("ToolStripStartMark.Image"), System.Drawing.Image)
        Me.ToolStripStartMark.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripStartMark.Name = "ToolStripStartMark"
        Me.ToolStripStartMark.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripStartMark.Text = "Set start to current position (Ctrl+Q)"
        '
        'ToolStripEndMark
        '
        Me.ToolStripEndMark.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripEndMark.Enabled = False
        Me.ToolStripEndMark.Image = CType(resources.GetObject("ToolStripEndMark.Image"), System.Drawing.Image)
        Me.ToolStripEndMark.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripEndMark.Name = "ToolStripEndMark"
        Me.ToolStripEndMark.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripEndMark.Text = "Set End to Current cursor (Ctrl+W)"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 23)
        '
        'tsbPlay
        '
        Me.tsbPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPlay.Image = CType(resources.GetObject("tsbPlay.Image"), System.Drawing.Image)
        Me.tsbPlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPlay.Name = "tsbPlay"
        Me.tsbPlay.Size = New System.Drawing.Size(23, 20)
        Me.tsbPlay.ToolTipText = "Play file (Ctrl+P)"
        '
        'tsbPause
        '
        Me.tsbPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPause.Image = CType(resources.GetObject("tsbPause.Image"), System.Drawing.Image)
        Me.tsbPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPause.Name = "tsbPause"
        Me.tsbPause.Size = New System.Drawing.Size(23, 20)
        Me.tsbPause.ToolTipText = "Pause (Ctrl+Space)"
        '
        'tsbStop
        '
        Me.tsbStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbStop.Image = CType(resources.GetObject("tsbStop.Image"), System.Drawing.Image)
        Me.tsbStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbStop.Name = "tsbStop"
        Me.tsbStop.Size = New System.Drawing.Size(23, 20)
        Me.tsbStop.Text = "Stop (Ctrl+X)"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 23)
        '
        'ToolStripDescription
        '
        Me.ToolStripDescription.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripDescription.Name = "ToolStripDescription"
        Me.ToolStripDescription.Size = New System.Drawing.Size(0, 20)
        '
        'ToolStripImage
        '
        Me.ToolStripImage.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripImage.Image = CType(resources.GetObject("ToolStripImage.Image"), System.Drawing.Image)
        Me.ToolStripImage.Name = "ToolStripImage"
        Me.ToolStripImage.Size = New System.Drawing.Size(16, 20)
        Me.ToolStripImage.Visible = False
        '
        'ToolStripImageSave
        '
        Me.ToolStripImageSave.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripImageSave.Image = CType(resources.GetObject("ToolStripImageSave.Image"), System.Drawing.Image)
        Me.ToolStripImageSave.Name = "ToolStripImageSave"
        Me.ToolStripImageSave.Size = New System.Drawing.Size(16, 20)
        Me.ToolStripImageSave.Visible = False
        '
        'ToolStripComboFormat
        '
        Me.ToolStripComboFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboFormat.Items.AddRange(New Object() {"Stream copy", "Mp3", "Wav", "Ogg", "Flac", "Wma"})
        Me.ToolStripComboFormat.Margin = New System.Windows.Forms.Padding(1, 1, 1, 2)
        Me.ToolStripComboFormat.Name = "ToolStripComboFormat"
        Me.ToolStripComboFormat.Padding = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.ToolStripComboFormat.Size = New System.Drawing.Size(75, 20)
        '
        'ContextTray
        '
        Me.ContextTray.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowWindowToolStripMenuItem, Me.ToolStripSeparator1, Me.StartToolStripMenuItem, Me.StopToolStripMenuItem, Me.ToolStripMenuItem5, Me.CloseFreeDownloaderToolStripMenuItem})
        Me.ContextTray.Name = "ContextTray"
        Me.ContextTray.Size = New System.Drawing.Size(181, 104)
        '
        'ShowWindowToolStripMenuItem
        '
        Me.ShowWindowToolStripMenuItem.Name = "ShowWindowToolStripMenuItem"
        Me.ShowWindowToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ShowWindowToolStripMenuItem.Text = "Show Main Window"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(177, 6)
        '
        'StartToolStripMenuItem
        '
        Me.StartToolStripMenuItem.Image = CType(resources.GetObject("StartToolStripMenuItem.Image"), System.Drawing.Image)
        Me.StartToolStripMenuItem.Name = "StartToolStripMenuItem"
        Me.StartToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F10
        Me.StartToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.StartToolStripMenuItem.Text = "Start Capture"
        '
        'StopToolStripMenuItem
        '
        Me.StopToolStripMenuItem.Image = CType(resources.GetObject("StopToolStripMenuItem.Image"), System.Drawing.Image)
        Me.StopToolStripMenuItem.Name = "StopToolStripMenuItem"
        Me.StopToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F10
        Me.StopToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.StopToolStripMenuItem.Text = "Stop Capture"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(177, 6)
        '
        'CloseFreeDownloaderToolStripMenuItem
        '
        Me.CloseFreeDownloaderToolStripMenuItem.Name = "CloseFreeDownloaderToolStripMenuItem"
        Me.CloseFreeDownloaderToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.CloseFreeDownloaderToolStripMenuItem.Text = "Exit Application"
        '
        'OpenFileDialogBox
        '
        Me.OpenFileDialogBox.FileName = "OpenFileDialog1"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.addFile, Me.SaveBtn, Me.CancelBtn, Me.clearBtn, Me.ToolStripSeparator3, Me.paramBtn, Me.ToolStripButton1, Me.ToolStripSeparator2, Me.ToolStripButton8, Me.ToolStripSeparator5, Me.ToolStripButton4})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(753, 54)
        Me.ToolStrip1.TabIndex = 5
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'addFile
        '
        Me.addFile.CheckOnClick = True
        Me.addFile.Image = CType(resources.GetObject("addFile.Image"), System.Drawing.Image)
        Me.addFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.addFile.Name = "addFile"
        Me.addFile.Size = New System.Drawing.Size(54, 51)
        Me.addFile.Text = "Add File"
        Me.addFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.addFile.ToolTipText = "Only Capture audio (extract audio from video)"
        '
        'SaveBtn
        '
        Me.SaveBtn.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SameFormatAsOriginalToolStripMenuItem, Me.ToolStripMenuItem7, Me.Mp3RecompressToolStripMenuItem, Me.WavToolStripMenuItem, Me.OggToolStripMenuItem, Me.FlacToolStripMenuItem, Me.WmaToolStripMenuItem})
        Me.SaveBtn.Image = CType(resources.GetObject("SaveBtn.Image"), System.Drawing.Image)
        Me.SaveBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveBtn.Name = "SaveBtn"
        Me.SaveBtn.Size = New System.Drawing.Size(48, 51)
        Me.SaveBtn.Tag = "0"
        Me.SaveBtn.Text = "Save"
        Me.SaveBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'SameFormatAsOriginalToolStripMenuItem
        '
        Me.SameFormatAsOriginalToolStripMenuItem.Name = "SameFormatAsOriginalToolStripMenuItem"
        Me.SameFormatAsOriginalToolStripMenuItem.Size = New System.Drawing.Size(340, 22)
        Me.SameFormatAsOriginalToolStripMenuItem.Text = "Same format as original (Fast)"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(337, 6)
        '
        'Mp3RecompressToolStripMenuItem
        '
        Me.Mp3RecompressToolStripMenuItem.Enabled = False
        Me.Mp3RecompressToolStripMenuItem.Name = "Mp3RecompressToolStripMenuItem"
        Me.Mp3RecompressToolStripMenuItem.Size = New System.Drawing.Size(340, 22)
        Me.Mp3RecompressToolStripMenuItem.Text = "Mp3 (install lame_enc.dll in c:\windows\system32)"
        '
        'WavToolStripMenuItem
        '
        Me.WavToolStripMenuItem.Name = "WavToolStripMenuItem"
        Me.WavToolStripMenuItem.Size = New System.Drawing.Size(340, 22)
        Me.WavToolStripMenuItem.Text = "Wav"
        '
        'OggToolStripMenuItem
        '
        Me.OggToolStripMenuItem.Name = "OggToolStripMenuItem"
        Me.OggToolStripMenuItem.Size = New System.Drawing.Size(340, 22)
        Me.OggToolStripMenuItem.Text = "Ogg"
        '
        'FlacToolStripMenuItem
        '
        Me.FlacToolStripMenuItem.Name = "FlacToolStripMenuItem"
        Me.FlacToolStripMenuItem.Size = New System.Drawing.Size(340, 22)
        Me.FlacToolStripMenuItem.Text = "Flac"
        '
        'WmaToolStripMenuItem
        '
        Me.WmaToolStripMenuItem.Name = "WmaToolStripMenuItem"
        Me.WmaToolStripMenuItem.Size = New System.Drawing.Size(340, 22)
        Me.WmaToolStripMenuItem.Text = "Wma"
        '
        'CancelBtn
        '
        Me.CancelBtn.Image = CType(resources.GetObject("CancelBtn.Image"), System.Drawing.Image)
        Me.CancelBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(47, 51)
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CancelBtn.Visible = False
        '
        'clearBtn
        '
        Me.clearBtn.Image = CType(resources.GetObject("clearBtn.Image"), System.Drawing.Image)
        Me.clearBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.clearBtn.Name = "clearBtn"
        Me.clearBtn.Size = New System.Drawing.Size(55, 51)
        Me.clearBtn.Text = "Clear All"
        Me.clearBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 54)
        '
        'paramBtn
        '
        Me.paramBtn.Image = CType(resources.GetObject("paramBtn.Image"), System.Drawing.Image)
        Me.paramBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.paramBtn.Name = "paramBtn"
        Me.paramBtn.Size = New System.Drawing.Size(70, 51)
        Me.paramBtn.Text = "Parameters"
        Me.paramBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(59, 51)
        Me.ToolStripButton1.Text = "Select All"
        Me.ToolStripButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolStripButton1.ToolTipText = "Select All the files in the list"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 54)
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripButton8.Image = CType(resources.GetObject("ToolStripButton8.Image"), System.Drawing.Image)
        Me.ToolStripButton8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton8.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton8.Name = "ToolStripButton8"
        Me.ToolStripButton8.Size = New System.Drawing.Size(86, 51)
        Me.ToolStripButton8.Text = "My Saved files"
        Me.ToolStripButton8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolStripButton8.ToolTipText = "Open Output directory (Ctrl+O)"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 54)
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(44, 51)
        Me.ToolStripButton4.Text = "About"
        Me.ToolStripButton4.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "audio16.png")
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackgroundImage = My.Resources.Resources.c_bg
        Me.MenuStrip1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.LanguageToolStripMenuItem, Me.ActionToolStripMenuItem, Me.ShareToolStripMenuItem, Me.InformationToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(753, 24)
        Me.MenuStrip1.TabIndex = 7
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddFileToolStripMenuItem, Me.StopCaptureToolStripMenuItem, Me.SaveToolStripMenuItem, Me.ToolStripMenuItem6, Me.OpenOutputDirectoryToolStripMenuItem, Me.ToolStripMenuItem2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'AddFileToolStripMenuItem
        '
        Me.AddFileToolStripMenuItem.Image = CType(resources.GetObject("AddFileToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AddFileToolStripMenuItem.Name = "AddFileToolStripMenuItem"
        Me.AddFileToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.AddFileToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.AddFileToolStripMenuItem.Text = "Add file"
        '
        'StopCaptureToolStripMenuItem
        '
        Me.StopCaptureToolStripMenuItem.Enabled = False
        Me.StopCaptureToolStripMenuItem.Image = CType(resources.GetObject("StopCaptureToolStripMenuItem.Image"), System.Drawing.Image)
        Me.StopCaptureToolStripMenuItem.Name = "StopCaptureToolStripMenuItem"
        Me.StopCaptureToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.StopCaptureToolStripMenuItem.Text = "Cancel"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(234, 6)
        '
        'OpenOutputDirectoryToolStripMenuItem
        '
        Me.OpenOutputDirectoryToolStripMenuItem.Image = CType(resources.GetObject("OpenOutputDirectoryToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenOutputDirectoryToolStripMenuItem.Name = "OpenOutputDirectoryToolStripMenuItem"
        Me.OpenOutputDirectoryToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenOutputDirectoryToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.OpenOutputDirectoryToolStripMenuItem.Text = "Open Output directory"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(234, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'LanguageToolStripMenuItem
        '
        Me.LanguageToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpusToTranslateToolStripMenuItem, Me.ToolStripMenuItem4})
        Me.LanguageToolStripMenuItem.Name = "LanguageToolStripMenuItem"
        Me.LanguageToolStripMenuItem.Size = New System.Drawing.Size(71, 20)
        Me.LanguageToolStripMenuItem.Text = "Language"
        '
        'HelpusToTranslateToolStripMenuItem
        '
        Me.HelpusToTranslateToolStripMenuItem.Name = "HelpusToTranslateToolStripMenuItem"
        Me.HelpusToTranslateToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.HelpusToTranslateToolStripMenuItem.Text = "Help us to translate"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(173, 6)
        '
        'ActionToolStripMenuItem
        '
        Me.ActionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetModifyTagToolStripMenuItem, Me.ToolStripMenuItem3, Me.SelectAllToolStripMenuItem1, Me.UnSelectAllToolStripMenuItem1, Me.ToolStripMenuItem9, Me.PlayToolStripMenuItem, Me.PauseToolStripMenuItem, Me.StopToolStripMenuItem1, Me.ToolStripMenuItem8, Me.SetStartToCurrentCursorToolStripMenuItem, Me.SetEndToCurrentCursorToolStripMenuItem})
        Me.ActionToolStripMenuItem.Name = "ActionToolStripMenuItem"
        Me.ActionToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
        Me.ActionToolStripMenuItem.Text = "Action"
        '
        'SetModifyTagToolStripMenuItem
        '
        Me.SetModifyTagToolStripMenuItem.Name = "SetModifyTagToolStripMenuItem"
        Me.SetModifyTagToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.SetModifyTagToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.SetModifyTagToolStripMenuItem.Text = "Set/Modify Tag"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(248, 6)
        '
        'SelectAllToolStripMenuItem1
        '
        Me.SelectAllToolStripMenuItem1.Name = "SelectAllToolStripMenuItem1"
        Me.SelectAllToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.SelectAllToolStripMenuItem1.Size = New System.Drawing.Size(251, 22)
        Me.SelectAllToolStripMenuItem1.Text = "Select All"
        '
        'UnSelectAllToolStripMenuItem1
        '
        Me.UnSelectAllToolStripMenuItem1.Name = "UnSelectAllToolStripMenuItem1"
        Me.UnSelectAllToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.UnSelectAllToolStripMenuItem1.Size = New System.Drawing.Size(251, 22)
        Me.UnSelectAllToolStripMenuItem1.Text = "UnSelect All"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(248, 6)
        '
        'PlayToolStripMenuItem
        '
        Me.PlayToolStripMenuItem.Image = CType(resources.GetObject("PlayToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PlayToolStripMenuItem.Name = "PlayToolStripMenuItem"
        Me.PlayToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PlayToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.PlayToolStripMenuItem.Text = "Play"
        '
        'PauseToolStripMenuItem
        '
        Me.PauseToolStripMenuItem.Image = CType(resources.GetObject("PauseToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PauseToolStripMenuItem.Name = "PauseToolStripMenuItem"
        Me.PauseToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Space), System.Windows.Forms.Keys)
        Me.PauseToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.PauseToolStripMenuItem.Text = "Pause"
        '
        'StopToolStripMenuItem1
        '
        Me.StopToolStripMenuItem1.Image = CType(resources.GetObject("StopToolStripMenuItem1.Image"), System.Drawing.Image)
        Me.StopToolStripMenuItem1.Name = "StopToolStripMenuItem1"
        Me.StopToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.StopToolStripMenuItem1.Size = New System.Drawing.Size(251, 22)
        Me.StopToolStripMenuItem1.Text = "Stop"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(248, 6)
        '
        'SetStartToCurrentCursorToolStripMenuItem
        '
        Me.SetStartToCurrentCursorToolStripMenuItem.Enabled = False
        Me.SetStartToCurrentCursorToolStripMenuItem.Image = CType(resources.GetObject("SetStartToCurrentCursorToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SetStartToCurrentCursorToolStripMenuItem.Name = "SetStartToCurrentCursorToolStripMenuItem"
        Me.SetStartToCurrentCursorToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.SetStartToCurrentCursorToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.SetStartToCurrentCursorToolStripMenuItem.Text = "Set &Start to current cursor"
        '
        'SetEndToCurrentCursorToolStripMenuItem
        '
        Me.SetEndToCurrentCursorToolStripMenuItem.Enabled = False
        Me.SetEndToCurrentCursorToolStripMenuItem.Image = CType(resources.GetObject("SetEndToCurrentCursorToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SetEndToCurrentCursorToolStripMenuItem.Name = "SetEndToCurrentCursorToolStripMenuItem"
        Me.SetEndToCurrentCursorToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.SetEndToCurrentCursorToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.SetEndToCurrentCursorToolStripMenuItem.Text = "Set &End to current cursor"
        '
        'ShareToolStripMenuItem
        '
        Me.ShareToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FaceBookRecommendToolStripMenuItem, Me.TwitterToolStripMenuItem})
        Me.ShareToolStripMenuItem.Name = "ShareToolStripMenuItem"
        Me.ShareToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me.ShareToolStripMenuItem.Text = "Share"
        '
        'FaceBookRecommendToolStripMenuItem
        '
        Me.FaceBookRecommendToolStripMenuItem.Image = CType(resources.GetObject("FaceBookRecommendToolStripMenuItem.Image"), System.Drawing.Image)
        Me.FaceBookRecommendToolStripMenuItem.Name = "FaceBookRecommendToolStripMenuItem"
        Me.FaceBookRecommendToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.FaceBookRecommendToolStripMenuItem.Text = "Recommand on Facebook"
        '
        'TwitterToolStripMenuItem
        '
        Me.TwitterToolStripMenuItem.Image = CType(resources.GetObject("TwitterToolStripMenuItem.Image"), System.Drawing.Image)
        Me.TwitterToolStripMenuItem.Name = "TwitterToolStripMenuItem"
        Me.TwitterToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.TwitterToolStripMenuItem.Text = "Twitter"
        '
        'InformationToolStripMenuItem
        '
        Me.InformationToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HomepageToolStripMenuItem, Me.ToolStripMenuItem1, Me.UpdateToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.InformationToolStripMenuItem.Name = "InformationToolStripMenuItem"
        Me.InformationToolStripMenuItem.Size = New System.Drawing.Size(82, 20)
        Me.InformationToolStripMenuItem.Text = "Information"
        '
        'HomepageToolStripMenuItem
        '
        Me.HomepageToolStripMenuItem.Image = CType(resources.GetObject("HomepageToolStripMenuItem.Image"), System.Drawing.Image)
        Me.HomepageToolStripMenuItem.Name = "HomepageToolStripMenuItem"
        Me.HomepageToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.HomepageToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.HomepageToolStripMenuItem.Text = "Homepage"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(173, 6)
        '
        'UpdateToolStripMenuItem
        '
        Me.UpdateToolStripMenuItem.Name = "UpdateToolStripMenuItem"
        Me.UpdateToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.UpdateToolStripMenuItem.Text = "Update"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Image = CType(resources.GetObject("AboutToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(753, 480)
        Me.Controls.Add(Me.SplitContainer2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(647, 300)
        Me.Name = "main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Free Audio Extractor"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ToolStripDraw.ResumeLayout(False)
        Me.ToolStripDraw.PerformLayout()
        Me.ContextTray.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
