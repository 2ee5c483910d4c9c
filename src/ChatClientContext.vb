Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Holds one TCP connection to a chat server and runs it: a BackgroundWorker reads packets and
''' answers them, the group chat window is shown once a room is joined, and closing that window ends
''' the connection. The worker's end in turn closes the window.
''' </summary>
Public NotInheritable Class ChatClientContext
    Inherits ApplicationContext

    ' Server IP
    Private ipAddress As String = String.Empty

    ' Network
    Public _client As TcpClient = Nothing
    Private remoteEndpoint As SocketHelper.HostEndpoint
    ''' <summary>
    ''' Loop flag for the reader in DoWork. Every path that ends the session clears it: a failed
    ''' connect, a read error, a refused join, a cancelled dialog, a DISCONNECTED packet and
    ''' closeChat. The read-error Catch also checks it to decide whether to show a message.
    ''' </summary>
    Private keepAlive As Boolean = True
    ''' <summary>
    ''' Starts True and is cleared only by a DISCONNECTED packet. closeChat checks it before sending
    ''' its own DISCONNECTED. If the window closes before any connection exists, sendData fails
    ''' inside its Try and returns False.
    ''' </summary>
    Private isConnected As Boolean = True

    ''' <summary>
    ''' The form field above is created before the constructor body runs, so WinForms has a
    ''' synchronization context in place when RunWorkerAsync captures one. ProgressChanged and
    ''' RunWorkerCompleted are then raised on the UI thread, while DoWork runs on a pool thread.
    ''' </summary>
    Private WithEvents BackgroundWorker1 As New BackgroundWorker
    ''' <summary>
    ''' WithEvents lets closeChat and frmGChat_SendMessage handle this form's FormClosing and
    ''' SendMessage events.
    ''' </summary>
    Private WithEvents frmGChat As New frmGroupChat

    ' Encryption
    Private keypair As Keypair
    ''' <summary>
    ''' The server's RSA public key. It is set from GREETING or PUBLICKEYSET, and every outgoing RSA
    ''' encryption in this class uses it.
    ''' </summary>
    Private userPublickey As String = String.Empty
    ''' <summary>
    ''' Replaced by the key size in GREETING. GenerateSessionKey passes it as the second argument of
    ''' BuildSeedString.
    ''' </summary>
    Private encryptionBit As Integer = 2048

    ' Rijndael
    Private serverBuildNumber As Integer = 44
    ''' <summary>
    ''' These three defaults are replaced by the RIJNDAELSALT, RIJNDAELINITVECTOR and
    ''' RIJNDAELITERATIONS packets. Both decryptData and EncryptGroupMessage read the current
    ''' values.
    ''' </summary>
    Private rijndaelSalt As String = StringLookup.GetString(-930268462)
    Private rijndaelInitVector As String = StringLookup.GetString(-930268519)
    Private rijndaelIterations As Integer = 1000

    ' Data Storage
    Private currentEncryptionKey As String = String.Empty
    ''' <summary>
    ''' Only the server's LASTENCRYPTIONKEY packet sets this, and decryptData uses it for all
    ''' incoming group data. The key this client generates goes to currentEncryptionKey instead.
    ''' </summary>
    Private lastEncryptionKey As String = String.Empty

    ''' <summary>
    ''' Filled from the RSA-decrypted NICKNAMESET payload.
    ''' </summary>
    Public _nickname As String = String.Empty

    ' Room Authentication
    Private authMode As String = String.Empty

    ' Room
    Private groupList As New List(Of String)
    ''' <summary>
    ''' Set when the user confirms the join dialog, before the server answers, so the window title
    ''' at progress 8 shows the room that was requested.
    ''' </summary>
    Private currentRoom As String = String.Empty

    ''' <summary>
    ''' Returns at once: the worker starts connecting in the background, so a finished constructor
    ''' does not mean a connection exists.
    ''' </summary>
    Public Sub New(ByVal ipAddress As String)
        MyBase.New()

        Me.ipAddress = ipAddress
        ' The room window is the client's window from now, shown or not, so that the copy runs on while
        ' the room is chosen: under Mono a window joins Application.OpenForms only once shown.
        GetType(Application).GetMethod("AddForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)?.Invoke(Nothing, {frmGChat})

        ' ReportProgress throws InvalidOperationException unless this is True, and the reader
        ' relies on it for codes 0, 1 and 8.
        BackgroundWorker1.WorkerReportsProgress = True
        BackgroundWorker1.RunWorkerAsync()
    End Sub

#Region "Networking"
    ''' <summary>
    ''' Connects, then reads ASCII text into a carry-over buffer and splits it on MessageTerminator.
    ''' Each piece is "code, FieldSeparator, data", and a trailing partial packet waits for the next
    ''' read. With terminator T, a read of "C1 sep d1 T C2 sep" handles C1 and keeps "C2 sep" until
    ''' its T arrives. Each packet's code is matched by name to MessageCodes.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            ' If we're not already connected
            If IsNothing(_client) Then
                Try
                    ' Generate a new public / private keypair
                    keypair = Keypair.CreateNewKeys()
                    ' If Connect throws, _client stays non-Nothing but not Connected. The If below
                    ' is skipped, DoWork returns, and RunWorkerCompleted closes the window.
                    _client = New TcpClient()

                    ' Connect on the configured port
                    _client.Connect(ipAddress, AppHost._settings.PortNumber())
                Catch ex As Exception
                    keepAlive = False

                    ' Told before the reader ends: its end closes the room window, and under Mono a box that window owns vanishes with it
                    ChatUtilities.MsgBoxOn(frmGChat, StringLookup.GetString(-930283132) & ipAddress & StringLookup.GetString(-930283080), MsgBoxStyle.Exclamation)
                End Try

                ' If the client is connected
                If Not IsNothing(_client) AndAlso _client.Connected Then
                    BackgroundWorker1.ReportProgress(1)

                    ' Remote endpoint
                    remoteEndpoint = SocketHelper.GetRemoteEndpoint(_client)
                    isConnected = True

                    ' Incoming buffers
                    Dim iReceiveBuffer(1024) As Byte
                    ' Text received but not yet ended by a terminator. It persists across reads so
                    ' that packets split over several reads are put back together.
                    Dim iBufferOverflowMessage As String = String.Empty

                    ' Used to hold packet deconstruction information
                    Dim iLength As Integer
                    Dim iSpacerIndex As Integer

                    Dim iMessage As String
                    Dim iMessageCode As ChatUtilities.MessageCodes
                    Dim iCode As String
                    Dim iPacketArray() As String

                    Dim iFrom As String
                    Dim iData As String

                    ' Read from the stream until told to stop
                    While keepAlive
                        ' The receive buffer declared with upper bound 1024 has 1025 elements, so
                        ' each Read returns at most 1025 bytes.
                        Try
                            ' Read tells us how many bytes were read
                            iLength = _client.GetStream.Read(iReceiveBuffer, 0, iReceiveBuffer.Length)

                            ' Read blocks until data arrives and returns 0 only when the server
                            ' closes its side. The Else then throws, and the Catch below ends the
                            ' loop.
                            If iLength > 0 Then
                                ' Add bytes read to BufferOverflowMessage, convert to string then check buffer
                                iBufferOverflowMessage &= Encoding.ASCII.GetString(iReceiveBuffer, 0, iLength)
                                ' Gives -1 when no full packet is buffered yet, which skips the
                                ' inner loop and goes back to Read.
                                iSpacerIndex = iBufferOverflowMessage.IndexOf(ChatUtilities.MessageTerminator)

                                ' Begin processing packets, loop until spacer Is Not found (-1)
                                While (iSpacerIndex <> -1)
                                    ' Get a sub string from 0 -> the spacer
                                    iMessage = iBufferOverflowMessage.Substring(0, iSpacerIndex)

                                    ' Split the packet into the message code and the data
                                    iPacketArray = iMessage.Split(ChatUtilities.FieldSeparator)
                                    ' Field 0 is the code and field 1 the data. GREETING also
                                    ' reads fields 2 and 3.
                                    iCode = iPacketArray(0)
                                    iData = iPacketArray(1)

                                    ' Determine message type (shorter to read below)
                                    iMessageCode = CType([Enum].Parse(GetType(ChatUtilities.MessageCodes), iCode.ToUpper), ChatUtilities.MessageCodes)
                                    ' The code was upper-cased before Enum.Parse, so it matches
                                    ' case-insensitively. An unknown code makes Parse throw, and
                                    ' the inner Catch then ends the reader. A known code with no
                                    ' Case here is still passed to ProgressChanged below.
                                    Select Case iMessageCode
                                        ' Fields: 1 is the server's public key, 2 the key size, 3
                                        ' an optional build number. The reply carries this
                                        ' client's public key, the client version twice and the
                                        ' literal 2, joined by FieldSeparator.
                                        Case ChatUtilities.MessageCodes.GREETING
                                            Dim iPublicKey As String = iPacketArray(1)
                                            Dim iKeySize As Integer = CInt(iPacketArray(2))

                                            ' Store their public key
                                            Me.userPublickey = iPublicKey
                                            Me.encryptionBit = iKeySize

                                            ' Store the build number
                                            Try
                                                Dim iBuild As String = iPacketArray(3)
                                                Int32.TryParse(iBuild, Me.serverBuildNumber)
                                            Catch ex As Exception
                                                Me.serverBuildNumber = 44
                                            End Try

                                            Dim iGreeting As String = keypair.Publickey & ChatUtilities.FieldSeparator & _
                                                                    AppHost._settings.GetClientVersion() & ChatUtilities.FieldSeparator & _
                                                                    AppHost._settings.GetClientVersion() & ChatUtilities.FieldSeparator & _
                                                                    2

                                            ' Sent as plain text: the server does not yet have
                                            ' this client's key.
                                            Me.sendData(ChatUtilities.MessageCodes.GREETINGRESPONSE, iGreeting)


                                        ' The nickname arrives RSA-encrypted to this client's key.
                                        ' The reply, in this order, is the configured nickname
                                        ' encrypted to the server's key, the status if one is set,
                                        ' then a fresh session key.
                                        Case ChatUtilities.MessageCodes.NICKNAMESET
                                            Dim iDecryptedNickname As EncryptedPayload = RsaCrypto.DecryptData(Convert.FromBase64String(iData), keypair.PrivateKey)

                                            ' GetText decodes the bytes as UTF-16, so the server
                                            ' must encrypt UTF-16 text.
                                            Me._nickname = iDecryptedNickname.GetText()

                                            Dim iNicknameSet As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.NickName(), Me.userPublickey)
                                            Me.sendData(ChatUtilities.MessageCodes.NICKNAMESETRESPONSE, iNicknameSet.GetBase64())

                                            ' Set status (if appropriate)
                                            If AppHost._settings.MyStatus() <> String.Empty Then
                                                Dim iSetStatus As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.MyStatus(), Me.userPublickey)
                                                Me.sendData(ChatUtilities.MessageCodes.STATUSCHANGE, iSetStatus.GetBase64)
                                            End If

                                            ' Now we are connected, send a new session key
                                            GenerateSessionKey()

                                        ' Taken as sent, without decryption: later RSA replies go
                                        ' to this key.
                                        Case ChatUtilities.MessageCodes.PUBLICKEYSET
                                            Me.userPublickey = iData

                                        ' The only place lastEncryptionKey changes. Until this
                                        ' arrives, decryptData uses an empty key.
                                        Case ChatUtilities.MessageCodes.LASTENCRYPTIONKEY
                                            Dim iEncryptionKey As EncryptedPayload = RsaCrypto.DecryptData(Convert.FromBase64String(iData), keypair.PrivateKey)

                                            Me.lastEncryptionKey = iEncryptionKey.GetText()

                                        Case ChatUtilities.MessageCodes.RIJNDAELINITVECTOR
                                            Dim iIV As EncryptedPayload = RsaCrypto.DecryptData(Convert.FromBase64String(iData), keypair.PrivateKey)

                                            Me.rijndaelInitVector = iIV.GetText()

                                        Case ChatUtilities.MessageCodes.RIJNDAELSALT
                                            Dim iSalt As EncryptedPayload = RsaCrypto.DecryptData(Convert.FromBase64String(iData), keypair.PrivateKey)

                                            Me.rijndaelSalt = iSalt.GetText()

                                        Case ChatUtilities.MessageCodes.RIJNDAELITERATIONS
                                            Dim iIterations As EncryptedPayload = RsaCrypto.DecryptData(Convert.FromBase64String(iData), keypair.PrivateKey)

                                            ' Accepts "1000" or "1000;…": the part before the
                                            ' first ";" is tried first, then the whole text. If
                                            ' both fail, the second TryParse leaves 0.
                                            Dim iSplit As String() = iIterations.GetText().Split(";"c)

                                            If Not Int32.TryParse(iSplit(0), Me.rijndaelIterations) Then
                                                Int32.TryParse(iIterations.GetText(), Me.rijndaelIterations)
                                            End If


                                        ' Two known values select the auth mode and send
                                        ' AUTHRESPONSE. Any other value shows a failed-login
                                        ' message and sends DISCONNECTED, but the reader keeps
                                        ' going until the server closes.
                                        Case ChatUtilities.MessageCodes.AUTHREQUEST
                                            Select Case iData
                                                Case StringLookup.GetString(-930268576)

                                                    Me.authMode = StringLookup.GetString(-930268576)

                                                    ' Room password required
                                                    If AppHost._settings.UserPassword() = String.Empty Then
                                                        ChatUtilities.MsgBoxOn(frmGChat, "The server requires a password to connect, please update the CONFIG file and supply a password.", MsgBoxStyle.Exclamation)
                                                        ' Exit Select only leaves this inner Select. The
                                                        ' packet still goes to ReportProgress and the loop
                                                        ' keeps reading until keepAlive is cleared or the
                                                        ' socket ends.
                                                        Application.Exit()
                                                        Exit Select
                                                    End If

                                                    ' Encrypt password with publickey to generate AUTH
                                                    Dim iMyPassword As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.UserPassword(), Me.userPublickey)

                                                    ' send authencate response
                                                    Me.sendData(ChatUtilities.MessageCodes.AUTHRESPONSE, iMyPassword.GetBase64)


                                                Case StringLookup.GetString(-930268644)

                                                    Me.authMode = StringLookup.GetString(-930268644)

                                                    ' Room password required
                                                    If AppHost._settings.UserPassword() = String.Empty Then
                                                        ChatUtilities.MsgBoxOn(frmGChat, "The server requires a migrated keypair to connect with, please use the ADMIN console to generate and import a migrated keypair into the config file.", MsgBoxStyle.Exclamation)
                                                        Application.Exit()
                                                        Exit Select
                                                    End If

                                                    ' Nickname and password joined by FieldSeparator,
                                                    ' then RSA-encrypted as one text to the server's
                                                    ' key.
                                                    Dim _ChallengeChain As String = AppHost._settings.NickName() & ChatUtilities.FieldSeparator & AppHost._settings.UserPassword()

                                                    ' Encrypt password with publickey to generate AUTH
                                                    Dim iMyPassword As EncryptedPayload = RsaCrypto.EncryptText(_ChallengeChain, Me.userPublickey)

                                                    ' send authencate response
                                                    Me.sendData(ChatUtilities.MessageCodes.AUTHRESPONSE, iMyPassword.GetBase64)

                                                Case Else

                                                    ' Show login failed!
                                                    ChatUtilities.MsgBoxOn(frmGChat, "You supplied a incorrect login!", MsgBoxStyle.Critical)
                                                    sendData(ChatUtilities.MessageCodes.DISCONNECTED, StringLookup.GetString(-930272727))
                                            End Select

                                        ' One value requests the room list, whose response opens
                                        ' the join dialog. The other value only shows a message;
                                        ' nothing here clears keepAlive.
                                        Case ChatUtilities.MessageCodes.GROUPCHATREQUESTRESPONSE

                                            ' Test if we are online, requesting a group list is enough to check connectivity
                                            Select Case iData
                                                Case StringLookup.GetString(-930270117)

                                                    ' We are online! Request the group list, the response
                                                    ' will show the room join dialog

                                                    ' request group list
                                                    sendData(ChatUtilities.MessageCodes.GROUPLISTGETREQUEST, String.Empty)

                                                Case StringLookup.GetString(-930270135)

                                                    ' This should not really happen, but we should let the user know..
                                                    ChatUtilities.MsgBoxOn(frmGChat, "The server denied our permission to join rooms." & vbCrLf & vbCrLf & _
                                                           "This connection will be dropped.", MsgBoxStyle.Exclamation)
                                            End Select


                                        ' Decrypted with lastEncryptionKey, so this needs a
                                        ' LASTENCRYPTIONKEY packet first. Invoke is synchronous:
                                        ' the reader thread waits here until the modal join dialog
                                        ' closes, and no packets are read meanwhile.
                                        Case ChatUtilities.MessageCodes.GROUPLISTGETRESPONSE
                                            Dim _sData As String = decryptData(iData)

                                            Dim _RoomArray() As String = _sData.Split(ChatUtilities.FieldSeparator)

                                            Me.groupList.Clear()

                                            ' add public rooms to the list
                                            For Each room As String In _RoomArray
                                                ' Skips blank entries such as the empty last field
                                                ' after a trailing separator. Kept names are stored
                                                ' untrimmed.
                                                If room.Trim() <> String.Empty Then
                                                    Me.groupList.Add(room)
                                                End If
                                            Next

                                            ' Show the room join dialog box
                                            frmGChat.Invoke(New MethodInvoker(Sub() showJoinChatRoomDlg(String.Empty)))


                                        Case ChatUtilities.MessageCodes.GROUPJOINREQUESTRESPONSE
                                            Select Case iData
                                                ' Success raises progress 8, which sets the title
                                                ' and shows the window on the UI thread, then asks
                                                ' for the member list. Two other values reopen the
                                                ' join dialog with a server message. One more value
                                                ' ends the session with a message chosen by
                                                ' authMode.
                                                Case StringLookup.GetString(-930267716)

                                                    ' All joined up, wait in chat and wait for incoming packets / messages
                                                    BackgroundWorker1.ReportProgress(8)

                                                    ' Request names in group - all messages after this should be group related chat messages
                                                    sendData(ChatUtilities.MessageCodes.GROUPMEMBERLISTGETREQUEST, String.Empty)

                                                Case StringLookup.GetString(-930270164)
                                                    ' Re-show the join room dlg
                                                    frmGChat.Invoke(New MethodInvoker(Sub() showJoinChatRoomDlg(StringLookup.GetString(-930281969))))

                                                Case StringLookup.GetString(-930269706)
                                                    ' Re-show the join room dlg
                                                    frmGChat.Invoke(New MethodInvoker(Sub() showJoinChatRoomDlg(StringLookup.GetString(-930281488))))

                                                Case StringLookup.GetString(-930269734)
                                                    ' authMode only ever holds one of the two
                                                    ' AUTHREQUEST values or is empty, so exactly one of
                                                    ' these three cases runs.
                                                    Select Case Me.authMode
                                                        Case StringLookup.GetString(-930268576)
                                                            ChatUtilities.MsgBoxOn(frmGChat, StringLookup.GetString(-930281581), MsgBoxStyle.Exclamation)
                                                            ' Cleared before Disconnect so the outer loop stops
                                                            ' after the packets already buffered are handled.
                                                            ' Any read failure on the closed socket is then
                                                            ' caught without a message, because keepAlive is
                                                            ' False.
                                                            keepAlive = False
                                                            Disconnect()
                                                        Case StringLookup.GetString(-930268644)
                                                            ChatUtilities.MsgBoxOn(frmGChat, StringLookup.GetString(-930281610), MsgBoxStyle.Exclamation)
                                                            keepAlive = False
                                                            Disconnect()
                                                        Case String.Empty
                                                            ChatUtilities.MsgBoxOn(frmGChat, StringLookup.GetString(-930281581), MsgBoxStyle.Exclamation)
                                                            keepAlive = False
                                                            Disconnect()
                                                    End Select
                                                Case Else
                                                    ChatUtilities.MsgBoxOn(frmGChat, StringLookup.GetString(-930283306), MsgBoxStyle.Exclamation)
                                                    keepAlive = False
                                                    Disconnect()
                                            End Select


                                        ' Builds one line: a prefix, the first name, then a joiner
                                        ' before each further name, then a suffix. Blank names are
                                        ' skipped. For names a, "" and b this gives
                                        ' prefix+a+joiner+b+suffix; if every name is blank, a
                                        ' fixed message is shown instead.
                                        Case ChatUtilities.MessageCodes.GROUPMEMBERLISTGETREQUESTRESPONSE
                                            Dim sData As String = decryptData(iData)

                                            ' Get names in room
                                            Dim _NamesArray() As String = sData.Split(ChatUtilities.FieldSeparator)

                                            Dim inRoom As String = String.Empty
                                            For Each _Name As String In _NamesArray
                                                If _Name.Trim <> String.Empty Then
                                                    If inRoom = String.Empty Then
                                                        inRoom = StringLookup.GetString(-930283331) & _Name
                                                    Else
                                                        inRoom &= StringLookup.GetString(-930283429) & _Name
                                                    End If
                                                End If
                                            Next

                                            If inRoom <> String.Empty Then
                                                inRoom &= StringLookup.GetString(-930271177)

                                                ' Display group user list to incoming box
                                                frmGChat.DisplayMessage(System.Drawing.Color.Orange, inRoom)
                                            Else
                                                frmGChat.DisplayMessage(System.Drawing.Color.Orange, StringLookup.GetString(-930283444))
                                            End If


                                        ' Shows the reason if one is given. Clearing isConnected
                                        ' keeps closeChat from sending DISCONNECTED back when the
                                        ' window then closes.
                                        Case ChatUtilities.MessageCodes.DISCONNECTED
                                            ' Display reason
                                            If iData <> String.Empty Then
                                                ChatUtilities.MsgBoxOn(frmGChat, StringLookup.GetString(-930283490) & iData, MsgBoxStyle.Exclamation)
                                            Else
                                                ChatUtilities.MsgBoxOn(frmGChat, StringLookup.GetString(-930283475), MsgBoxStyle.Exclamation)
                                            End If

                                            Me.isConnected = False

                                            ' We are being disconnected: the reader stops, and the chat window closes (BackgroundWorker1_RunWorkerCompleted),
                                            ' shown or not
                                            keepAlive = False
                                            Disconnect()


                                        ' Field 0 is the sender and field 1 the text. Only field 1
                                        ' is shown, so anything after a further FieldSeparator is
                                        ' not displayed.
                                        Case ChatUtilities.MessageCodes.GROUPCHATMESSAGE
                                            Dim iGroupMessage As String = decryptData(iData)

                                            iFrom = iGroupMessage.Split(ChatUtilities.FieldSeparator)(0)
                                            Dim iText As String = iGroupMessage.Split(ChatUtilities.FieldSeparator)(1)

                                            Dim iChatLine As String = iFrom & StringLookup.GetString(-930270809) & iText

                                            ' Display group message to incoming message box
                                            frmGChat.DisplayMessage(System.Drawing.Color.Green, iChatLine)

                                    End Select

                                    ' Every parsed packet, handled above or not, is posted with
                                    ' its raw text to ProgressChanged, and the reader does not
                                    ' wait for it. There only PUBLICKEYAUTHCHALLENGE is acted on,
                                    ' on the UI thread, because it may open a dialog.
                                    BackgroundWorker1.ReportProgress(0, iMessage)

                                    'Remove processed packet from buffer
                                    iBufferOverflowMessage = iBufferOverflowMessage.Remove(0, iSpacerIndex + ChatUtilities.MessageTerminator.Length)
                                    ' Looks for the next terminator in what remains, so several
                                    ' packets from one read are all handled before the next Read.
                                    iSpacerIndex = iBufferOverflowMessage.IndexOf(ChatUtilities.MessageTerminator)
                                End While
                            Else
                                ' The server has closed the connection without a word
                                Throw New System.IO.EndOfStreamException()
                            End If
                        Catch ex As Exception
                            ' Told, unless the user closed the room (closeChat), before the reader ends and closes the room window
                            If keepAlive Then ChatUtilities.MsgBoxOn(frmGChat, StringLookup.GetString(-930283475), MsgBoxStyle.Exclamation)

                            ' Stop reading
                            keepAlive = False

                            ' Any exception in one packet's handling, such as a bad index, Base64
                            ' or decryption error, reaches this Catch and ends the reader, not
                            ' just that packet.
                            ChatUtilities.AppendLogEntry(StringLookup.GetString(-930268496), StringLookup.GetString(-930283024) & ex.Message)
                        End Try
                    End While
                End If
            End If
        Catch ex As Exception
            ' Stop reading
            keepAlive = False

            ' Catches exceptions raised outside the two inner Try blocks, for example from
            ' GetRemoteEndpoint or the inner Catch, and shows the same message as a failed
            ' connect.
            ChatUtilities.MsgBoxOn(frmGChat, StringLookup.GetString(-930283132) & ipAddress & StringLookup.GetString(-930283080), MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Progress 8 shows the chat window after a successful join, and
    ''' progress 0 carries the raw packet for handlers that need the UI.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal Sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Select Case e.ProgressPercentage
            Case 8
                ' The title combines a prefix, the requested room and the server address.
                frmGChat.Text = StringLookup.GetString(-930276815) & currentRoom & StringLookup.GetString(-930283119) & ipAddress

                frmGChat.Show()

            Case 0
                Dim iSplit As String() = CStr(e.UserState).Split(ChatUtilities.FieldSeparator)
                Dim iCode As String = iSplit(0)
                Dim iData As String = iSplit(1)

                Dim iMessageCode As ChatUtilities.MessageCodes = CType([Enum].Parse(GetType(ChatUtilities.MessageCodes), iCode.ToUpper), ChatUtilities.MessageCodes)

                ' Determine message type (shorter to read below)
                Select Case iMessageCode
                    ' The server sends data encrypted to the user's long-term public key. The
                    ' client decrypts it with the matching private key, re-encrypts the plain text
                    ' to the server's key and sends it back. If no key is given, it sends a
                    ' decline and disconnects.
                    Case ChatUtilities.MessageCodes.PUBLICKEYAUTHCHALLENGE

                        ' Convert the incoming message data from base64
                        Dim iBase64BufferEncrypted As Byte() = Convert.FromBase64String(iSplit(1))
                        Dim iBase64DecryptedString As String = String.Empty
                        Dim iCurrentPrivateKey As String = String.Empty
                        Dim iKeyAcquired As Boolean = False

                        ' Grab private key if stored in Config
                        If AppHost._settings.PrivateKeyFilePath() <> String.Empty AndAlso System.IO.File.Exists(AppHost._settings.PrivateKeyFilePath()) Then
                            ' A key file named in the config is tried first, without prompting. If
                            ' it fails to decrypt, the retry below falls back to asking the user.
                            iCurrentPrivateKey = My.Computer.FileSystem.ReadAllText(AppHost._settings.PrivateKeyFilePath())
                            iKeyAcquired = True
                        End If

' Retry point: each failed decryption shows a message and asks again. The loop ends only on
' success or when the dialog is cancelled.
look:
                        ' If we need the private key from the user
                        If Not iKeyAcquired Then
                            Dim iPKISelector As New frmPublicKeyAuth()
                            iPKISelector.StartPosition = FormStartPosition.CenterScreen

                            ' Any result other than OK counts as refusing the challenge.
                            If iPKISelector.ShowDialog() = DialogResult.OK Then
                                ' Get the private key
                                iCurrentPrivateKey = iPKISelector.KeyTextBox.Text
                                iKeyAcquired = True
                            Else
                                ' Decline access
                                Dim iDecline As EncryptedPayload = RsaCrypto.EncryptText(StringLookup.GetString(-930271225), Me.userPublickey)
                                sendData(ChatUtilities.MessageCodes.PUBLICKEYAUTHCHALLENGERESPONSE, iDecline.GetBase64)

                                ' Dont proceed, disconnect
                                keepAlive = False
                                Disconnect()
                            End If
                        End If

                        If iKeyAcquired Then
                            Try
                                ' Throws on a wrong or malformed key, which sends control to the
                                ' Catch and back to the prompt.
                                Dim iDecrypter As EncryptedPayload = RsaCrypto.DecryptData(iBase64BufferEncrypted, iCurrentPrivateKey)
                                iBase64DecryptedString = iDecrypter.GetText

                                Dim iEncrypter As EncryptedPayload = RsaCrypto.EncryptText(iBase64DecryptedString, Me.userPublickey)
                                sendData(ChatUtilities.MessageCodes.PUBLICKEYAUTHCHALLENGERESPONSE, iEncrypter.GetBase64)
                            Catch ex As Exception
                                MsgBox(StringLookup.GetString(-930272613), MsgBoxStyle.Exclamation)
                                iKeyAcquired = False
                                GoTo look
                            End Try
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' The reader has stopped: a refusal or the connection has ended, so the room window closes (shown
    ''' or not), and with it the copy if it was the last window.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal Sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Close raises FormClosing, so closeChat runs here too: it sends DISCONNECTED if the
        ' server has not already sent one, then closes the socket.
        frmGChat.Close()
        frmGChat.Dispose()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through frmGChat.Invoke while the reader waits. OK sends the room name
    ''' and password, RSA-encrypted to the server's key, as GROUPJOINREQUEST. Any other result sends
    ''' DISCONNECTED and stops the session.
    ''' </summary>
    Private Sub showJoinChatRoomDlg(ByVal sServerDisplayMessage As String)
        ' Create room join dialog box
        Dim iRoomJoinDlgBox As New frmRoomJoin()

        ' Show a custom message
        If sServerDisplayMessage <> String.Empty Then
            ' Makes the dialog taller by the message box's height plus 3 pixels, so the server
            ' message fits.
            iRoomJoinDlgBox.Height += (iRoomJoinDlgBox.tbServerDisplay.Height + 3)
            iRoomJoinDlgBox.tbServerDisplay.Text = sServerDisplayMessage
        End If

        ' add public rooms to the list
        iRoomJoinDlgBox.RoomComboBox.Items.AddRange(groupList.ToArray())
        iRoomJoinDlgBox.Text = StringLookup.GetString(-930283245) & ipAddress

        Dim iDlgBoxResult As DialogResult = iRoomJoinDlgBox.ShowDialog()

        Select Case iDlgBoxResult
            Case DialogResult.OK
                ' Set before the server answers. After a refusal, the dialog opens again and this
                ' is overwritten by the next choice.
                Me.currentRoom = iRoomJoinDlgBox.RoomComboBox.Text

                ' Room and password joined by FieldSeparator and encrypted as one text.
                Dim iJoinRoom As String = iRoomJoinDlgBox.RoomComboBox.Text & ChatUtilities.FieldSeparator & iRoomJoinDlgBox.PasswordTextBox.Text
                Dim iEncryptJoinRoomAndPassword As EncryptedPayload = RsaCrypto.EncryptText(iJoinRoom, Me.userPublickey)

                ' join room
                sendData(ChatUtilities.MessageCodes.GROUPJOINREQUEST, iEncryptJoinRoomAndPassword.GetBase64)

            Case Else
                ' disconnect
                sendData(ChatUtilities.MessageCodes.DISCONNECTED, String.Empty)

                ' Once the reader resumes after Invoke, it finishes the buffered packets and
                ' stops. Its next read on the closed socket is not attempted.
                keepAlive = False
                Disconnect()
        End Select
    End Sub

    ' Decrypts data received from the server
    Private Function decryptData(ByVal sResponseFromServer As String) As String
        ' Decrypt the incoming message
        Return AppHost._cipher.DecryptString(sResponseFromServer, Me.lastEncryptionKey, Me.rijndaelSalt, _
                                                                        256, _
                                                                        Me.rijndaelIterations, _
                                                                        Me.rijndaelInitVector, _
                                                                        StringLookup.GetString(-930270088))
    End Function

    ''' <summary>
    ''' The packet is the enum name of pCode, FieldSeparator, data, then MessageTerminator. The name
    ''' is what Enum.Parse matches on the receiving side. Encoding.ASCII turns any non-ASCII
    ''' character into "?". Returns True once the write has started and False if anything throws,
    ''' for example when _client is Nothing or closed. No caller checks the result.
    ''' </summary>
    Private Function sendData(ByVal pCode As ChatUtilities.MessageCodes, ByVal data As String) As Boolean
        Try

            Dim iPacket As Byte() = Encoding.ASCII.GetBytes(pCode.ToString & ChatUtilities.FieldSeparator & data & ChatUtilities.MessageTerminator)
            ' BeginWrite is asynchronous; the stream passed as state is what packetSendComplete
            ' ends the write on.
            _client.GetStream.BeginWrite(iPacket, 0, iPacket.Length, New AsyncCallback(AddressOf packetSendComplete), _client.GetStream)

            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Completes each asynchronous write. A write failure is swallowed here, so it only shows up
    ''' later as a read error or missing reply.
    ''' </summary>
    Private Sub packetSendComplete(ByVal iAR As IAsyncResult)
        Try
            DirectCast(iAR.AsyncState, NetworkStream).EndWrite(iAR)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Several paths call this, sometimes more than once in a row. Any exception from Close is
    ''' swallowed, and _client is not reset.
    ''' </summary>
    Public Sub Disconnect()
        Try
            If Not IsNothing(_client) Then _client.Close()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Builds a random key string of length encryptionBit, sends it RSA-encrypted to the server as
    ''' LASTENCRYPTIONKEY, then stores and returns it. It runs on the reader thread after
    ''' NICKNAMESET and on the UI thread from EncryptGroupMessage.
    ''' </summary>
    Public Function GenerateSessionKey() As String
        ' Create a random key
        Dim newKey As String = ChatUtilities.BuildSeedString(0, encryptionBit)

        ' Send the data
        Dim encKeyEncrypted As EncryptedPayload = RsaCrypto.EncryptText(newKey, Me.userPublickey)
        sendData(ChatUtilities.MessageCodes.LASTENCRYPTIONKEY, encKeyEncrypted.GetBase64)

        ' Blocks whichever thread called, the reader or the UI, for 150 ms after the send has
        ' started.
        Thread.Sleep(150)

        ' Store the new key , and return the newly generated key
        currentEncryptionKey = newKey

        Return newKey
    End Function

    ''' <summary>
    ''' Before every outgoing message this replaces the RSA keypair that later RSA packets from the
    ''' server must be decrypted with, and sends the new public key. It then sends a new session key
    ''' and encrypts the text with that key and the current Rijndael settings. The two pauses hold
    ''' the caller for at least 300 ms.
    ''' </summary>
    Public Function EncryptGroupMessage(ByVal sData As String) As String
        ' Create new keypair
        keypair = Keypair.CreateNewKeys()

        ' Send the public key to the server
        sendData(ChatUtilities.MessageCodes.PUBLICKEYSET, keypair.Publickey)

        ' Wait for the server to accept
        Thread.Sleep(150)

        ' Generate a new session key and send it to the server
        Dim newKey As String = GenerateSessionKey()

        ' Encrypt
        Return AppHost._cipher.Encrypt(sData, newKey, rijndaelSalt, 256, rijndaelIterations, rijndaelInitVector, StringLookup.GetString(-930270088))
    End Function
#End Region

#Region "Processing"

    ''' <summary>
    ''' Runs whether the user closes the window or RunWorkerCompleted does. Clearing keepAlive
    ''' before closing the socket makes the reader's failing Read end without a message.
    ''' </summary>
    Private Sub closeChat(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles frmGChat.FormClosing
        If isConnected Then
            sendData(ChatUtilities.MessageCodes.DISCONNECTED, StringLookup.GetString(-930283253))
        End If

        keepAlive = False
        Disconnect()
    End Sub

    ''' <summary>
    ''' The Send button stays disabled while the text is encrypted and sent, including the pauses in
    ''' EncryptGroupMessage. The input box is cleared afterwards whether or not sendData succeeded.
    ''' </summary>
    Private Sub frmGChat_SendMessage(ByVal sText As String) Handles frmGChat.SendMessage
        ' Encrypt and send the message
        frmGChat.SendButton.Enabled = False
        Dim iPacket As String = EncryptGroupMessage(sText)
        sendData(ChatUtilities.MessageCodes.GROUPCHATMESSAGESENDREQUEST, iPacket)
        frmGChat.MessageTextBox.Text = String.Empty
        frmGChat.SendButton.Enabled = True
    End Sub

#End Region

End Class
