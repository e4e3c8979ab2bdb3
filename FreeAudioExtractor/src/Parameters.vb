''' <summary>
''' The settings that the saves read: the output folder and the MP3, OGG, WMA and FLAC encoder
''' settings, one row each; Ok keeps them and saves the configuration.
''' </summary>
Public Class Parameters
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Also the dialog's AcceptButton, so pressing Enter runs the same click handler that stores
    ''' and saves the settings.
    ''' </summary>
    Private WithEvents OKButton As New Button With {.Text = "Ok", .DialogResult = DialogResult.OK}
    Private WithEvents BrowseButton As New Button With {.Text = "...", .Width = 30}
    ''' <summary>
    ''' addRow adds a label and then its control, so with two columns each label lands in column 0
    ''' and its control in column 1; AutoScroll lets the fifteen rows scroll if they overflow the
    ''' fixed client size.
    ''' </summary>
    Private Table As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
    Private OutputPath As New TextBox With {.Width = 220}
    ''' <summary>
    ''' NumericUpDown throws when Value is set outside Minimum to Maximum, so Parameters_Load fails
    ''' on any stored setting outside these ranges.
    ''' </summary>
    Private Mp3Bitrate As New NumericUpDown With {.Minimum = 32, .Maximum = 320}
    Private Mp3Vbr As New CheckBox
    Private Mp3VbrQuality As New NumericUpDown With {.Minimum = 0, .Maximum = 9}
    Private Mp3Channel As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private Mp3Frequency As New NumericUpDown With {.Minimum = 0, .Maximum = 48000}
    Private OggQualityRate As New NumericUpDown With {.Minimum = 0, .Maximum = 10}
    Private OggQuality As New CheckBox
    Private OggBitrate As New NumericUpDown With {.Minimum = 32, .Maximum = 500}
    Private OggChannel As New NumericUpDown With {.Minimum = 1, .Maximum = 2}
    Private OggFrequency As New NumericUpDown With {.Minimum = 8000, .Maximum = 48000}
    Private WmaBitrate As New NumericUpDown With {.Minimum = 32, .Maximum = 320}
    Private WmaFrequency As New NumericUpDown With {.Minimum = 8000, .Maximum = 48000}
    Private FlacQuality As New NumericUpDown With {.Minimum = 0, .Maximum = 8}

    Public Sub New()
        Me.Text = "Parameters"
        Me.ClientSize = New Size(500, 460)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.AcceptButton = OKButton
        ' Mp3Channel's SelectedIndex is what gets stored, so this order fixes the meaning of each
        ' stored value: 0 is Stereo and 3 is Mono.
        Mp3Channel.Items.AddRange(New Object() {"Stereo", "Joint stereo", "Dual channel", "Mono"})
        Dim folder As New FlowLayoutPanel With {.AutoSize = True, .Margin = New Padding(0)}
        folder.Controls.AddRange(New Control() {OutputPath, BrowseButton})
        addRow("Output folder (empty: the source's)", folder)
        addRow("MP3 bitrate (kbps)", Mp3Bitrate)
        addRow("MP3 variable bitrate", Mp3Vbr)
        addRow("MP3 VBR quality (0 best)", Mp3VbrQuality)
        addRow("MP3 channels", Mp3Channel)
        addRow("MP3 frequency (0: the source's)", Mp3Frequency)
        addRow("OGG use the quality rate", OggQuality)
        addRow("OGG quality rate (0-10)", OggQualityRate)
        addRow("OGG bitrate (kbps)", OggBitrate)
        addRow("OGG channels", OggChannel)
        addRow("OGG frequency", OggFrequency)
        addRow("WMA bitrate (kbps)", WmaBitrate)
        addRow("WMA frequency", WmaFrequency)
        addRow("FLAC compression (0-8)", FlacQuality)
        ' The empty label keeps OKButton in the control column.
        addRow("", OKButton)
        Me.Controls.Add(Table)
    End Sub

    Private Sub addRow(ByVal text As String, ByVal value As Control)
        Table.Controls.Add(New Label With {.Text = text, .AutoSize = True, .Anchor = AnchorStyles.Left})
        Table.Controls.Add(value)
    End Sub

    Private Sub Parameters_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Replaces the constructor's fixed title with a text looked up by index.
        Me.Text = Langue(26)
        OutputPath.Text = mOutputPath
        With mp3ParamsStructure
            Mp3Bitrate.Value = .mMP3BITRATE
            Mp3Vbr.Checked = .mMP3VBR
            Mp3VbrQuality.Value = .mMP3VBRQUALITY
            ' A stored value of -1 leaves no item selected; 4 or more throws.
            Mp3Channel.SelectedIndex = .mMP3CHANNEL
            Mp3Frequency.Value = .mMP3FREQUENCY
        End With
        With oggParamsStructure
            OggQuality.Checked = .mOGGQUALITY
            OggQualityRate.Value = .mOGGQUALITYRATE
            OggBitrate.Value = .mOGGBITRATE
            OggChannel.Value = .mOGGCHANNEL
            OggFrequency.Value = .mOGGFREQUENCY
        End With
        WmaBitrate.Value = wmaParamsStructure.mBITRATE
        WmaFrequency.Value = wmaParamsStructure.mFREQUENCY
        FlacQuality.Value = mFlacQuality
    End Sub

    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Using browser As New FolderBrowserDialog
            ' Opens the browser at the current text; an empty box leaves the dialog's own starting
            ' folder.
            browser.SelectedPath = OutputPath.Text
            If browser.ShowDialog(Me) = DialogResult.OK Then OutputPath.Text = browser.SelectedPath
        End Using
    End Sub

    ''' <summary>
    ''' Only this handler writes the globals, so closing the form any other way discards every edit
    ''' and saves nothing.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Trimmed so that a box of spaces stores an empty path, which the label describes as using
        ' the source's folder.
        mOutputPath = OutputPath.Text.Trim()
        With mp3ParamsStructure
            .mMP3BITRATE = Mp3Bitrate.Value
            .mMP3VBR = Mp3Vbr.Checked
            .mMP3VBRQUALITY = Mp3VbrQuality.Value
            ' Stores -1 if nothing is selected, which Parameters_Load can read back.
            .mMP3CHANNEL = Mp3Channel.SelectedIndex
            .mMP3FREQUENCY = Mp3Frequency.Value
        End With
        With oggParamsStructure
            .mOGGQUALITY = OggQuality.Checked
            .mOGGQUALITYRATE = OggQualityRate.Value
            .mOGGBITRATE = OggBitrate.Value
            ' OggChannel's range keeps this at 1 or 2.
            .mOGGCHANNEL = OggChannel.Value
            .mOGGFREQUENCY = OggFrequency.Value
        End With
        wmaParamsStructure.mBITRATE = WmaBitrate.Value
        wmaParamsStructure.mFREQUENCY = WmaFrequency.Value
        mFlacQuality = FlacQuality.Value
        ' Runs after every field above is assigned, so the saved configuration matches what the
        ' dialog shows.
        saveCONFIGURATION()
        Me.Close()
    End Sub
End Class
