''' <summary>
''' Asks whether to accept an offered file, showing its name and formatted size and proposing the
''' Documents folder as the destination. The user may pick another folder with a folder dialog. Only
''' Accept sets strSaveDirectory and closes with OK; otherwise strSaveDirectory stays empty.
''' </summary>
Public Class frmIncomingFileTransfer

    ''' <summary>
    ''' The chosen folder, ending with the path separator; set when the user accepts.
    ''' </summary>
    Public strSaveDirectory As String = String.Empty

    Public Sub New(ByVal fileName As String, ByVal size As Long)
        ' This call is required by the designer.
        InitializeComponent()

        FileNameLabel.Text = "File: " & fileName
        FileSizeLabel.Text = "Size: " & ChatUtilities.FormatFileSize(size)
        SaveFolderTextBox.Text = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End Sub

    Private Sub BrowseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Using folderDialog As New FolderBrowserDialog
            folderDialog.Description = "Choose the folder to save the file in."
            ' The current text is preselected only if it names an existing folder; otherwise the
            ' dialog opens at its own default.
            If IO.Directory.Exists(SaveFolderTextBox.Text) Then folderDialog.SelectedPath = SaveFolderTextBox.Text
            If folderDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                SaveFolderTextBox.Text = folderDialog.SelectedPath
            End If
        End Using
    End Sub

    Private Sub AcceptFileButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcceptFileButton.Click
        Dim folder As String = SaveFolderTextBox.Text
        ' For example, on Windows "C:\Docs" becomes "C:\Docs\" while a path already ending in the
        ' separator is left unchanged, so callers can append a file name directly. The folder's
        ' existence is not checked.
        If Not folder.EndsWith(IO.Path.DirectorySeparatorChar) Then folder &= IO.Path.DirectorySeparatorChar
        strSaveDirectory = folder
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
