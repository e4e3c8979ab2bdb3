<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Adder
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LabelFile = New System.Windows.Forms.Label()
        Me.LabelFrames = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.CancelButton1 = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'LabelFile
        '
        Me.LabelFile.AutoEllipsis = True
        Me.LabelFile.Location = New System.Drawing.Point(12, 12)
        Me.LabelFile.Name = "LabelFile"
        Me.LabelFile.Size = New System.Drawing.Size(376, 18)
        Me.LabelFile.TabIndex = 0
        '
        'LabelFrames
        '
        Me.LabelFrames.Location = New System.Drawing.Point(12, 34)
        Me.LabelFrames.Name = "LabelFrames"
        Me.LabelFrames.Size = New System.Drawing.Size(376, 18)
        Me.LabelFrames.TabIndex = 1
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 56)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(376, 18)
        Me.ProgressBar1.TabIndex = 2
        '
        'CancelButton1
        '
        Me.CancelButton1.Location = New System.Drawing.Point(150, 84)
        Me.CancelButton1.Name = "CancelButton1"
        Me.CancelButton1.Size = New System.Drawing.Size(100, 26)
        Me.CancelButton1.TabIndex = 3
        Me.CancelButton1.Text = "Cancel"
        Me.CancelButton1.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 100
        '
        'Adder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 122)
        Me.ControlBox = False
        Me.Controls.Add(Me.CancelButton1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.LabelFrames)
        Me.Controls.Add(Me.LabelFile)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "Adder"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Adding files"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelFile As System.Windows.Forms.Label
    Friend WithEvents LabelFrames As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents CancelButton1 As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
