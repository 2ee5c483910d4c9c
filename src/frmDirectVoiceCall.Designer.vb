<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDirectVoiceCall
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CallStateLabel = New System.Windows.Forms.Label()
        Me.CallTimeLabel = New System.Windows.Forms.Label()
        Me.EndCallButton = New System.Windows.Forms.Button()
        Me.CallTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'CallStateLabel
        '
        Me.CallStateLabel.Location = New System.Drawing.Point(12, 12)
        Me.CallStateLabel.Name = "CallStateLabel"
        Me.CallStateLabel.Size = New System.Drawing.Size(268, 34)
        Me.CallStateLabel.TabIndex = 0
        Me.CallStateLabel.Text = "Calling"
        Me.CallStateLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CallTimeLabel
        '
        Me.CallTimeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CallTimeLabel.Location = New System.Drawing.Point(12, 50)
        Me.CallTimeLabel.Name = "CallTimeLabel"
        Me.CallTimeLabel.Size = New System.Drawing.Size(268, 30)
        Me.CallTimeLabel.TabIndex = 1
        Me.CallTimeLabel.Text = "00:00"
        Me.CallTimeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'EndCallButton
        '
        Me.EndCallButton.Location = New System.Drawing.Point(102, 90)
        Me.EndCallButton.Name = "EndCallButton"
        Me.EndCallButton.Size = New System.Drawing.Size(88, 23)
        Me.EndCallButton.TabIndex = 2
        Me.EndCallButton.Text = "End Call"
        Me.EndCallButton.UseVisualStyleBackColor = True
        '
        'CallTimer
        '
        Me.CallTimer.Interval = 1000
        '
        'frmDirectVoiceCall
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 125)
        Me.Controls.Add(Me.EndCallButton)
        Me.Controls.Add(Me.CallTimeLabel)
        Me.Controls.Add(Me.CallStateLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmDirectVoiceCall"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Direct Call"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CallStateLabel As System.Windows.Forms.Label
    Friend WithEvents CallTimeLabel As System.Windows.Forms.Label
    Friend WithEvents EndCallButton As System.Windows.Forms.Button
    Friend WithEvents CallTimer As System.Windows.Forms.Timer
End Class
