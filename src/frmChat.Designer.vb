<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChat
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChat))
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.MessageToSendBox = New System.Windows.Forms.TextBox()
        Me.SendMessageButton = New System.Windows.Forms.Button()
        Me.ConversationBox = New System.Windows.Forms.RichTextBox()
        Me.btnSendPage = New System.Windows.Forms.Button()
        Me.AckTimer = New System.Windows.Forms.Timer(Me.components)
        Me.cbMute = New System.Windows.Forms.CheckBox()
        Me.cbFlash = New System.Windows.Forms.CheckBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.MainContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ChangePasswordItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegenerateEncryptionItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewTransmittedDataItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewChatButton = New System.Windows.Forms.Button()
        Me.SetStatusButton = New System.Windows.Forms.Button()
        Me.SendFileButton = New System.Windows.Forms.Button()
        Me.VoiceButton = New System.Windows.Forms.Button()
        Me.ShareScreenButton = New System.Windows.Forms.Button()
        Me.VideoButton = New System.Windows.Forms.Button()
        Me.NoTypingCheckBox = New System.Windows.Forms.CheckBox()
        Me.MainContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'MessageToSendBox
        '
        Me.MessageToSendBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MessageToSendBox.Enabled = False
        Me.MessageToSendBox.Location = New System.Drawing.Point(12, 306)
        Me.MessageToSendBox.Name = "MessageToSendBox"
        Me.MessageToSendBox.Size = New System.Drawing.Size(374, 20)
        Me.MessageToSendBox.TabIndex = 0
        '
        'SendMessageButton
        '
        Me.SendMessageButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SendMessageButton.Enabled = False
        Me.SendMessageButton.Location = New System.Drawing.Point(392, 306)
        Me.SendMessageButton.Name = "SendMessageButton"
        Me.SendMessageButton.Size = New System.Drawing.Size(75, 20)
        Me.SendMessageButton.TabIndex = 1
        Me.SendMessageButton.Text = "Send"
        Me.SendMessageButton.UseVisualStyleBackColor = True
        '
        'ConversationBox
        '
        Me.ConversationBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConversationBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ConversationBox.Location = New System.Drawing.Point(12, 62)
        Me.ConversationBox.Name = "ConversationBox"
        Me.ConversationBox.ReadOnly = True
        Me.ConversationBox.Size = New System.Drawing.Size(536, 235)
        Me.ConversationBox.TabIndex = 2
        Me.ConversationBox.TabStop = False
        Me.ConversationBox.Text = ""
        '
        'btnSendPage
        '
        Me.btnSendPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSendPage.Enabled = False
        Me.btnSendPage.Location = New System.Drawing.Point(473, 306)
        Me.btnSendPage.Name = "btnSendPage"
        Me.btnSendPage.Size = New System.Drawing.Size(75, 20)
        Me.btnSendPage.TabIndex = 3
        Me.btnSendPage.Text = "Poke"
        Me.btnSendPage.UseVisualStyleBackColor = True
        '
        'AckTimer
        '
        Me.AckTimer.Interval = 60000
        '
        'cbMute
        '
        Me.cbMute.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbMute.AutoSize = True
        Me.cbMute.Location = New System.Drawing.Point(498, 13)
        Me.cbMute.Name = "cbMute"
        Me.cbMute.Size = New System.Drawing.Size(50, 17)
        Me.cbMute.TabIndex = 4
        Me.cbMute.Text = "Mute"
        Me.cbMute.UseVisualStyleBackColor = True
        '
        'cbFlash
        '
        Me.cbFlash.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbFlash.AutoSize = True
        Me.cbFlash.Checked = True
        Me.cbFlash.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbFlash.Location = New System.Drawing.Point(441, 13)
        Me.cbFlash.Name = "cbFlash"
        Me.cbFlash.Size = New System.Drawing.Size(51, 17)
        Me.cbFlash.TabIndex = 5
        Me.cbFlash.Text = "Flash"
        Me.cbFlash.UseVisualStyleBackColor = True
        '
        'StatusLabel
        '
        Me.StatusLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusLabel.AutoEllipsis = True
        Me.StatusLabel.Location = New System.Drawing.Point(300, 36)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(248, 20)
        Me.StatusLabel.TabIndex = 6
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MainContextMenu
        '
        Me.MainContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChangePasswordItem, Me.RegenerateEncryptionItem, Me.ViewTransmittedDataItem})
        Me.MainContextMenu.Name = "MainContextMenu"
        Me.MainContextMenu.Size = New System.Drawing.Size(223, 70)
        '
        'ChangePasswordItem
        '
        Me.ChangePasswordItem.Enabled = False
        Me.ChangePasswordItem.Name = "ChangePasswordItem"
        Me.ChangePasswordItem.Size = New System.Drawing.Size(222, 22)
        Me.ChangePasswordItem.Text = "Change My Server Password"
        '
        'RegenerateEncryptionItem
        '
        Me.RegenerateEncryptionItem.Enabled = False
        Me.RegenerateEncryptionItem.Name = "RegenerateEncryptionItem"
        Me.RegenerateEncryptionItem.Size = New System.Drawing.Size(222, 22)
        Me.RegenerateEncryptionItem.Text = "Regenerate Encryption Keys"
        '
        'ViewTransmittedDataItem
        '
        Me.ViewTransmittedDataItem.Name = "ViewTransmittedDataItem"
        Me.ViewTransmittedDataItem.Size = New System.Drawing.Size(222, 22)
        Me.ViewTransmittedDataItem.Text = "View Transmitted Data"
        '
        'NewChatButton
        '
        Me.NewChatButton.Location = New System.Drawing.Point(12, 10)
        Me.NewChatButton.Name = "NewChatButton"
        Me.NewChatButton.Size = New System.Drawing.Size(90, 20)
        Me.NewChatButton.TabIndex = 7
        Me.NewChatButton.Text = "New Chat"
        Me.NewChatButton.UseVisualStyleBackColor = True
        '
        'SetStatusButton
        '
        Me.SetStatusButton.Location = New System.Drawing.Point(12, 36)
        Me.SetStatusButton.Name = "SetStatusButton"
        Me.SetStatusButton.Size = New System.Drawing.Size(90, 20)
        Me.SetStatusButton.TabIndex = 8
        Me.SetStatusButton.Text = "Set Status"
        Me.SetStatusButton.UseVisualStyleBackColor = True
        '
        'SendFileButton
        '
        Me.SendFileButton.Location = New System.Drawing.Point(108, 10)
        Me.SendFileButton.Name = "SendFileButton"
        Me.SendFileButton.Size = New System.Drawing.Size(90, 20)
        Me.SendFileButton.TabIndex = 9
        Me.SendFileButton.Text = "Send File"
        Me.SendFileButton.UseVisualStyleBackColor = True
        '
        'VoiceButton
        '
        Me.VoiceButton.Location = New System.Drawing.Point(204, 10)
        Me.VoiceButton.Name = "VoiceButton"
        Me.VoiceButton.Size = New System.Drawing.Size(90, 20)
        Me.VoiceButton.TabIndex = 10
        Me.VoiceButton.Text = "StartVoice"
        Me.VoiceButton.UseVisualStyleBackColor = True
        '
        'ShareScreenButton
        '
        Me.ShareScreenButton.Location = New System.Drawing.Point(108, 36)
        Me.ShareScreenButton.Name = "ShareScreenButton"
        Me.ShareScreenButton.Size = New System.Drawing.Size(90, 20)
        Me.ShareScreenButton.TabIndex = 11
        Me.ShareScreenButton.Text = "StartScreenShare"
        Me.ShareScreenButton.UseVisualStyleBackColor = True
        '
        'VideoButton
        '
        Me.VideoButton.Location = New System.Drawing.Point(204, 36)
        Me.VideoButton.Name = "VideoButton"
        Me.VideoButton.Size = New System.Drawing.Size(90, 20)
        Me.VideoButton.TabIndex = 12
        Me.VideoButton.Text = "StartCamming"
        Me.VideoButton.UseVisualStyleBackColor = True
        '
        'NoTypingCheckBox
        '
        Me.NoTypingCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NoTypingCheckBox.AutoSize = True
        Me.NoTypingCheckBox.Location = New System.Drawing.Point(364, 13)
        Me.NoTypingCheckBox.Name = "NoTypingCheckBox"
        Me.NoTypingCheckBox.Size = New System.Drawing.Size(71, 17)
        Me.NoTypingCheckBox.TabIndex = 13
        Me.NoTypingCheckBox.Text = "No Typing"
        Me.NoTypingCheckBox.UseVisualStyleBackColor = True
        '
        'frmChat
        '
        Me.AcceptButton = Me.SendMessageButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 338)
        Me.ContextMenuStrip = Me.MainContextMenu
        Me.Controls.Add(Me.NoTypingCheckBox)
        Me.Controls.Add(Me.VideoButton)
        Me.Controls.Add(Me.ShareScreenButton)
        Me.Controls.Add(Me.VoiceButton)
        Me.Controls.Add(Me.SendFileButton)
        Me.Controls.Add(Me.SetStatusButton)
        Me.Controls.Add(Me.NewChatButton)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.cbFlash)
        Me.Controls.Add(Me.cbMute)
        Me.Controls.Add(Me.btnSendPage)
        Me.Controls.Add(Me.ConversationBox)
        Me.Controls.Add(Me.SendMessageButton)
        Me.Controls.Add(Me.MessageToSendBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmChat"
        Me.Text = "Chat"
        Me.MainContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents MessageToSendBox As System.Windows.Forms.TextBox
    Friend WithEvents SendMessageButton As System.Windows.Forms.Button
    Friend WithEvents ConversationBox As System.Windows.Forms.RichTextBox
    Friend WithEvents btnSendPage As System.Windows.Forms.Button
    Friend WithEvents AckTimer As System.Windows.Forms.Timer
    Friend WithEvents cbMute As System.Windows.Forms.CheckBox
    Friend WithEvents cbFlash As System.Windows.Forms.CheckBox
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents MainContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ChangePasswordItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewChatButton As System.Windows.Forms.Button
    Friend WithEvents SetStatusButton As System.Windows.Forms.Button
    Friend WithEvents SendFileButton As System.Windows.Forms.Button
    Friend WithEvents VoiceButton As System.Windows.Forms.Button
    Friend WithEvents ShareScreenButton As System.Windows.Forms.Button
    Friend WithEvents VideoButton As System.Windows.Forms.Button
    Friend WithEvents RegenerateEncryptionItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewTransmittedDataItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoTypingCheckBox As System.Windows.Forms.CheckBox
End Class
