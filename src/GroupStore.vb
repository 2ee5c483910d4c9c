''' <summary>
''' The host's chat rooms, one line per room in a file of the data folder, fields separated by tabs:
''' name, password, owner, public flag.
''' </summary>
Public NotInheritable Class GroupStore
    Private Shared _groups As List(Of Group)
    Private Shared _loadLock As New Object

    Private Shared ReadOnly Property StoreFile() As String
        Get
            Return IO.Path.Combine(AppHost._accounts.DataFolder, "rooms.txt")
        End Get
    End Property

    ''' <summary>
    ''' Loaded once; every call returns the same list and Group objects, which carry the live
    ''' members and message logs.
    ''' </summary>
    Public Shared Function GetGroups() As List(Of Group)
        SyncLock _loadLock
            If _groups Is Nothing Then
                _groups = New List(Of Group)
                If IO.File.Exists(StoreFile) Then
                    For Each line As String In IO.File.ReadAllLines(StoreFile)
                        If line <> String.Empty Then
                            Dim fields As String() = line.Split(ControlChars.Tab)
                            _groups.Add(New Group With {.Name = fields(0), .Password = fields(1), .Owner = fields(2), .PublicGroup = CBool(fields(3))})
                        End If
                    Next
                End If
            End If
        End SyncLock
        Return _groups
    End Function

    Private Shared Sub Save()
        IO.File.WriteAllLines(StoreFile, GetGroups().Select(Function(g) String.Join(vbTab, g.Name, g.Password, g.Owner, g.PublicGroup.ToString())).ToArray())
    End Sub

    Public Shared Sub NewChatRoom(ByVal name As String, ByVal password As String, ByVal owner As String, ByVal isPublic As Boolean)
        GetGroups().Add(New Group With {.Name = name, .Password = password, .Owner = owner, .PublicGroup = isPublic})
        Save()
    End Sub

    ''' <summary>
    ''' The caller has already changed the group in the list; this stores it.
    ''' </summary>
    Public Shared Sub ChangePassword(ByVal group As Group)
        Save()
    End Sub

    Public Shared Sub DeleteChatRoom(ByVal name As String)
        GetGroups().RemoveAll(Function(g) g.Name = name)
        Save()
    End Sub

End Class
