<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegisterOffline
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
        Me.RegisterGroupBox = New System.Windows.Forms.GroupBox()
        Me.RegisterButton = New System.Windows.Forms.Button()
        Me.RegisterLabel = New System.Windows.Forms.Label()
        Me.CodeTextBox = New System.Windows.Forms.TextBox()
        Me.HwidGroupBox = New System.Windows.Forms.GroupBox()
        Me.HwidTextBox = New System.Windows.Forms.TextBox()
        Me.HwidLabel = New System.Windows.Forms.Label()
        Me.RegisterGroupBox.SuspendLayout()
        Me.HwidGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'gpbRegister
        '
        Me.RegisterGroupBox.Controls.Add(Me.RegisterButton)
        Me.RegisterGroupBox.Controls.Add(Me.RegisterLabel)
        Me.RegisterGroupBox.Controls.Add(Me.CodeTextBox)
        Me.RegisterGroupBox.Location = New System.Drawing.Point(12, 146)
        Me.RegisterGroupBox.Name = "gpbRegister"
        Me.RegisterGroupBox.Size = New System.Drawing.Size(408, 98)
        Me.RegisterGroupBox.TabIndex = 1
        Me.RegisterGroupBox.TabStop = False
        Me.RegisterGroupBox.Text = "Enter your licence info:"
        '
        'btnRegister
        '
        Me.RegisterButton.Location = New System.Drawing.Point(273, 65)
        Me.RegisterButton.Name = "btnRegister"
        Me.RegisterButton.Size = New System.Drawing.Size(129, 23)
        Me.RegisterButton.TabIndex = 4
        Me.RegisterButton.Text = "Expand Licence"
        Me.RegisterButton.UseVisualStyleBackColor = True
        '
        'lblRegister
        '
        Me.RegisterLabel.AutoSize = True
        Me.RegisterLabel.Location = New System.Drawing.Point(6, 23)
        Me.RegisterLabel.Name = "lblRegister"
        Me.RegisterLabel.Size = New System.Drawing.Size(163, 13)
        Me.RegisterLabel.TabIndex = 3
        Me.RegisterLabel.Text = "Please paste your licence code:"
        '
        'txtCode
        '
        Me.CodeTextBox.Location = New System.Drawing.Point(6, 39)
        Me.CodeTextBox.Name = "txtCode"
        Me.CodeTextBox.Size = New System.Drawing.Size(396, 20)
        Me.CodeTextBox.TabIndex = 2
        Me.CodeTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox2
        '
        Me.HwidGroupBox.Controls.Add(Me.HwidTextBox)
        Me.HwidGroupBox.Location = New System.Drawing.Point(12, 88)
        Me.HwidGroupBox.Name = "GroupBox2"
        Me.HwidGroupBox.Size = New System.Drawing.Size(408, 52)
        Me.HwidGroupBox.TabIndex = 2
        Me.HwidGroupBox.TabStop = False
        Me.HwidGroupBox.Text = "Your locked Hardware ID:"
        '
        'txtHWID
        '
        Me.HwidTextBox.Location = New System.Drawing.Point(6, 19)
        Me.HwidTextBox.Name = "txtHWID"
        Me.HwidTextBox.ReadOnly = True
        Me.HwidTextBox.Size = New System.Drawing.Size(396, 20)
        Me.HwidTextBox.TabIndex = 4
        Me.HwidTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.HwidLabel.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HwidLabel.Location = New System.Drawing.Point(12, 9)
        Me.HwidLabel.Name = "Label1"
        Me.HwidLabel.Size = New System.Drawing.Size(408, 65)
        Me.HwidLabel.TabIndex = 3
        Me.HwidLabel.Text = "This program has been locked to this specific computer. Please register the produ" & _
            "ct online or with our representative before expanding the licence."
        Me.HwidLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmRegisterOffline
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(433, 259)
        Me.Controls.Add(Me.HwidLabel)
        Me.Controls.Add(Me.HwidGroupBox)
        Me.Controls.Add(Me.RegisterGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRegisterOffline"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Register Offline"
        Me.RegisterGroupBox.ResumeLayout(False)
        Me.RegisterGroupBox.PerformLayout()
        Me.HwidGroupBox.ResumeLayout(False)
        Me.HwidGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RegisterGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents RegisterButton As System.Windows.Forms.Button
    Friend WithEvents RegisterLabel As System.Windows.Forms.Label
    Friend WithEvents CodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HwidGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents HwidTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HwidLabel As System.Windows.Forms.Label
End Class
