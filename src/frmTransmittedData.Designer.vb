<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmTransmittedData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTransmittedData))
        Me.RtbConversation = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout
        '
        'RtbConversation
        '
        Me.RtbConversation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RtbConversation.Location = New System.Drawing.Point(0, 0)
        Me.RtbConversation.Name = "rtbConversation"
        Me.RtbConversation.ReadOnly = true
        Me.RtbConversation.Size = New System.Drawing.Size(383, 356)
        Me.RtbConversation.TabIndex = 3
        Me.RtbConversation.TabStop = false
        Me.RtbConversation.Text = String.Empty
        '
        'frmTransmittedData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(383, 356)
        Me.Controls.Add(Me.RtbConversation)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmTransmittedData"
        Me.Text = "Transmitted Data"
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents RtbConversation As System.Windows.Forms.RichTextBox
End Class
