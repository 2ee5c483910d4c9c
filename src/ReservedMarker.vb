''' <summary>
''' The stored licence values that LicenseValidator reads.
''' </summary>
Public NotInheritable Class ReservedMarker

    ' The licence mode.
    Public Function bk() As String
        Return My.Settings.LicenceMode
    End Function

    ' The edition key.
    Public Function bl() As String
        Return AppHost._settings.hd()
    End Function

    ' The edition key.
    Public Function bm() As String
        Return AppHost._settings.hd()
    End Function

    ' The dated key.
    Public Function bn() As String
        Return AppHost._settings.hc()
    End Function

End Class
