' Represents a named chat group with a password, an owner, a public flag and a member collection,
' and passes chat text to every member connection. SendMessageToMembers encrypts the sender's nick
' and the message separately for each connection and sends the result on sockets that are
' connected. It then appends a timestamped line to the message log and raises MessageArrived. Join
' and disconnect events from the member collection become "[System]" messages that go through the
' same send path.
Imports System.Net.Sockets

Public Class Group
  Public Delegate Sub MessageArrivedHandler()

  Public Event MessageArrived As MessageArrivedHandler

  Private _MessageLog As String = String.Empty
  Private _name As String = String.Empty
  Private _password As String = String.Empty
  Private _owner As String = String.Empty
  Private _public As Boolean = False
  Private WithEvents objGroupMembers As New GroupMembers

  Public Property Name() As String
    Get
      Return _name
    End Get
    Set(ByVal value As String)
      _name = value
    End Set
  End Property

  Public Property Password() As String
    Get
      Return _password
    End Get
    Set(ByVal value As String)
      _password = value
    End Set
  End Property

  Public Property Owner() As String
    Get
      Return _owner
    End Get
    Set(ByVal value As String)
      _owner = value
    End Set
  End Property

  Public Property Members() As GroupMembers
    Get
      Return objGroupMembers
    End Get
    Set(ByVal value As GroupMembers)
      ' Because the field is declared WithEvents, assigning a new collection moves the join and
      ' disconnect handlers to that collection.
      objGroupMembers = value
    End Set
  End Property

  Public Property PublicGroup() As Boolean
    Get
      Return _public
    End Get
    Set(ByVal value As Boolean)
      _public = value
    End Set
  End Property

  Public ReadOnly Property MessageLog() As String
    Get
      Return _MessageLog
    End Get
  End Property

  Public Sub SendMessageToMembers(ByVal FromNick As String, ByVal Message As String)
    ' With no members nothing is sent, but the log is still updated and MessageArrived still
    ' fires.
    If objGroupMembers.MemberList.Count > 0 Then
      For i As Integer = 0 To objGroupMembers.MemberList.Count - 1
        Dim nickAndMessage As String = FromNick & ChatUtilities.FieldSeparator & Message
        ' Each connection encrypts the text itself, so every member gets its own ciphertext from
        ' its own ChatConnectionContext.
        Dim encryptedMessage As String = objGroupMembers.MemberConnections(i).EncryptMessage(nickAndMessage)
        Dim sock As TcpClient = objGroupMembers.MemberConnections(i)._client
        ' A missing or closed socket is skipped without error, and the message is still logged.
        If IsNothing(sock) = False Then
          If sock.Connected = True Then
            objGroupMembers.MemberConnections(i).SendData(MessageCodes.GROUPCHATMESSAGE, encryptedMessage)
          End If
        End If
      Next
    End If

    ' The first entry has no leading line break, and later entries are joined with CRLF, giving
    ' lines like "[time] nick: text".
    If _MessageLog <> String.Empty Then
      _MessageLog = _MessageLog & vbCrLf & "[" & DateTime.Now.ToShortTimeString & "]" & " " & FromNick & ": " & Message
    Else
      _MessageLog = "[" & DateTime.Now.ToShortTimeString & "]" & " " & FromNick & ": " & Message
    End If

    RaiseEvent MessageArrived()
  End Sub

  Private Sub objGroupMembers_MemberDisconnected(ByVal nickName As String) Handles objGroupMembers.MemberDisconnected
    'notify other members
    SendMessageToMembers("[System]", "[" & nickName & "]" & " has disconnected!")
  End Sub

  Private Sub objGroupMembers_MemberJoined(ByVal nickName As String) Handles objGroupMembers.MemberJoined
    'notify other members
    SendMessageToMembers("[System]", "[" & nickName & "]" & " has connected!")
  End Sub

End Class
