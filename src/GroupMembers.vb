''' <summary>
''' Keeps members in two parallel lists, one of nicknames and one of connections, where the same
''' index in each belongs to one member. Every add and delete changes both lists together, which
''' keeps the indexes aligned. Nicknames are found by a linear scan that compares them in lower
''' case, so "Bob" and "bob" are the same member, and adding a name that already exists returns
''' False and changes nothing. MemberJoined fires before the new entry is stored, and
''' MemberDisconnected fires before the entry is removed. A handler therefore sees the group without
''' the member who is joining and still with the member who is leaving.
''' </summary>
Public Class GroupMembers
  Public Delegate Sub MemberDisconnectedHandler(ByVal nickName As String)
  Public Delegate Sub MemberJoinedHandler(ByVal nickName As String)

  Private objMemberNicks As New List(Of String)
  Private objMemberConnections As New List(Of ChatConnectionContext)

  Public Event MemberJoined As MemberJoinedHandler
  Public Event MemberDisconnected As MemberDisconnectedHandler

  Public Function AddMember(ByVal NickName As String, ByVal connection As ChatConnectionContext) As Boolean
    'returns false if member has already been added
    If MemberExists(NickName) = False Then
      RaiseEvent MemberJoined(NickName)
      objMemberNicks.Add(NickName)
      objMemberConnections.Add(connection)
      Return True
    End If
    Return False
  End Function

  Public Function DeleteMember(ByVal NickName As String) As Boolean
    'returns false if member is not found
    Dim index As Integer = GetMemberIndex(NickName)

    If index >= 0 Then
      RaiseEvent MemberDisconnected(NickName)
      objMemberNicks.RemoveAt(index)
      objMemberConnections.RemoveAt(index)

      Return True
    End If

    Return False
  End Function

  Public Function MemberExists(ByVal NickName As String) As Boolean
    Dim index As Integer = GetMemberIndex(NickName)
    If index >= 0 Then
      Return True
    Else : Return False
    End If
  End Function

  Public Function GetMemberIndex(ByVal NickName As String) As Integer
    Dim i As Integer
    For i = 0 To objMemberNicks.Count - 1
      If NickName.ToLower = objMemberNicks(i).ToLower Then
        Return i
      End If
    Next

    Return -1
  End Function

  Public ReadOnly Property MemberList() As List(Of String)
    Get
      Return objMemberNicks
    End Get
  End Property

  Public ReadOnly Property MemberConnections() As List(Of ChatConnectionContext)
    Get
      Return objMemberConnections
    End Get
  End Property

End Class
