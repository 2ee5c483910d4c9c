<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIncomingFileTransfer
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
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.FileNameLabel = New System.Windows.Forms.Label()
        Me.FileSizeLabel = New System.Windows.Forms.Label()
        Me.SaveFolderLabel = New System.Windows.Forms.Label()
        Me.SaveFolderTextBox = New System.Windows.Forms.TextBox()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.AcceptFileButton = New System.Windows.Forms.Button()
        Me.DeclineButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'InfoLabel
        '
        Me.InfoLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoLabel.Location = New System.Drawing.Point(12, 9)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(360, 20)
        Me.InfoLabel.TabIndex = 0
        Me.InfoLabel.Text = "Someone is sending you a File!"
        '
        'FileNameLabel
        '
        Me.FileNameLabel.AutoEllipsis = True
        Me.FileNameLabel.Location = New System.Drawing.Point(12, 34)
        Me.FileNameLabel.Name = "FileNameLabel"
        Me.FileNameLabel.Size = New System.Drawing.Size(360, 18)
        Me.FileNameLabel.TabIndex = 1
        Me.FileNameLabel.Text = "File:"
        '
        'FileSizeLabel
        '
        Me.FileSizeLabel.Location = New System.Drawing.Point(12, 54)
        Me.FileSizeLabel.Name = "FileSizeLabel"
        Me.FileSizeLabel.Size = New System.Drawing.Size(360, 18)
        Me.FileSizeLabel.TabIndex = 2
        Me.FileSizeLabel.Text = "Size:"
        '
        'SaveFolderLabel
        '
        Me.SaveFolderLabel.AutoSize = True
        Me.SaveFolderLabel.Location = New System.Drawing.Point(12, 82)
        Me.SaveFolderLabel.Name = "SaveFolderLabel"
        Me.SaveFolderLabel.Size = New System.Drawing.Size(67, 13)
        Me.SaveFolderLabel.TabIndex = 3
        Me.SaveFolderLabel.Text = "Save to folder:"
        '
        'SaveFolderTextBox
        '
        Me.SaveFolderTextBox.Location = New System.Drawing.Point(12, 100)
        Me.SaveFolderTextBox.Name = "SaveFolderTextBox"
        Me.SaveFolderTextBox.Size = New System.Drawing.Size(279, 20)
        Me.SaveFolderTextBox.TabIndex = 4
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(297, 98)
        Me.BrowseButton.Name = "BrowseButton"
        Me.BrowseButton.Size = New System.Drawing.Size(75, 23)
        Me.BrowseButton.TabIndex = 5
        Me.BrowseButton.Text = "Browse..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'AcceptFileButton
        '
        Me.AcceptFileButton.Location = New System.Drawing.Point(216, 136)
        Me.AcceptFileButton.Name = "AcceptFileButton"
        Me.AcceptFileButton.Size = New System.Drawing.Size(75, 23)
        Me.AcceptFileButton.TabIndex = 6
        Me.AcceptFileButton.Text = "Accept"
        Me.AcceptFileButton.UseVisualStyleBackColor = True
        '
        'DeclineButton
        '
        Me.DeclineButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DeclineButton.Location = New System.Drawing.Point(297, 136)
        Me.DeclineButton.Name = "DeclineButton"
        Me.DeclineButton.Size = New System.Drawing.Size(75, 23)
        Me.DeclineButton.TabIndex = 7
        Me.DeclineButton.Text = "Decline"
        Me.DeclineButton.UseVisualStyleBackColor = True
        '
        'frmIncomingFileTransfer
        '
        Me.AcceptButton = Me.AcceptFileButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.DeclineButton
        Me.ClientSize = New System.Drawing.Size(384, 171)
        Me.Controls.Add(Me.DeclineButton)
        Me.Controls.Add(Me.AcceptFileButton)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.SaveFolderTextBox)
        Me.Controls.Add(Me.SaveFolderLabel)
        Me.Controls.Add(Me.FileSizeLabel)
        Me.Controls.Add(Me.FileNameLabel)
        Me.Controls.Add(Me.InfoLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIncomingFileTransfer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Incoming File Transfer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents FileNameLabel As System.Windows.Forms.Label
    Friend WithEvents FileSizeLabel As System.Windows.Forms.Label
    Friend WithEvents SaveFolderLabel As System.Windows.Forms.Label
    Friend WithEvents SaveFolderTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents AcceptFileButton As System.Windows.Forms.Button
    Friend WithEvents DeclineButton As System.Windows.Forms.Button
End Class
