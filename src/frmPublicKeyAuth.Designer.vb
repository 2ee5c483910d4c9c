<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPublicKeyAuth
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPublicKeyAuth))
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.PromptLabel = New System.Windows.Forms.Label()
        Me.KeyTextBox = New System.Windows.Forms.TextBox()
        Me.LoadKeyButton = New System.Windows.Forms.Button()
        Me.SavePathCheckBox = New System.Windows.Forms.CheckBox()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.ButtonLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.ButtonLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLayoutPanel.ColumnCount = 2
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonLayoutPanel.Controls.Add(Me.CancelButton, 1, 0)
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(234, 255)
        Me.ButtonLayoutPanel.Name = "TableLayoutPanel1"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(146, 29)
        Me.ButtonLayoutPanel.TabIndex = 0
        '
        'OK_Button
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'Cancel_Button
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(76, 3)
        Me.CancelButton.Name = "Cancel_Button"
        Me.CancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "Cancel"
        '
        'Label1
        '
        Me.PromptLabel.Location = New System.Drawing.Point(15, 9)
        Me.PromptLabel.Name = "Label1"
        Me.PromptLabel.Size = New System.Drawing.Size(365, 48)
        Me.PromptLabel.TabIndex = 1
        Me.PromptLabel.Text = resources.GetString("Label1.Text")
        '
        'txtKey
        '
        Me.KeyTextBox.Location = New System.Drawing.Point(15, 81)
        Me.KeyTextBox.Multiline = True
        Me.KeyTextBox.Name = "txtKey"
        Me.KeyTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.KeyTextBox.Size = New System.Drawing.Size(365, 128)
        Me.KeyTextBox.TabIndex = 2
        '
        'btnLoad
        '
        Me.LoadKeyButton.Location = New System.Drawing.Point(290, 215)
        Me.LoadKeyButton.Name = "btnLoad"
        Me.LoadKeyButton.Size = New System.Drawing.Size(90, 23)
        Me.LoadKeyButton.TabIndex = 3
        Me.LoadKeyButton.Text = "Load From File"
        Me.LoadKeyButton.UseVisualStyleBackColor = True
        '
        'chkSavePath
        '
        Me.SavePathCheckBox.AutoSize = True
        Me.SavePathCheckBox.Location = New System.Drawing.Point(193, 219)
        Me.SavePathCheckBox.Name = "chkSavePath"
        Me.SavePathCheckBox.Size = New System.Drawing.Size(91, 17)
        Me.SavePathCheckBox.TabIndex = 4
        Me.SavePathCheckBox.Text = "Remember file"
        Me.SavePathCheckBox.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(15, 65)
        Me.HintLabel.Name = "Label2"
        Me.HintLabel.Size = New System.Drawing.Size(87, 13)
        Me.HintLabel.TabIndex = 5
        Me.HintLabel.Text = "Paste Public Key:"
        '
        'frmPublicKeyAuth
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(392, 296)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.SavePathCheckBox)
        Me.Controls.Add(Me.LoadKeyButton)
        Me.Controls.Add(Me.KeyTextBox)
        Me.Controls.Add(Me.PromptLabel)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPublicKeyAuth"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Public Key Authentication"
        Me.ButtonLayoutPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents KeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LoadKeyButton As System.Windows.Forms.Button
    Friend WithEvents SavePathCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HintLabel As System.Windows.Forms.Label

End Class
