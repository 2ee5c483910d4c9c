<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAuthSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAuthSetup))
        Me.NoAuthRadio = New System.Windows.Forms.RadioButton()
        Me.PasswordOnlyRadio = New System.Windows.Forms.RadioButton()
        Me.CredentialsRadio = New System.Windows.Forms.RadioButton()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.PasswordBox = New System.Windows.Forms.TextBox()
        Me.PasswordPanel = New System.Windows.Forms.Panel()
        Me.CredentialsPanel = New System.Windows.Forms.Panel()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.ChangePasswordButton = New System.Windows.Forms.Button()
        Me.CreateButton = New System.Windows.Forms.Button()
        Me.UserListBox = New System.Windows.Forms.ListBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.PasswordPanel.SuspendLayout()
        Me.CredentialsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbNoAuth
        '
        Me.NoAuthRadio.AutoSize = True
        Me.NoAuthRadio.Checked = True
        Me.NoAuthRadio.Location = New System.Drawing.Point(12, 12)
        Me.NoAuthRadio.Name = "rbNoAuth"
        Me.NoAuthRadio.Size = New System.Drawing.Size(109, 17)
        Me.NoAuthRadio.TabIndex = 0
        Me.NoAuthRadio.TabStop = True
        Me.NoAuthRadio.Text = "No auth required"
        Me.NoAuthRadio.UseVisualStyleBackColor = True
        '
        'rbPasswordOnly
        '
        Me.PasswordOnlyRadio.AutoSize = True
        Me.PasswordOnlyRadio.Location = New System.Drawing.Point(12, 35)
        Me.PasswordOnlyRadio.Name = "rbPasswordOnly"
        Me.PasswordOnlyRadio.Size = New System.Drawing.Size(163, 17)
        Me.PasswordOnlyRadio.TabIndex = 1
        Me.PasswordOnlyRadio.Text = "Password protected access"
        Me.PasswordOnlyRadio.UseVisualStyleBackColor = True
        '
        'rbCredentials
        '
        Me.CredentialsRadio.AutoSize = True
        Me.CredentialsRadio.Location = New System.Drawing.Point(12, 111)
        Me.CredentialsRadio.Name = "rbCredentials"
        Me.CredentialsRadio.Size = New System.Drawing.Size(147, 17)
        Me.CredentialsRadio.TabIndex = 2
        Me.CredentialsRadio.Text = "Credential based access"
        Me.CredentialsRadio.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(4, 5)
        Me.PasswordLabel.Name = "Label4"
        Me.PasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.PasswordLabel.TabIndex = 12
        Me.PasswordLabel.Text = "Password"
        '
        'txtPassword
        '
        Me.PasswordBox.Location = New System.Drawing.Point(7, 24)
        Me.PasswordBox.MaxLength = 50
        Me.PasswordBox.Name = "txtPassword"
        Me.PasswordBox.Size = New System.Drawing.Size(331, 20)
        Me.PasswordBox.TabIndex = 11
        '
        'pnlPassword
        '
        Me.PasswordPanel.Controls.Add(Me.PasswordBox)
        Me.PasswordPanel.Controls.Add(Me.PasswordLabel)
        Me.PasswordPanel.Location = New System.Drawing.Point(5, 58)
        Me.PasswordPanel.Name = "pnlPassword"
        Me.PasswordPanel.Size = New System.Drawing.Size(341, 47)
        Me.PasswordPanel.TabIndex = 13
        '
        'pnlCredentials
        '
        Me.CredentialsPanel.Controls.Add(Me.HintLabel)
        Me.CredentialsPanel.Controls.Add(Me.DeleteButton)
        Me.CredentialsPanel.Controls.Add(Me.ChangePasswordButton)
        Me.CredentialsPanel.Controls.Add(Me.CreateButton)
        Me.CredentialsPanel.Location = New System.Drawing.Point(5, 134)
        Me.CredentialsPanel.Name = "pnlCredentials"
        Me.CredentialsPanel.Size = New System.Drawing.Size(341, 108)
        Me.CredentialsPanel.TabIndex = 14
        '
        'Label1
        '
        Me.HintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HintLabel.Location = New System.Drawing.Point(3, 88)
        Me.HintLabel.Name = "Label1"
        Me.HintLabel.Size = New System.Drawing.Size(327, 16)
        Me.HintLabel.TabIndex = 3
        Me.HintLabel.Text = "Credentials are saved to the Windows password manager"
        '
        'btnDelete
        '
        Me.DeleteButton.Location = New System.Drawing.Point(231, 61)
        Me.DeleteButton.Name = "btnDelete"
        Me.DeleteButton.Size = New System.Drawing.Size(107, 23)
        Me.DeleteButton.TabIndex = 2
        Me.DeleteButton.Text = "Delete selected"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'btnChangePassword
        '
        Me.ChangePasswordButton.Location = New System.Drawing.Point(231, 32)
        Me.ChangePasswordButton.Name = "btnChangePassword"
        Me.ChangePasswordButton.Size = New System.Drawing.Size(107, 23)
        Me.ChangePasswordButton.TabIndex = 1
        Me.ChangePasswordButton.Text = "Change selected"
        Me.ChangePasswordButton.UseVisualStyleBackColor = True
        '
        'btnCreate
        '
        Me.CreateButton.Location = New System.Drawing.Point(231, 3)
        Me.CreateButton.Name = "btnCreate"
        Me.CreateButton.Size = New System.Drawing.Size(107, 23)
        Me.CreateButton.TabIndex = 0
        Me.CreateButton.Text = "Create new user"
        Me.CreateButton.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.UserListBox.FormattingEnabled = True
        Me.UserListBox.Location = New System.Drawing.Point(8, 137)
        Me.UserListBox.Name = "ListBox1"
        Me.UserListBox.Size = New System.Drawing.Size(222, 82)
        Me.UserListBox.TabIndex = 3
        '
        'btnOK
        '
        Me.OkButton.Location = New System.Drawing.Point(179, 254)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 15
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(260, 254)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 16
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmAuthSetup
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(347, 286)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.UserListBox)
        Me.Controls.Add(Me.CredentialsPanel)
        Me.Controls.Add(Me.PasswordPanel)
        Me.Controls.Add(Me.CredentialsRadio)
        Me.Controls.Add(Me.PasswordOnlyRadio)
        Me.Controls.Add(Me.NoAuthRadio)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAuthSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Authentication setup"
        Me.PasswordPanel.ResumeLayout(False)
        Me.PasswordPanel.PerformLayout()
        Me.CredentialsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NoAuthRadio As System.Windows.Forms.RadioButton
    Friend WithEvents PasswordOnlyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CredentialsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordPanel As System.Windows.Forms.Panel
    Friend WithEvents CredentialsPanel As System.Windows.Forms.Panel
    Friend WithEvents DeleteButton As System.Windows.Forms.Button
    Friend WithEvents ChangePasswordButton As System.Windows.Forms.Button
    Friend WithEvents CreateButton As System.Windows.Forms.Button
    Friend WithEvents UserListBox As System.Windows.Forms.ListBox
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
