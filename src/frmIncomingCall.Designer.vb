<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIncomingCall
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
        Me.CallerLabel = New System.Windows.Forms.Label()
        Me.AcceptCallButton = New System.Windows.Forms.Button()
        Me.BusyButton = New System.Windows.Forms.Button()
        Me.DeclineButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CallerLabel
        '
        Me.CallerLabel.Location = New System.Drawing.Point(12, 12)
        Me.CallerLabel.Name = "CallerLabel"
        Me.CallerLabel.Size = New System.Drawing.Size(258, 44)
        Me.CallerLabel.TabIndex = 3
        Me.CallerLabel.Text = "Incoming call"
        Me.CallerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AcceptCallButton
        '
        Me.AcceptCallButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptCallButton.Location = New System.Drawing.Point(12, 66)
        Me.AcceptCallButton.Name = "AcceptCallButton"
        Me.AcceptCallButton.Size = New System.Drawing.Size(80, 23)
        Me.AcceptCallButton.TabIndex = 0
        Me.AcceptCallButton.Text = "Accept"
        Me.AcceptCallButton.UseVisualStyleBackColor = True
        '
        'BusyButton
        '
        Me.BusyButton.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.BusyButton.Location = New System.Drawing.Point(101, 66)
        Me.BusyButton.Name = "BusyButton"
        Me.BusyButton.Size = New System.Drawing.Size(80, 23)
        Me.BusyButton.TabIndex = 1
        Me.BusyButton.Text = "Busy"
        Me.BusyButton.UseVisualStyleBackColor = True
        '
        'DeclineButton
        '
        Me.DeclineButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DeclineButton.Location = New System.Drawing.Point(190, 66)
        Me.DeclineButton.Name = "DeclineButton"
        Me.DeclineButton.Size = New System.Drawing.Size(80, 23)
        Me.DeclineButton.TabIndex = 2
        Me.DeclineButton.Text = "Decline"
        Me.DeclineButton.UseVisualStyleBackColor = True
        '
        'frmIncomingCall
        '
        Me.AcceptButton = Me.AcceptCallButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.DeclineButton
        Me.ClientSize = New System.Drawing.Size(282, 101)
        Me.Controls.Add(Me.DeclineButton)
        Me.Controls.Add(Me.BusyButton)
        Me.Controls.Add(Me.AcceptCallButton)
        Me.Controls.Add(Me.CallerLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIncomingCall"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Incoming Call"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CallerLabel As System.Windows.Forms.Label
    Friend WithEvents AcceptCallButton As System.Windows.Forms.Button
    Friend WithEvents BusyButton As System.Windows.Forms.Button
    Friend WithEvents DeclineButton As System.Windows.Forms.Button
End Class
