''' <summary>
''' Keeps user accounts in a tab-separated text file under a data folder. The folder comes from the
''' settings when they give one; otherwise a folder under the roaming application data folder is
''' used and created if it is missing. Each public account method reads the whole file again. Every
''' change goes through ChangeUsers: it loads the list, lets a lambda edit it in place, and rewrites
''' the file only when that lambda returns True. A user lookup that misses, or an exception caught
''' in ChangeUsers or ValidateRSAPublicKey, leaves a message for GetLastError; nothing clears it, so
''' it holds the latest failure. Passwords are kept as ChatUtilities.ComputeSha1Hex output and
''' checked by hashing the given password again. Keys are kept as Base64 of their UTF-8 bytes.
''' </summary>
Public NotInheritable Class AppDataPaths

    Private _subFolder As String = String.Empty
    ''' <summary>
    ''' Field initializers run before the constructor body, so this default path already exists when
    ''' New decides whether to keep it.
    ''' </summary>
    Private _dataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & StringLookup.GetString(-930269531)

    Public Sub New()
        ' An empty setting keeps the default folder and creates it. A folder set in the settings
        ' replaces the default and is not created here.
        If AppHost._settings.GetDataFolder() = String.Empty Then
            If Not IO.Directory.Exists(_dataFolder) Then
                IO.Directory.CreateDirectory(_dataFolder)
            End If
        Else
            _dataFolder = AppHost._settings.GetDataFolder()
        End If
    End Sub

    Private _lastError As String = String.Empty

    Public ReadOnly Property DataFolder() As String
        Get
            Return _dataFolder
        End Get
    End Property

    Private ReadOnly Property UsersFile() As String
        Get
            Return IO.Path.Combine(_dataFolder, "users.txt")
        End Get
    End Property

    ''' <summary>
    ''' One line per account, fields separated by tabs: name, password hash, key flag, key (Base64,
    ''' as it may hold line breaks), email.
    ''' </summary>
    Private Function LoadUsers() As List(Of String())
        Dim users As New List(Of String())
        If IO.File.Exists(UsersFile) Then
            For Each line As String In IO.File.ReadAllLines(UsersFile)
                ' Blank lines are skipped. No field count is checked: each array has one more
                ' entry than its line has tabs.
                If line <> String.Empty Then users.Add(line.Split(ControlChars.Tab))
            Next
        End If
        Return users
    End Function

    Private Sub SaveUsers(ByVal users As List(Of String()))
        ' Rewrites the whole file from the list. Joining with tabs mirrors the Split in LoadUsers,
        ' so a save followed by a load gives back the same fields.
        IO.File.WriteAllLines(UsersFile, users.Select(Function(u) String.Join(vbTab, u)).ToArray())
    End Sub

    ''' <summary>
    ''' Loads the accounts, lets change alter them, and saves them when it returns True. An error is
    ''' kept for GetLastError and gives False.
    ''' </summary>
    Private Function ChangeUsers(ByVal change As Func(Of List(Of String()), Boolean)) As Boolean
        Try
            Dim users As List(Of String()) = LoadUsers()
            ' When change returns False, nothing is written; for example, a password change for an
            ' unknown name leaves the file as it was.
            If Not change(users) Then Return False
            SaveUsers(users)
            Return True
        Catch ex As Exception
            _lastError = ex.Message
            Return False
        End Try
    End Function

    Private Function FindUser(ByVal users As List(Of String()), ByVal user As String) As String()
        ' The first account whose name matches exactly, with case counting, is returned.
        Dim found As String() = users.Find(Function(u) u(0) = user)
        If found Is Nothing Then _lastError = "User " & user & " does not exist."
        Return found
    End Function

    Public Function GetUserList() As List(Of String)
        Return LoadUsers().Select(Function(u) u(0)).ToList()
    End Function

    Public Function GetLastError() As String
        Return _lastError
    End Function

    Public Function SaveCredentials(ByVal user As String, ByVal password As String, ByVal key As String, ByVal useKey As Boolean) As Boolean
        Return ChangeUsers(Function(users)
                               Dim account As String() = users.Find(Function(u) u(0) = user)
                               If account Is Nothing Then
                                   ' A new account starts with five empty fields. The steps below
                                   ' fill the hash, key flag and key; the email field stays empty.
                                   account = {user, String.Empty, String.Empty, String.Empty, String.Empty}
                                   users.Add(account)
                               End If
                               ' For a new account account(1) is still empty, so it always gets a
                               ' hash here, even when no password was given.
                               If password <> String.Empty OrElse account(1) = String.Empty Then account(1) = ChatUtilities.ComputeSha1Hex(password) ' left empty, an account keeps its password
                               account(2) = useKey.ToString()
                               ' Base64 keeps any tab or line break in the key from splitting a
                               ' field or a line of the file.
                               account(3) = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(key))
                               Return True
                           End Function)
    End Function

    Public Function GetCredentialsUseKey(ByVal user As String, ByVal unused As Boolean) As Boolean
        Dim account As String() = FindUser(LoadUsers(), user)
        ' account(2) holds Boolean.ToString output from SaveCredentials ("True" or "False"), which
        ' CBool reads back.
        Return account IsNot Nothing AndAlso CBool(account(2))
    End Function

    Public Function GetCredentialsKey(ByVal user As String, ByVal unused As Boolean) As String
        Dim account As String() = FindUser(LoadUsers(), user)
        If account Is Nothing Then Return String.Empty
        Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(account(3)))
    End Function

    Public Function DeleteCredentials(ByVal user As String) As Boolean
        ' If the name is unknown, FindUser returns Nothing, Remove returns False, the file is not
        ' rewritten, and _lastError names the user.
        Return ChangeUsers(Function(users) users.Remove(FindUser(users, user)))
    End Function

    Public Function VerifyCredentials(ByVal user As String, ByVal password As String) As Boolean
        Dim account As String() = FindUser(LoadUsers(), user)
        ' An unknown user gives False, and _lastError says which name was missing.
        Return account IsNot Nothing AndAlso account(1) = ChatUtilities.ComputeSha1Hex(password)
    End Function

    Public Function ChangeCredentialsPassword(ByVal user As String, ByVal newPassword As String, ByVal email As String) As Boolean
        Return ChangeUsers(Function(users)
                               Dim account As String() = FindUser(users, user)
                               If account Is Nothing Then Return False
                               account(1) = ChatUtilities.ComputeSha1Hex(newPassword)
                               account(4) = email
                               Return True
                           End Function)
    End Function

    Public Function ValidateRSAPublicKey(ByVal text As String) As Boolean
        Try
            Using rsa As New Security.Cryptography.RSACryptoServiceProvider
                ' Only parsing is tested: FromXmlString throws on text it cannot read as RSA key
                ' XML, and the provider is disposed either way.
                rsa.FromXmlString(text)
            End Using
            Return True
        Catch ex As Exception
            _lastError = ex.Message
            Return False
        End Try
    End Function

End Class
