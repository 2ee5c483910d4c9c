''' <summary>
''' Exposes the program's stored preferences and keys as typed members, each reading from and
''' writing to the single My.Settings store with no copy of its own. Because no value is cached,
''' every AppSettings instance sees the same values. Each setter, and each one-argument hd or hc,
''' writes its value and then calls My.Settings.Save, so a change is stored as soon as it is made. A
''' few members are computed rather than stored: GetClientVersion returns a fixed number, and
''' IsUsingAdvancedSettings returns the UPnP flag.
''' </summary>
Public NotInheritable Class AppSettings

    Public Property NickName() As String
        Get
            Return My.Settings.NickName
        End Get
        Set(ByVal value As String)
            My.Settings.NickName = value
            ' Save runs on every assignment, so setting several properties in a row stores the
            ' settings several times.
            My.Settings.Save()
        End Set
    End Property

    Public Property PortNumber() As Integer
        Get
            Return My.Settings.PortNumber
        End Get
        Set(ByVal value As Integer)
            ' No range check is made here: any integer, including zero or a negative number, is
            ' stored as given.
            My.Settings.PortNumber = value
            My.Settings.Save()
        End Set
    End Property

    Public Property RSAKeySize() As Integer
        Get
            Return My.Settings.RSAKeySize
        End Get
        Set(ByVal value As Integer)
            My.Settings.RSAKeySize = value
            My.Settings.Save()
        End Set
    End Property

    Public Property RemoteHostname() As String
        Get
            Return My.Settings.RemoteHostname
        End Get
        Set(ByVal value As String)
            My.Settings.RemoteHostname = value
            My.Settings.Save()
        End Set
    End Property

    Public Property UserPassword() As String
        Get
            Return My.Settings.UserPassword
        End Get
        Set(ByVal value As String)
            ' The password goes into the settings exactly as passed; nothing here encodes or
            ' checks it.
            My.Settings.UserPassword = value
            My.Settings.Save()
        End Set
    End Property

    Public Property SelectedConnectionMode() As Integer
        Get
            Return My.Settings.SelectedConnectionMode
        End Get
        Set(ByVal value As Integer)
            My.Settings.SelectedConnectionMode = value
            My.Settings.Save()
        End Set
    End Property

    Public Property UPnP() As Boolean
        Get
            Return My.Settings.UPnP
        End Get
        Set(ByVal value As Boolean)
            My.Settings.UPnP = value
            My.Settings.Save()
        End Set
    End Property

    Public Property MyStatus() As String
        Get
            Return My.Settings.MyStatus
        End Get
        Set(ByVal value As String)
            My.Settings.MyStatus = value
            My.Settings.Save()
        End Set
    End Property

    Public Property AuthType() As String
        Get
            Return My.Settings.AuthType
        End Get
        Set(ByVal value As String)
            My.Settings.AuthType = value
            My.Settings.Save()
        End Set
    End Property

    Public Property ReplyPhrase() As String
        Get
            Return My.Settings.ReplyPhrase
        End Get
        Set(ByVal value As String)
            My.Settings.ReplyPhrase = value
            My.Settings.Save()
        End Set
    End Property

    Public Property WebCamIndex() As Integer
        Get
            Return My.Settings.WebCamIndex
        End Get
        Set(ByVal value As Integer)
            My.Settings.WebCamIndex = value
            My.Settings.Save()
        End Set
    End Property

    Public Property DoFlash() As Boolean
        Get
            Return My.Settings.DoFlash
        End Get
        Set(ByVal value As Boolean)
            My.Settings.DoFlash = value
            My.Settings.Save()
        End Set
    End Property

    Public Property MuteSounds() As Boolean
        Get
            Return My.Settings.MuteSounds
        End Get
        Set(ByVal value As Boolean)
            My.Settings.MuteSounds = value
            My.Settings.Save()
        End Set
    End Property

    Public Property NoTyping() As Boolean
        Get
            Return My.Settings.NoTyping
        End Get
        Set(ByVal value As Boolean)
            My.Settings.NoTyping = value
            My.Settings.Save()
        End Set
    End Property

    Public Property PrivateKeyFilePath() As String
        Get
            Return My.Settings.PrivateKeyFilePath
        End Get
        Set(ByVal value As String)
            My.Settings.PrivateKeyFilePath = value
            My.Settings.Save()
        End Set
    End Property

    ''' <summary>
    ''' No setter exists in this class, so the data folder cannot be changed through AppSettings.
    ''' </summary>
    Public Function GetDataFolder() As String
        Return My.Settings.DataFolder
    End Function

    Public Function IsUsingAdvancedSettings() As Boolean
        ' The answer follows the UPnP setting, so switching UPnP on or off changes what this
        ' returns.
        Return UPnP
    End Function

    Public Function GetClientVersion() As Integer
        ' The number is fixed in code and is not read from or written to the settings.
        Return 65
    End Function

    ''' <summary>
    ''' The stored edition key.
    ''' </summary>
    Public Function hd() As String
        Return My.Settings.LicenceKey
    End Function

    ''' <summary>
    ''' This overloads the getter of the same name: hd() reads LicenceKey, and hd(key) stores it and
    ''' saves.
    ''' </summary>
    Public Sub hd(ByVal key As String)
        My.Settings.LicenceKey = key
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' The stored dated key.
    ''' </summary>
    Public Function hc() As String
        Return My.Settings.LicencePeriodKey
    End Function

    ''' <summary>
    ''' Like hd, the one-argument form writes LicencePeriodKey and saves, and the no-argument form
    ''' reads it.
    ''' </summary>
    Public Sub hc(ByVal key As String)
        My.Settings.LicencePeriodKey = key
        My.Settings.Save()
    End Sub

End Class

''' <summary>
''' The values kept in AppSettings.AuthType for the two sign-in modes of the host.
''' </summary>
Public NotInheritable Class authtype
    ''' <summary>
    ''' These are the two strings meant for AppSettings.AuthType, but its setter does not check
    ''' them, so any string can be stored there.
    ''' </summary>
    Public Const Password As String = "AllowAnyAlias"
    Public Const Credentials As String = "ServerOnly"
End Class
