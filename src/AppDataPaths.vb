Public NotInheritable Class AppDataPaths

    Private _subFolder As String = String.Empty
    Private _dataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & StringLookup.GetString(-930269531)

    Public Sub New()
        If AppHost._settings.GetDataFolder() = String.Empty Then
            If Not IO.Directory.Exists(_dataFolder) Then
                IO.Directory.CreateDirectory(_dataFolder)
            End If
        Else
            _dataFolder = AppHost._settings.GetDataFolder()
        End If
    End Sub

End Class
