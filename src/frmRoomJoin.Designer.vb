<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRoomJoin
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
        Me.tbServerDisplay = New System.Windows.Forms.TextBox()
        Me.RoomLabel = New System.Windows.Forms.Label()
        Me.RoomComboBox = New System.Windows.Forms.ComboBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.PasswordTextBox = New System.Windows.Forms.TextBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tbServerDisplay
        '
        Me.tbServerDisplay.BackColor = System.Drawing.SystemColors.Info
        Me.tbServerDisplay.Location = New System.Drawing.Point(12, 12)
        Me.tbServerDisplay.Multiline = True
        Me.tbServerDisplay.Name = "tbServerDisplay"
        Me.tbServerDisplay.ReadOnly = True
        Me.tbServerDisplay.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbServerDisplay.Size = New System.Drawing.Size(278, 60)
        Me.tbServerDisplay.TabIndex = 6
        Me.tbServerDisplay.TabStop = False
        Me.tbServerDisplay.Visible = False
        '
        'RoomLabel
        '
        Me.RoomLabel.AutoSize = True
        Me.RoomLabel.Location = New System.Drawing.Point(12, 15)
        Me.RoomLabel.Name = "RoomLabel"
        Me.RoomLabel.Size = New System.Drawing.Size(60, 13)
        Me.RoomLabel.TabIndex = 4
        Me.RoomLabel.Text = "Chat room:"
        '
        'RoomComboBox
        '
        Me.RoomComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.RoomComboBox.FormattingEnabled = True
        Me.RoomComboBox.Location = New System.Drawing.Point(90, 12)
        Me.RoomComboBox.Name = "RoomComboBox"
        Me.RoomComboBox.Size = New System.Drawing.Size(200, 21)
        Me.RoomComboBox.TabIndex = 0
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(12, 42)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.PasswordLabel.TabIndex = 5
        Me.PasswordLabel.Text = "Password:"
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Location = New System.Drawing.Point(90, 39)
        Me.PasswordTextBox.Name = "PasswordTextBox"
        Me.PasswordTextBox.Size = New System.Drawing.Size(200, 20)
        Me.PasswordTextBox.TabIndex = 1
        Me.PasswordTextBox.UseSystemPasswordChar = True
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(134, 69)
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "Join"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(215, 69)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmRoomJoin
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(302, 104)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.PasswordTextBox)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.RoomComboBox)
        Me.Controls.Add(Me.RoomLabel)
        Me.Controls.Add(Me.tbServerDisplay)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRoomJoin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Join Chat Room"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbServerDisplay As System.Windows.Forms.TextBox
    Friend WithEvents RoomLabel As System.Windows.Forms.Label
    Friend WithEvents RoomComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
