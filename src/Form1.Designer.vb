<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TargetNumber = New System.Windows.Forms.NumericUpDown()
        Me.StartButton = New System.Windows.Forms.Button()
        Me.CheckButton = New System.Windows.Forms.Button()
        Me.ResultLabel = New System.Windows.Forms.Label()
        CType(Me.TargetNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TargetNumber
        '
        Me.TargetNumber.Location = New System.Drawing.Point(12, 12)
        Me.TargetNumber.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.TargetNumber.Name = "TargetNumber"
        Me.TargetNumber.Size = New System.Drawing.Size(60, 20)
        Me.TargetNumber.TabIndex = 0
        '
        'StartButton
        '
        Me.StartButton.Location = New System.Drawing.Point(12, 40)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(110, 25)
        Me.StartButton.TabIndex = 1
        Me.StartButton.Text = "Start download"
        '
        'CheckButton
        '
        Me.CheckButton.Location = New System.Drawing.Point(130, 40)
        Me.CheckButton.Name = "CheckButton"
        Me.CheckButton.Size = New System.Drawing.Size(110, 25)
        Me.CheckButton.TabIndex = 2
        Me.CheckButton.Text = "Check download"
        '
        'ResultLabel
        '
        Me.ResultLabel.Location = New System.Drawing.Point(12, 75)
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.Size = New System.Drawing.Size(228, 20)
        Me.ResultLabel.TabIndex = 3
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(252, 105)
        Me.Controls.Add(Me.TargetNumber)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.CheckButton)
        Me.Controls.Add(Me.ResultLabel)
        Me.Name = "Form1"
        Me.Text = "USBdownload1"
        CType(Me.TargetNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TargetNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents CheckButton As System.Windows.Forms.Button
    Friend WithEvents ResultLabel As System.Windows.Forms.Label
End Class
