<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmServerOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmServerOptions))
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ConfirmAuthButton = New System.Windows.Forms.Button()
        Me.EndButton = New System.Windows.Forms.Button()
        Me.ChangePasswordButton = New System.Windows.Forms.Button()
        Me.ChangeStatusButton = New System.Windows.Forms.Button()
        Me.SetupButton = New System.Windows.Forms.Button()
        Me.TrayMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyIpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyPortMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.ForwardPortsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManageRoomsButton = New System.Windows.Forms.Button()
        Me.TrayMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'InfoLabel
        '
        Me.InfoLabel.Font = New System.Drawing.Font("Comic Sans MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.InfoLabel.Location = New System.Drawing.Point(15, 7)
        Me.InfoLabel.Name = "lblInfo"
        Me.InfoLabel.Size = New System.Drawing.Size(369, 94)
        Me.InfoLabel.TabIndex = 0
        Me.InfoLabel.Text = "Server running on IP: {0}  Port #: {1}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Client password " & _
    "protection: None"
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ConfirmAuthButton
        '
        Me.ConfirmAuthButton.Location = New System.Drawing.Point(15, 106)
        Me.ConfirmAuthButton.Name = "btnConfAuth"
        Me.ConfirmAuthButton.Size = New System.Drawing.Size(120, 50)
        Me.ConfirmAuthButton.TabIndex = 1
        Me.ConfirmAuthButton.Text = "Configure Client Authentication"
        Me.ConfirmAuthButton.UseVisualStyleBackColor = True
        '
        'EndButton
        '
        Me.EndButton.Location = New System.Drawing.Point(264, 162)
        Me.EndButton.Name = "btnEnd"
        Me.EndButton.Size = New System.Drawing.Size(120, 50)
        Me.EndButton.TabIndex = 2
        Me.EndButton.Text = "End Server and Exit..."
        Me.EndButton.UseVisualStyleBackColor = True
        '
        'ChangePasswordButton
        '
        Me.ChangePasswordButton.Location = New System.Drawing.Point(138, 106)
        Me.ChangePasswordButton.Name = "Button3"
        Me.ChangePasswordButton.Size = New System.Drawing.Size(120, 50)
        Me.ChangePasswordButton.TabIndex = 3
        Me.ChangePasswordButton.Text = "Change Server Password"
        Me.ChangePasswordButton.UseVisualStyleBackColor = True
        '
        'ChangeStatusButton
        '
        Me.ChangeStatusButton.Location = New System.Drawing.Point(138, 162)
        Me.ChangeStatusButton.Name = "btnChangeStatus"
        Me.ChangeStatusButton.Size = New System.Drawing.Size(120, 50)
        Me.ChangeStatusButton.TabIndex = 4
        Me.ChangeStatusButton.Text = "Change Server Status Information"
        Me.ChangeStatusButton.UseVisualStyleBackColor = True
        '
        'SetupButton
        '
        Me.SetupButton.Location = New System.Drawing.Point(15, 162)
        Me.SetupButton.Name = "Button1"
        Me.SetupButton.Size = New System.Drawing.Size(120, 50)
        Me.SetupButton.TabIndex = 5
        Me.SetupButton.Text = "Options..."
        Me.SetupButton.UseVisualStyleBackColor = True
        '
        'TrayMenu
        '
        Me.TrayMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyIpMenuItem, Me.CopyPortMenuItem, Me.Separator, Me.ForwardPortsMenuItem})
        Me.TrayMenu.Name = "cms1"
        Me.TrayMenu.Size = New System.Drawing.Size(230, 76)
        '
        'CopyIpMenuItem
        '
        Me.CopyIpMenuItem.Name = "CopyIPAddressToolStripMenuItem"
        Me.CopyIpMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.CopyIpMenuItem.Text = "Copy IP Address to Clipboard"
        '
        'CopyPortMenuItem
        '
        Me.CopyPortMenuItem.Name = "CopyPortNumberToolStripMenuItem"
        Me.CopyPortMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.CopyPortMenuItem.Text = "Copy Port Number to Clipboard"
        '
        'Separator
        '
        Me.Separator.Name = "ToolStripMenuItem1"
        Me.Separator.Size = New System.Drawing.Size(226, 6)
        '
        'ForwardPortsMenuItem
        '
        Me.ForwardPortsMenuItem.Name = "TryToForwardPortsViaUPnPToolStripMenuItem"
        Me.ForwardPortsMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.ForwardPortsMenuItem.Text = "Try to forward ports via UPnP..."
        '
        'ManageRoomsButton
        '
        Me.ManageRoomsButton.Location = New System.Drawing.Point(264, 106)
        Me.ManageRoomsButton.Name = "Button2"
        Me.ManageRoomsButton.Size = New System.Drawing.Size(120, 50)
        Me.ManageRoomsButton.TabIndex = 6
        Me.ManageRoomsButton.Text = "Manage chat rooms..."
        Me.ManageRoomsButton.UseVisualStyleBackColor = True
        '
        'frmServerOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 223)
        Me.ContextMenuStrip = Me.TrayMenu
        Me.Controls.Add(Me.ManageRoomsButton)
        Me.Controls.Add(Me.SetupButton)
        Me.Controls.Add(Me.ChangeStatusButton)
        Me.Controls.Add(Me.ChangePasswordButton)
        Me.Controls.Add(Me.EndButton)
        Me.Controls.Add(Me.ConfirmAuthButton)
        Me.Controls.Add(Me.InfoLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmServerOptions"
        Me.Text = "{0} Server Options  {1}"
        Me.TrayMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ConfirmAuthButton As System.Windows.Forms.Button
    Friend WithEvents EndButton As System.Windows.Forms.Button
    Friend WithEvents ChangePasswordButton As System.Windows.Forms.Button
    Friend WithEvents ChangeStatusButton As System.Windows.Forms.Button
    Friend WithEvents SetupButton As System.Windows.Forms.Button
    Friend WithEvents TrayMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyIpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyPortMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ForwardPortsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManageRoomsButton As System.Windows.Forms.Button
End Class
