<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetup))
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.NickNameBox = New System.Windows.Forms.TextBox()
        Me.NickNameLabel = New System.Windows.Forms.Label()
        Me.PortNumberBox = New System.Windows.Forms.NumericUpDown()
        Me.PortLabel = New System.Windows.Forms.Label()
        Me.HostRadio = New System.Windows.Forms.RadioButton()
        Me.JoinRadio = New System.Windows.Forms.RadioButton()
        Me.KeySizeBox = New System.Windows.Forms.ComboBox()
        Me.KeySizeLabel = New System.Windows.Forms.Label()
        Me.PasswordBox = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.UserConfigPanel = New System.Windows.Forms.Panel()
        Me.AuthSetupButton = New System.Windows.Forms.Button()
        Me.JoinServerPanel = New System.Windows.Forms.Panel()
        Me.RemoteHostBox = New System.Windows.Forms.TextBox()
        Me.RemoteHostLabel = New System.Windows.Forms.Label()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.ConnectionModeBox = New System.Windows.Forms.ComboBox()
        Me.ConnectionModeLabel = New System.Windows.Forms.Label()
        Me.UpnpCheckBox = New System.Windows.Forms.CheckBox()
        Me.AdvancedButton = New System.Windows.Forms.Button()
        Me.LayoutPanel.SuspendLayout()
        CType(Me.PortNumberBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UserConfigPanel.SuspendLayout()
        Me.JoinServerPanel.SuspendLayout()
        Me.OptionsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'LayoutPanel
        '
        Me.LayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayoutPanel.ColumnCount = 2
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.LayoutPanel.Controls.Add(Me.CancelButton, 1, 0)
        Me.LayoutPanel.Location = New System.Drawing.Point(169, 277)
        Me.LayoutPanel.Name = "TableLayoutPanel1"
        Me.LayoutPanel.RowCount = 1
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutPanel.Size = New System.Drawing.Size(146, 29)
        Me.LayoutPanel.TabIndex = 5
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "Begin Chat"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(76, 3)
        Me.CancelButton.Name = "Cancel_Button"
        Me.CancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "Cancel"
        '
        'NickNameBox
        '
        Me.NickNameBox.Location = New System.Drawing.Point(6, 23)
        Me.NickNameBox.MaxLength = 50
        Me.NickNameBox.Name = "txtNickName"
        Me.NickNameBox.Size = New System.Drawing.Size(303, 20)
        Me.NickNameBox.TabIndex = 0
        '
        'NickNameLabel
        '
        Me.NickNameLabel.AutoSize = True
        Me.NickNameLabel.Location = New System.Drawing.Point(3, 5)
        Me.NickNameLabel.Name = "Label1"
        Me.NickNameLabel.Size = New System.Drawing.Size(107, 13)
        Me.NickNameLabel.TabIndex = 2
        Me.NickNameLabel.Text = "Your Display Name:"
        '
        'PortNumberBox
        '
        Me.PortNumberBox.Location = New System.Drawing.Point(7, 22)
        Me.PortNumberBox.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.PortNumberBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.PortNumberBox.Name = "nudPortNumber"
        Me.PortNumberBox.Size = New System.Drawing.Size(303, 20)
        Me.PortNumberBox.TabIndex = 0
        Me.PortNumberBox.Value = New Decimal(New Integer() {50000, 0, 0, 0})
        '
        'PortLabel
        '
        Me.PortLabel.AutoSize = True
        Me.PortLabel.Location = New System.Drawing.Point(4, 5)
        Me.PortLabel.Name = "Label2"
        Me.PortLabel.Size = New System.Drawing.Size(67, 13)
        Me.PortLabel.TabIndex = 4
        Me.PortLabel.Text = "Port Number"
        '
        'HostRadio
        '
        Me.HostRadio.AutoSize = True
        Me.HostRadio.Location = New System.Drawing.Point(172, 12)
        Me.HostRadio.Name = "rbHost"
        Me.HostRadio.Size = New System.Drawing.Size(71, 17)
        Me.HostRadio.TabIndex = 1
        Me.HostRadio.Text = "Host Chat"
        Me.HostRadio.UseVisualStyleBackColor = True
        '
        'JoinRadio
        '
        Me.JoinRadio.AutoSize = True
        Me.JoinRadio.Checked = True
        Me.JoinRadio.Location = New System.Drawing.Point(12, 12)
        Me.JoinRadio.Name = "rbJoin"
        Me.JoinRadio.Size = New System.Drawing.Size(68, 17)
        Me.JoinRadio.TabIndex = 0
        Me.JoinRadio.TabStop = True
        Me.JoinRadio.Text = "Join Chat"
        Me.JoinRadio.UseVisualStyleBackColor = True
        '
        'KeySizeBox
        '
        Me.KeySizeBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KeySizeBox.FormattingEnabled = True
        Me.KeySizeBox.Items.AddRange(New Object() {"1024", "2048", "4096"})
        Me.KeySizeBox.Location = New System.Drawing.Point(7, 67)
        Me.KeySizeBox.Name = "cmbRSAKeySize"
        Me.KeySizeBox.Size = New System.Drawing.Size(303, 21)
        Me.KeySizeBox.TabIndex = 1
        '
        'KeySizeLabel
        '
        Me.KeySizeLabel.AutoSize = True
        Me.KeySizeLabel.Location = New System.Drawing.Point(4, 50)
        Me.KeySizeLabel.Name = "Label3"
        Me.KeySizeLabel.Size = New System.Drawing.Size(283, 13)
        Me.KeySizeLabel.TabIndex = 8
        Me.KeySizeLabel.Text = "RSA Key Size (Higher = More Secure, Slower Key Exchange)"
        '
        'PasswordBox
        '
        Me.PasswordBox.Location = New System.Drawing.Point(6, 66)
        Me.PasswordBox.MaxLength = 50
        Me.PasswordBox.Name = "txtPassword"
        Me.PasswordBox.Size = New System.Drawing.Size(303, 20)
        Me.PasswordBox.TabIndex = 1
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(3, 49)
        Me.PasswordLabel.Name = "Label4"
        Me.PasswordLabel.Size = New System.Drawing.Size(111, 13)
        Me.PasswordLabel.TabIndex = 10
        Me.PasswordLabel.Text = "Room Password:"
        '
        'InfoLabel
        '
        Me.InfoLabel.Location = New System.Drawing.Point(9, 32)
        Me.InfoLabel.Name = "lblInfo"
        Me.InfoLabel.Size = New System.Drawing.Size(306, 82)
        Me.InfoLabel.TabIndex = 11
        Me.InfoLabel.Text = "Waiting for connection information to establish a connection with a remote host."
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UserConfigPanel
        '
        Me.UserConfigPanel.Controls.Add(Me.AuthSetupButton)
        Me.UserConfigPanel.Controls.Add(Me.NickNameLabel)
        Me.UserConfigPanel.Controls.Add(Me.NickNameBox)
        Me.UserConfigPanel.Controls.Add(Me.PasswordLabel)
        Me.UserConfigPanel.Controls.Add(Me.PasswordBox)
        Me.UserConfigPanel.Location = New System.Drawing.Point(4, 175)
        Me.UserConfigPanel.Name = "pnlUserConfig"
        Me.UserConfigPanel.Size = New System.Drawing.Size(316, 93)
        Me.UserConfigPanel.TabIndex = 3
        '
        'AuthSetupButton
        '
        Me.AuthSetupButton.Location = New System.Drawing.Point(6, 64)
        Me.AuthSetupButton.Name = "btnAuthSetup"
        Me.AuthSetupButton.Size = New System.Drawing.Size(303, 23)
        Me.AuthSetupButton.TabIndex = 11
        Me.AuthSetupButton.Text = "Advanced/Edit Configuration Info"
        Me.AuthSetupButton.UseVisualStyleBackColor = True
        Me.AuthSetupButton.Visible = False
        '
        'JoinServerPanel
        '
        Me.JoinServerPanel.Controls.Add(Me.RemoteHostBox)
        Me.JoinServerPanel.Controls.Add(Me.RemoteHostLabel)
        Me.JoinServerPanel.Location = New System.Drawing.Point(4, 117)
        Me.JoinServerPanel.Name = "pnlJoinServer"
        Me.JoinServerPanel.Size = New System.Drawing.Size(316, 52)
        Me.JoinServerPanel.TabIndex = 2
        '
        'RemoteHostBox
        '
        Me.RemoteHostBox.Location = New System.Drawing.Point(6, 23)
        Me.RemoteHostBox.MaxLength = 50
        Me.RemoteHostBox.Name = "txtRemoteHost"
        Me.RemoteHostBox.Size = New System.Drawing.Size(303, 20)
        Me.RemoteHostBox.TabIndex = 0
        '
        'RemoteHostLabel
        '
        Me.RemoteHostLabel.AutoSize = True
        Me.RemoteHostLabel.Location = New System.Drawing.Point(3, 7)
        Me.RemoteHostLabel.Name = "Label5"
        Me.RemoteHostLabel.Size = New System.Drawing.Size(144, 13)
        Me.RemoteHostLabel.TabIndex = 0
        Me.RemoteHostLabel.Text = "Hostname of Remote Host:"
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.ConnectionModeBox)
        Me.OptionsPanel.Controls.Add(Me.ConnectionModeLabel)
        Me.OptionsPanel.Controls.Add(Me.UpnpCheckBox)
        Me.OptionsPanel.Controls.Add(Me.KeySizeBox)
        Me.OptionsPanel.Controls.Add(Me.KeySizeLabel)
        Me.OptionsPanel.Controls.Add(Me.PortLabel)
        Me.OptionsPanel.Controls.Add(Me.PortNumberBox)
        Me.OptionsPanel.Location = New System.Drawing.Point(4, 274)
        Me.OptionsPanel.Name = "pnlOptions"
        Me.OptionsPanel.Size = New System.Drawing.Size(316, 163)
        Me.OptionsPanel.TabIndex = 4
        Me.OptionsPanel.Visible = False
        '
        'ConnectionModeBox
        '
        Me.ConnectionModeBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ConnectionModeBox.FormattingEnabled = True
        Me.ConnectionModeBox.Items.AddRange(New Object() {"Direct Connection", "UPnP Connection", "NAT Traversal"})
        Me.ConnectionModeBox.Location = New System.Drawing.Point(8, 110)
        Me.ConnectionModeBox.Name = "cmbConnectionMode"
        Me.ConnectionModeBox.Size = New System.Drawing.Size(303, 21)
        Me.ConnectionModeBox.TabIndex = 10
        '
        'ConnectionModeLabel
        '
        Me.ConnectionModeLabel.AutoSize = True
        Me.ConnectionModeLabel.Location = New System.Drawing.Point(5, 94)
        Me.ConnectionModeLabel.Name = "Label6"
        Me.ConnectionModeLabel.Size = New System.Drawing.Size(121, 13)
        Me.ConnectionModeLabel.TabIndex = 11
        Me.ConnectionModeLabel.Text = "Connection Method:"
        '
        'UpnpCheckBox
        '
        Me.UpnpCheckBox.AutoSize = True
        Me.UpnpCheckBox.Location = New System.Drawing.Point(8, 138)
        Me.UpnpCheckBox.Name = "chkUPnP"
        Me.UpnpCheckBox.Size = New System.Drawing.Size(244, 17)
        Me.UpnpCheckBox.TabIndex = 9
        Me.UpnpCheckBox.Text = "Open listening port with UPnP (Your router must support it)"
        Me.UpnpCheckBox.UseVisualStyleBackColor = True
        '
        'AdvancedButton
        '
        Me.AdvancedButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AdvancedButton.Location = New System.Drawing.Point(10, 280)
        Me.AdvancedButton.Name = "btnAdvanced"
        Me.AdvancedButton.Size = New System.Drawing.Size(75, 23)
        Me.AdvancedButton.TabIndex = 12
        Me.AdvancedButton.Text = "Advanced"
        Me.AdvancedButton.UseVisualStyleBackColor = True
        '
        'frmSetup
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(324, 314)
        Me.Controls.Add(Me.AdvancedButton)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.JoinServerPanel)
        Me.Controls.Add(Me.UserConfigPanel)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.JoinRadio)
        Me.Controls.Add(Me.HostRadio)
        Me.Controls.Add(Me.LayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup"
        Me.LayoutPanel.ResumeLayout(False)
        CType(Me.PortNumberBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UserConfigPanel.ResumeLayout(False)
        Me.UserConfigPanel.PerformLayout()
        Me.JoinServerPanel.ResumeLayout(False)
        Me.JoinServerPanel.PerformLayout()
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents NickNameBox As System.Windows.Forms.TextBox
    Friend WithEvents NickNameLabel As System.Windows.Forms.Label
    Friend WithEvents PortNumberBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents PortLabel As System.Windows.Forms.Label
    Friend WithEvents HostRadio As System.Windows.Forms.RadioButton
    Friend WithEvents JoinRadio As System.Windows.Forms.RadioButton
    Friend WithEvents KeySizeBox As System.Windows.Forms.ComboBox
    Friend WithEvents KeySizeLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents UserConfigPanel As System.Windows.Forms.Panel
    Friend WithEvents JoinServerPanel As System.Windows.Forms.Panel
    Friend WithEvents RemoteHostBox As System.Windows.Forms.TextBox
    Friend WithEvents RemoteHostLabel As System.Windows.Forms.Label
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents AuthSetupButton As System.Windows.Forms.Button
    Friend WithEvents AdvancedButton As System.Windows.Forms.Button
    Friend WithEvents UpnpCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ConnectionModeBox As System.Windows.Forms.ComboBox
    Friend WithEvents ConnectionModeLabel As System.Windows.Forms.Label

End Class
