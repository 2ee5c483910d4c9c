<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWebcamShare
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
    Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
    Me.pview = New System.Windows.Forms.PictureBox()
    Me.pbRemotePicture = New System.Windows.Forms.PictureBox()
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SplitContainer1.Panel1.SuspendLayout()
    Me.SplitContainer1.Panel2.SuspendLayout()
    Me.SplitContainer1.SuspendLayout()
    CType(Me.pview, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.pbRemotePicture, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'SplitContainer1
    '
    Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
    Me.SplitContainer1.Name = "SplitContainer1"
    '
    'SplitContainer1.Panel1
    '
    Me.SplitContainer1.Panel1.Controls.Add(Me.pview)
    '
    'SplitContainer1.Panel2
    '
    Me.SplitContainer1.Panel2.Controls.Add(Me.pbRemotePicture)
    Me.SplitContainer1.Size = New System.Drawing.Size(526, 371)
    Me.SplitContainer1.SplitterDistance = 175
    Me.SplitContainer1.TabIndex = 0
    '
    'pview
    '
    Me.pview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.pview.Image = LocalizedResources.WebcamPreview()
    Me.pview.Location = New System.Drawing.Point(12, 12)
    Me.pview.Name = "pview"
    Me.pview.Size = New System.Drawing.Size(153, 148)
    Me.pview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.pview.TabIndex = 11
    Me.pview.TabStop = False
    '
    'pbRemotePicture
    '
    Me.pbRemotePicture.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pbRemotePicture.Location = New System.Drawing.Point(0, 0)
    Me.pbRemotePicture.Name = "pbRemotePicture"
    Me.pbRemotePicture.Size = New System.Drawing.Size(347, 371)
    Me.pbRemotePicture.TabIndex = 0
    Me.pbRemotePicture.TabStop = False
    '
    'frmWebcamShare
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(526, 371)
    Me.Controls.Add(Me.SplitContainer1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmWebcamShare"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "frmWebcamShare"
    Me.SplitContainer1.Panel1.ResumeLayout(False)
    Me.SplitContainer1.Panel2.ResumeLayout(False)
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SplitContainer1.ResumeLayout(False)
    CType(Me.pview, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.pbRemotePicture, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
  Friend WithEvents pview As System.Windows.Forms.PictureBox
  Friend WithEvents pbRemotePicture As System.Windows.Forms.PictureBox
End Class
