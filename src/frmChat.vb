Imports System.Threading
Imports System.IO
Imports System.Net.Sockets
Imports MessageCodes = ChatUtilities.MessageCodes

''' <summary>
''' A chat window holding one TCP connection to one peer, used in both directions. It runs the
''' handshake: greeting, optional authentication, nickname exchange, and RSA-wrapped Rijndael key
''' material. It exchanges text, pokes, typing and status notices. It also carries file, audio,
''' screen and webcam streams. A BackgroundWorker reads frames, and helper threads send the heavier
''' data.
''' </summary>
Public Class frmChat

    ''' <summary>
    ''' Mirrors the Win32 FLASHWINFO layout passed to FlashWindowEx. The field order and types must
    ''' stay as they are, because the structure is marshalled field by field. CbSize must hold the
    ''' marshalled size, which FlashTaskBarItem fills in.
    ''' </summary>
    Public Structure FlashWindowInfo
        Public CbSize As Integer
        Public WindowHandle As IntPtr
        Public Flags As Integer
        Public Count As Integer
        Public Timeout As Integer
    End Structure

    ''' <summary>
    ''' Passed ByRef, so the structure is marshalled as a pointer, as the Win32 function expects.
    ''' The integer result is not read in this class.
    ''' </summary>
    Declare Function FlashWindowEx Lib "user32.dll" (ByRef pfwi As FlashWindowInfo) As Integer

    ''' <summary>
    ''' The flag values combine bitwise. FlashTaskBarItem uses FLASHW_ALL Or FLASHW_TIMERNOFG, which
    ''' is 3 Or 12 = 15: flash the caption and taskbar button until the window comes to the
    ''' foreground.
    ''' </summary>
    Public Const FLASHW_STOP As UInt32 = 0      'Stop flashing. The system restores the window to its original state.
    Public Const FLASHW_CAPTION As Int32 = 1 'Flash the window caption.
    Public Const FLASHW_TRAY As Int32 = 2 'Flash the taskbar. 
    Public Const FLASHW_ALL As Int32 = 3 'Flash both the window caption and taskbar button.
    Public Const FLASHW_TIMERNOFG As Int32 = 12 'Flash continuously until the window comes to the foreground.

    Public IS_CHAT_FORM As Integer = 10

    ''' <summary>
    ''' Host name or address that DoWork connects to on outgoing chats. It stays empty for incoming
    ''' ones. It is also shown in the connection-refused message box.
    ''' </summary>
    Private strConnectTo As String = String.Empty
    ''' <summary>
    ''' Nothing marks an outgoing chat until DoWork creates and connects the client. The incoming
    ''' constructor supplies one that is already connected. Every read and every SendToClient write
    ''' goes through its stream.
    ''' </summary>
    Private cTcp As TcpClient = Nothing
    ''' <summary>
    ''' TYPING messages step through these four indicators one at a time and wrap back to the first
    ''' after the last.
    ''' </summary>
    Private msAllPossibleTypingIndicators As String() = New String() {":/", ":|", ":)", ":("}
    ''' <summary>
    ''' Loop flag for the read loop in DoWork. It is cleared by DISCONNECTED, a zero-byte read, any
    ''' exception in the loop, or a failed connect. Nothing sets it back to True, so a window that
    ''' has stopped reading never reads again.
    ''' </summary>
    Private blnContinueChatThread As Boolean = True
    ''' <summary>
    ''' True once the read loop is about to start. FormClosing sends DISCONNECTED only while it is
    ''' True. A lost connection, a failed send and a failed authentication all clear it.
    ''' </summary>
    Private blnChatClientConnectionStarted As Boolean = False
    ''' <summary>
    ''' Set only by the TcpClient constructor. Shown skips disabling the controls when it is True.
    ''' In the NICKNAMESET handler it marks the side that must see authentication before it accepts
    ''' a nickname.
    ''' </summary>
    Private blnIncomingConnection As Boolean = False
    ''' <summary>
    ''' Gate for most user-level messages: TEXT, PAGE, TYPING, STATUSCHANGE, and the file, audio and
    ''' video requests. It is set by a GREETINGRESPONSE when no authentication is configured, by a
    ''' correct AUTHRESPONSE, or by an accepted NICKNAMESET.
    ''' </summary>
    Public blnConnectionFullyInitialized As Boolean = False

    ''' <summary>
    ''' Rijndael password this side encrypts with for media, file chunks and screen or webcam
    ''' frames. SendNewRandomEncryptionPassword stores it only after the peer has been sent it in
    ''' LASTENCRYPTIONKEY.
    ''' </summary>
    Private strMyEncryptionPassword As String = String.Empty
    ''' <summary>
    ''' Local RSA key pair; its private key decrypts every RSA payload the peer sends. DoWork
    ''' creates it for outgoing chats. GetEncryptedMessage and RegenerateKeys replace it, each time
    ''' announcing the new public key with PUBLICKEYSET.
    ''' </summary>
    Public MyKeyPair As Keypair
    ''' <summary>
    ''' Peer's RSA public key. It is set from GREETING or GREETINGRESPONSE and replaced by
    ''' PUBLICKEYSET. Every RsaCrypto.EncryptText call in this class encrypts to it.
    ''' </summary>
    Public OtherSidePublicKey As String = String.Empty
    ''' <summary>
    ''' Taken from field 2 of the peer's greeting. It is passed to ChatUtilities.BuildSeedString
    ''' when the salt and the random passwords are generated.
    ''' </summary>
    Public OtherSidePublicKeySize As Integer = 2048

    ''' <summary>
    ''' Password the peer last sent in LASTENCRYPTIONKEY, used to decrypt its TEXT messages and data
    ''' chunks. Each direction therefore has its own password: this one for incoming data,
    ''' strMyEncryptionPassword for outgoing.
    ''' </summary>
    Private strLastEncryptionPassword As String = String.Empty
    ''' <summary>
    ''' Salt, init vector and iteration count are single fields used for both encrypting and
    ''' decrypting. Whatever the peer sends in RIJNDAELSALT, RIJNDAELINITVECTOR or
    ''' RIJNDAELITERATIONS overwrites the values this side generated, and the last value received is
    ''' the one used in both directions.
    ''' </summary>
    Private strRijndaelSalt As String = "3jFp9aF1X"
    Private strRijndaelInitVector As String = "m0C$8kX^7l0$4R4x"
    ''' <summary>
    ''' Stays at its default unless SendRijndaelSetupInfo draws a new count for a peer of build 44
    ''' or later, or the peer sends RIJNDAELITERATIONS.
    ''' </summary>
    Private intRijndaelIterations As Integer = 1000

    ''' <summary>
    ''' Set only by a correct AUTHRESPONSE. An incoming side configured for Password or Credentials
    ''' ignores NICKNAMESET until it is True.
    ''' </summary>
    Private blnAuthenticated As Boolean = False
    Public OtherSideNickName As String = String.Empty
    ''' <summary>
    ''' Sent RSA-encrypted as this side's nickname. In Credentials authentication it is also the
    ''' account name sent with the password and in a password-change request.
    ''' </summary>
    Public strMyNickName As String = String.Empty
    ''' <summary>
    ''' Authentication method the peer asked this side for in AUTHREQUEST. ChangePasswordItem_Click
    ''' acts only when it is Credentials.
    ''' </summary>
    Private strMyAuthType As String = String.Empty
    ''' <summary>
    ''' Build number from field 3 of the peer's greeting. It decides whether RIJNDAELITERATIONS is
    ''' sent at all (44 and up) and whether a seed is appended to it (59 and up).
    ''' </summary>
    Public OtherSideBuildNumber As Integer = 44

    ''' <summary>
    ''' Receiving-file state. It is set when a TRANSFERFILEREQUEST is accepted and cleared by
    ''' DATAFILETRANSFERCOMPLETE. While blnReceivingFile is True, DoWork appends each decrypted
    ''' DATAFILETRANSFER chunk to strFilePathPlusName.
    ''' </summary>
    Private blnReceivingFile As Boolean = False
    Private strFileNameBeingReceived As String = String.Empty
    Private strFileSaveDirectory As String = String.Empty
    Private intFileSizeInBytes As Long = 0
    ''' <summary>
    ''' Shared by both directions. It is the destination of an accepted incoming file, and also the
    ''' source path SendFileXThread sets and SendFile reads for an outgoing one.
    ''' </summary>
    Private strFilePathPlusName As String = String.Empty

    Private msFileNameBeingSent As String = String.Empty

    Private blnSendingFile As Boolean = False
    ''' <summary>
    ''' True on both ends of an accepted audio call. DoWork decrypts and plays incoming
    ''' AUDIOTRANSFER chunks only while it is set, and key regeneration is held back while it is
    ''' set.
    ''' </summary>
    Private blnSendingAudio As Boolean = False
    ''' <summary>
    ''' Running total of decrypted audio bytes received. It is added to on the reading thread and
    ''' shown by the AUDIOTRANSFER case in ProgressChanged.
    ''' </summary>
    Private intTotalAudioBytesTransferred As Long = 0

    ''' <summary>
    ''' Captured once the connection is up and used only to name the peer in log entries. The timer
    ''' ticks read it, so they rely on DoWork having reached that point.
    ''' </summary>
    Private ChatRemoteEndpoint As SocketHelper.HostEndpoint

    ''' <summary>
    ''' Started with a 20 s interval when this side sends AUTHREQUEST, and stopped by a correct
    ''' AUTHRESPONSE. If it ticks first, the window logs the timeout and closes.
    ''' </summary>
    Private WithEvents AuthTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Stopped by GREETINGRESPONSE. If it ticks first, the window logs that the greeting went
    ''' unanswered and closes.
    ''' </summary>
    Private WithEvents GreetingTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Audio recorder and player. Its AudioDataAvailable event drives SendAudio. A fresh instance
    ''' replaces it after each call ends, and because the field is WithEvents, the handler moves to
    ''' the new object.
    ''' </summary>
    Private WithEvents snd As New AudioPlayer
    ''' <summary>
    ''' Raw traffic viewer. While blnFormTDLoaded is True, both SendToClient and DoWork log each
    ''' frame to it.
    ''' </summary>
    Private WithEvents frmTD As New frmTransmittedData

    Private blnFormTDLoaded As Boolean = False
    ''' <summary>
    ''' True while a screen share runs in either direction. It gates decoding of SCREENSHAREDATA and
    ''' the SCREENSHAREDATANEXT replies that keep frames flowing. It also holds back key
    ''' regeneration.
    ''' </summary>
    Private frmSrcLoaded As Boolean = False

    Private WithEvents frmScr As New frmPicture
    ''' <summary>
    ''' True while a webcam window is open. It gates VIDEODATA decoding and the VIDEODATANEXT frame
    ''' loop, and holds back key regeneration.
    ''' </summary>
    Private blnFormWbcLoaded As Boolean = False
    Private WithEvents frmWbc As New frmWebcamShare

    Private Shared colConnectToPublicKeys As New Dictionary(Of String, KeyMaterial)

    ''' <summary>
    ''' Designer-only constructor. It leaves strConnectTo empty and cTcp Nothing, so DoWork treats
    ''' the window as an outgoing chat.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Setting up New Chat
    ''' </summary>
    ''' <param name="ConnectTo">IPAddress to Connect To.</param>
    ''' <param name="MyNickName">Nick Name I would like to use for this Chat.</param>
    ''' <remarks>Used to Initiate a New Chat with an IP Address</remarks>
    Public Sub New(ByVal ConnectTo As String, ByVal MyNickName As String)
        InitializeComponent()
        ' Outgoing chat: only the target and nickname are stored here. The connect happens in
        ' DoWork after Shown, and the title changes to the peer's nickname once NICKNAMESET or
        ' NICKNAMESETRESPONSE arrives.
        strConnectTo = ConnectTo
        strMyNickName = MyNickName
        Me.Text = "Chat with: " & ConnectTo & "..."
    End Sub

    ''' <summary>
    ''' Incoming chat: takes a client that is already connected. The controls are enabled at once,
    ''' because Shown skips disabling them for incoming connections.
    ''' </summary>
    Public Sub New(ByVal ChatClient As TcpClient, ByVal MyNickName As String)
        InitializeComponent()
        strMyNickName = MyNickName
        cTcp = ChatClient
        blnIncomingConnection = True
        SetChatState(True)
    End Sub

    ''' <summary>
    ''' Sets the keep-alive interval and disables an outgoing chat until its key exchange finishes,
    ''' then starts the reader. The controls come back on through SetChatState(True) in the
    ''' NICKNAMESETRESPONSE or RIJNDAELSALT handlers.
    ''' </summary>
    Private Sub frmChat_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' 60 seconds, i.e. 60000 ms between ACK frames. The timer itself is switched on and off by
        ' SetChatState.
        AckTimer.Interval = CInt(TimeSpan.FromSeconds(60).TotalMilliseconds)

        ' The incoming branch is empty on purpose: its constructor has already enabled the
        ' controls.
        If blnIncomingConnection Then
        Else
            'Didn't Get a Connection.
            SetChatState(False)
        End If

        ' Started from the UI thread, so the worker's ProgressChanged events come back on the UI
        ' thread. Every message that touches controls depends on that.
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Enables or disables every interactive control together with AckTimer, so keep-alive frames
    ''' go out only while chatting is possible.
    ''' </summary>
    Public Sub SetChatState(ByVal state As Boolean)
        ' A call from another thread is handed to ChatUtilities.RunOnOwnThread and this call
        ' returns; the real work happens in the re-entrant call.
        If InvokeRequired Then ChatUtilities.RunOnOwnThread(Me, Sub() SetChatState(state)) : Exit Sub
        cbMute.Enabled = state
        cbFlash.Enabled = state
        AckTimer.Enabled = state
        btnSendPage.Enabled = state
        SendMessageButton.Enabled = state
        MessageToSendBox.Enabled = state
        NewChatButton.Enabled = state
        SetStatusButton.Enabled = state
        SendFileButton.Enabled = state
        VoiceButton.Enabled = state
        ShareScreenButton.Enabled = state
        VideoButton.Enabled = state
        RegenerateEncryptionItem.Enabled = state
        NoTypingCheckBox.Enabled = state
    End Sub

    ''' <summary>
    ''' Connects an outgoing chat or primes an incoming one, then runs the read loop. Frames are
    ''' ASCII text: the code name, FieldSeparator, payload and MessageTerminator. Bulky binary
    ''' messages are decrypted here so the UI thread is not blocked. Every frame is then passed
    ''' whole to ProgressChanged.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' An empty client means an outgoing chat: a key pair must exist before the greeting
        ' exchange needs its public key.
        If IsNothing(cTcp) = True Then
            Try
                'Not an Incoming Connection, Must be an Outgoing One.
                MyKeyPair = Keypair.CreateNewKeys()
                cTcp = New TcpClient
                ' Blocking connect on the configured port. Any failure stops the loop and reports
                ' -2, which shows a message box and closes the window.
                Call cTcp.Connect(strConnectTo, AppHost._settings.PortNumber)
            Catch ex As Exception
                blnContinueChatThread = False
                BackgroundWorker1.ReportProgress(-2)
            End Try
        Else
            ' An existing client means the window was built around an accepted connection. A fresh
            ' encryption password and Rijndael setup are pushed, in that order, before the read
            ' loop starts.
            Call DisplayMessage(Color.Red, OtherSideNickName & " has Reconnected.")
            Call SendNewRandomEncryptionPassword(True)
            Call SendRijndaelSetupInfo(True)
            Call SetChatState(True)
        End If

        'If the attempt to connect has failed then hault any further processing of this thread.
        If IsNothing(cTcp) Then
            ' A failed outgoing connect has already reported -2, so the worker just ends.
            Return 'Hault this thread.
        ElseIf cTcp.Connected = False Then
            Return
        End If

        'When successfull connected and updated display with this update
        BackgroundWorker1.ReportProgress(1)

        ' Read once here for the log lines written by the timers and the authentication checks.
        ChatRemoteEndpoint = SocketHelper.GetRemoteEndpoint(cTcp)

        ' From here on, closing the window sends DISCONNECTED to the peer.
        blnChatClientConnectionStarted = True

        ' A VB array bound is the last index, so this buffer holds 1025 bytes per read.
        Dim ChatClientInputBuffer(1024) As Byte 'Buffer will be used to read in the networkStream into.
        Dim iBytesFromNetworkStream As Integer = 0
        Dim iTerminatingCharacterLocation As Integer 'Where the last deliminiting character was found.
        ' Read results pile up here because one read can hold part of a frame, or several frames.
        ' Text after the last terminator waits here for the next read.
        Dim msChatClientInputBuffer As String = String.Empty 'This will hold the entire message, not just what is in the buffer now.
        Dim msFirstSplitMessage As String
        Dim splitString() As String
        Dim strMessageCode As String
        Dim strPayLoad As String
        Dim eMessageCode As MessageCodes
        ' Each pass blocks in Read until data arrives, the peer closes, or the socket fails.
        While blnContinueChatThread
            Try
                'Receive Data from the remote side.
                iBytesFromNetworkStream = cTcp.GetStream().Read(ChatClientInputBuffer, 0, ChatClientInputBuffer.Length)
                ' Read returns 0 only when the peer has closed the connection, which is handled by
                ' the Else branch.
                If iBytesFromNetworkStream > 0 Then 'Data has been Read.
                    ' ASCII decoding turns any byte above 127 into '?', so payloads must be plain
                    ' ASCII such as base64 or simple text.
                    msChatClientInputBuffer &= System.Text.Encoding.ASCII.GetString(ChatClientInputBuffer, 0, iBytesFromNetworkStream)
                    iTerminatingCharacterLocation = msChatClientInputBuffer.IndexOf(ChatUtilities.MessageTerminator)

                    'Process the networkstream into its seperate components.
                    While iTerminatingCharacterLocation <> -1
                        'Get Message from string with the terminating character removed.
                        msFirstSplitMessage = msChatClientInputBuffer.Substring(0, iTerminatingCharacterLocation)
                        ' A frame with no separator makes splitString(1) throw; the Catch below
                        ' then ends the loop. Only field 1 lands in strPayLoad, so ProgressChanged
                        ' re-splits the full frame when a message carries more fields, such as
                        ' GREETING.
                        splitString = msFirstSplitMessage.Split(ChatUtilities.FieldSeparator)
                        strMessageCode = splitString(0)
                        strPayLoad = splitString(1)
                        ' An unknown code name makes Enum.Parse throw, which also ends the
                        ' connection through the Catch below.
                        eMessageCode = CType([Enum].Parse(GetType(MessageCodes), strMessageCode.ToUpper()), MessageCodes)
                        If blnFormTDLoaded Then
                            frmTD.DisplayMessage("RECEIVED:" & eMessageCode.ToString & ": " & strPayLoad)
                        End If
                        ' Only the data-heavy codes and the two that must take effect before the
                        ' UI thread runs are handled here; every frame still goes to
                        ' ProgressChanged afterwards.
                        Select Case eMessageCode

                            ' The UI side of DISCONNECTED still runs through ReportProgress below;
                            ' here the loop is just told not to read again.
                            Case MessageCodes.DISCONNECTED
                                blnContinueChatThread = False 'The other side leaves: nothing more is read.

                            ' Setting the flag on the reading thread lets the first
                            ' SCREENSHAREDATA frame, which may be in the same read, pass its check
                            ' before ProgressChanged creates the viewer.
                            Case MessageCodes.SCREENSHAREBEGIN
                                frmSrcLoaded = True 'Its first picture follows at once, before the window opens.

                            Case MessageCodes.DATAFILETRANSFER
                                ' Chunks are kept only while an accepted transfer is open. They
                                ' are decrypted with the peer's password and appended to the file
                                ' that was truncated to zero bytes when the transfer was accepted.
                                If blnReceivingFile Then
                                    ' Same parameters as the sender's Encrypt call: key size 256,
                                    ' the current iteration count, init vector, and SHA1.
                                    Dim decryptedFileData() As Byte = AppHost._cipher.DecryptToBytes(strPayLoad, strLastEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1")
                                    My.Computer.FileSystem.WriteAllBytes(strFilePathPlusName, decryptedFileData, True)
                                End If

                            Case MessageCodes.AUDIOTRANSFER
                                Try
                                    ' Chunks arriving outside an accepted call are dropped.
                                    If blnSendingAudio Then
                                        Dim decryptedAudioData() As Byte = AppHost._cipher.DecryptToBytes(strPayLoad, strLastEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1")
                                        intTotalAudioBytesTransferred += decryptedAudioData.Length
                                        Call snd.WriteData(decryptedAudioData)
                                    End If
                                Catch ex As Exception
                                    ' A bad chunk is logged and skipped, so one failed decrypt
                                    ' doesn't end the call or the read loop.
                                    Call ChatUtilities.AppendLogEntry("TrafficLog", "Audio Data Couldn't be Process: " & ex.Message)
                                End Try

                            Case MessageCodes.SCREENSHAREDATA
                                ' Screen frames are pulled one at a time: each frame shown is
                                ' answered with SCREENSHAREDATANEXT, and the sharer captures the
                                ' next only on that reply.
                                If frmSrcLoaded Then
                                    Dim decryptedFileData() As Byte = AppHost._cipher.DecryptToBytes(strPayLoad, strLastEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1")
                                    Dim ScreenImage As Bitmap = AppHost._registry.BytesToImage(decryptedFileData)
                                    ChatUtilities.RunOnOwnThread(Me, Sub() frmScr.PictureBox1.Image = ScreenImage) 'Queued behind SCREENSHAREBEGIN, which opens frmScr.
                                    Call SendToClient(MessageCodes.SCREENSHAREDATANEXT, String.Empty)
                                End If

                            Case MessageCodes.SCREENSHAREDATANEXT
                                ' Sharer side: each reply starts one capture on its own STA thread
                                ' so the read loop keeps reading. Clearing frmSrcLoaded stops the
                                ' chain.
                                If blnConnectionFullyInitialized And frmSrcLoaded Then
                                    Dim ScreenShotThread As New System.Threading.Thread(AddressOf SendNewScreenShot)
                                    ScreenShotThread.TrySetApartmentState(ApartmentState.STA)
                                    ScreenShotThread.Start()
                                End If

                            Case MessageCodes.VIDEODATANEXT
                                ' The webcam uses the same pull loop: each VIDEODATANEXT triggers
                                ' one GetVideoData on a new thread.
                                If blnFormWbcLoaded Then
                                    Dim VideoDataThread As New System.Threading.Thread(AddressOf GetVideoData)
                                    VideoDataThread.TrySetApartmentState(ApartmentState.STA)
                                    VideoDataThread.Start()
                                End If

                            Case MessageCodes.VIDEODATA
                                'Obtains the Webcam's image.
                                If blnFormWbcLoaded Then
                                    Dim decryptedFileData() As Byte = AppHost._cipher.DecryptToBytes(strPayLoad, strLastEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1")
                                    ' GetVideoData sends a one-byte array when the webcam gives no
                                    ' image. Such a frame is not decoded, but VIDEODATANEXT is
                                    ' still sent so the loop keeps going.
                                    If decryptedFileData.Length > 1 Then
                                        Dim CamImage As Image = AppHost._registry.BytesToImage(decryptedFileData)
                                        ChatUtilities.RunOnOwnThread(frmWbc, Sub() frmWbc.pbRemotePicture.Image = CamImage)
                                    End If
                                    Call SendToClient(MessageCodes.VIDEODATANEXT, String.Empty)
                                End If

                        End Select

                        ' The frame without its terminator is handed to the UI thread. Frames
                        ' handled above also pass through, so their ProgressChanged cases can
                        ' update the display.
                        Call BackgroundWorker1.ReportProgress(0, msFirstSplitMessage)

                        'Since the string could still be longer than one loop, resetting the string and endingCharLocation.
                        msChatClientInputBuffer = msChatClientInputBuffer.Remove(0, iTerminatingCharacterLocation + ChatUtilities.MessageTerminator.Length)
                        ' With two whole frames and half of a third in the buffer, the inner loop
                        ' handles two and leaves the half frame for the next read.
                        iTerminatingCharacterLocation = msChatClientInputBuffer.IndexOf(ChatUtilities.MessageTerminator)
                    End While

                Else 'The other side has closed the connection without a word.
                    ' -1 makes ProgressChanged disable the controls and mark the title as
                    ' disconnected.
                    blnContinueChatThread = False
                    BackgroundWorker1.ReportProgress(-1)
                End If
            Catch ex As Exception 'Catch Everything.
                ' Any failure ends the connection: a socket error, a frame without a payload, or
                ' an unknown code all land here.
                ChatUtilities.AppendLogEntry(ChatUtilities.Logging, "Problem in BackgroundWorker1_DoWork Sub:" & ex.Message)
                blnContinueChatThread = False
                BackgroundWorker1.ReportProgress(-1)
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. -2 means the connect failed, -1 means the connection was lost, 1
    ''' means connected (no action), and 0 carries one frame to act on.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged

        Select Case e.ProgressPercentage

            Case -1
                ' Cleared first so that closing the window later doesn't try to send DISCONNECTED
                ' on a dead socket.
                blnChatClientConnectionStarted = False
                Call SetChatState(False)
                Me.Text += " (Disconnected)"

            Case -2
                blnChatClientConnectionStarted = False
                Me.Text = "Cannot Connect to:"
                ' After the message box the window closes, since it never had a connection.
                MessageBox.Show("Cannot Connect to User: " & strConnectTo & "...", "Connection Refused", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Close()

            Case 1

            Case 0 'This is the standard progresschanged.

                If Not IsNothing(e.UserState) AndAlso TypeOf e.UserState Is String Then

                    Dim sMsgFromBuffer As String = CStr(e.UserState)
                    Dim arResults() As String = sMsgFromBuffer.Split(ChatUtilities.FieldSeparator)
                    ' A frame without a payload field is ignored here.
                    If arResults.Length >= 2 Then
                        Dim sMessageCode As String = arResults(0)
                        Dim sMsgParameter As String = arResults(1)

                        Try
                            ' Each case runs inside this Try, so a failing handler is logged and
                            ' the connection stays up. This differs from the read loop, where any
                            ' error ends it.
                            Dim eMessageCode As MessageCodes = CType([Enum].Parse(GetType(MessageCodes), sMessageCode.ToUpper()), MessageCodes)
                            Select Case eMessageCode
                                Case MessageCodes.ACK
                                    'Received an ACK here from server... not doing anything with it yet.
                                Case MessageCodes.PUBLICKEYSET
                                    ' From now on, RSA messages to the peer use its new key. The
                                    ' peer sends this before its new LASTENCRYPTIONKEY and waits
                                    ' 150 ms.
                                    OtherSidePublicKey = sMsgParameter

                                ' Answering side of the greeting. It stores the peer's key, key
                                ' size and build, then replies with its own key, RSA key size,
                                ' client version and a trailing 0.
                                Case MessageCodes.GREETING
                                    Dim RemoteSidePublicKey As String = arResults(1)
                                    ' Implicit String-to-Integer conversion. A non-numeric size
                                    ' throws, the outer Catch logs it, and no reply is sent.
                                    Dim RemoteSidePublicKeySize As Integer = arResults(2)
                                    OtherSidePublicKey = RemoteSidePublicKey
                                    OtherSidePublicKeySize = RemoteSidePublicKeySize
                                    Try
                                        Dim RemoteSideBuildStr As String = arResults(3)
                                        ' When TryParse fails it leaves 0, so a malformed build is
                                        ' treated as older than 44 and RIJNDAELITERATIONS is not
                                        ' sent to that peer.
                                        Integer.TryParse(RemoteSideBuildStr, OtherSideBuildNumber)
                                    Catch ex As Exception
                                        ' Reached only when field 3 is missing, which makes
                                        ' arResults(3) throw.
                                        OtherSideBuildNumber = 44
                                    End Try

                                    ' Relies on MyKeyPair already existing; the outer Catch logs a
                                    ' missing pair and no response goes out.
                                    Dim strResponse As String = MyKeyPair.Publickey & ChatUtilities.FieldSeparator & AppHost._settings.RSAKeySize & ChatUtilities.FieldSeparator & AppHost._settings.GetClientVersion() & ChatUtilities.FieldSeparator & 0
                                    Call SendToClient(MessageCodes.GREETINGRESPONSE, strResponse)

                                Case MessageCodes.GREETINGRESPONSE
                                    ' The timer stops first, so even a malformed response counts
                                    ' as answered. Parsing has its own Try, and authentication
                                    ' proceeds with whatever values were already stored.
                                    GreetingTimer.Enabled = False
                                    Try
                                        Dim RemoteSidePublicKey As String = arResults(1)
                                        Dim RemoteSidePublicKeySize As Integer = arResults(2)
                                        OtherSidePublicKey = RemoteSidePublicKey
                                        OtherSidePublicKeySize = RemoteSidePublicKeySize
                                        Try
                                            Dim RemoteSideBuildStr As String = arResults(3)
                                            Integer.TryParse(RemoteSideBuildStr, OtherSideBuildNumber)
                                        Catch ex As Exception
                                            OtherSideBuildNumber = 44
                                        End Try
                                    Catch ex As Exception
                                        Call ChatUtilities.AppendLogEntry(ChatUtilities.Logging, "Connection from " & ChatRemoteEndpoint.ToDisplayString() & " sent an invalid greeting response.")
                                    End Try

                                    ' The side that sent GREETING decides on authentication from
                                    ' its own settings. Password or Credentials ask the peer and
                                    ' give it 20000 ms (20 s) to answer; otherwise the connection
                                    ' counts as initialized and the nickname goes out at once.
                                    Select Case AppHost._settings.AuthType
                                        Case authtype.Password
                                            Call SendToClient(MessageCodes.AUTHREQUEST, authtype.Password)
                                            AuthTimer.Interval = 20000
                                            AuthTimer.Enabled = True
                                        Case authtype.Credentials
                                            Call SendToClient(MessageCodes.AUTHREQUEST, authtype.Credentials)
                                            AuthTimer.Interval = 20000
                                            AuthTimer.Enabled = True
                                        Case Else
                                            blnConnectionFullyInitialized = True
                                            ' The nickname travels RSA-encrypted with the peer's
                                            ' key, base64-encoded.
                                            Dim EncryptedMessage As EncryptedPayload = RsaCrypto.EncryptText(strMyNickName, OtherSidePublicKey)
                                            Call SendToClient(MessageCodes.NICKNAMESET, EncryptedMessage.GetBase64())
                                    End Select

                                ' The peer's challenge is decrypted with a private key and the
                                ' answer is sent back re-encrypted with the peer's public key. The
                                ' key comes from the configured file if it exists, otherwise from
                                ' a dialog.
                                Case MessageCodes.PUBLICKEYAUTHCHALLENGE
                                    Dim ChallengeQuestion As Byte() = Convert.FromBase64String(arResults(1))
                                    Dim ChallengeAnswerString As String = String.Empty
                                    Dim PrivateKeyText As String = String.Empty
                                    Dim BoolRetrievedAnswer As Boolean = False

                                    'Check if there is a PrivateKey's File Path here
                                    'Use that to Build the Answer.
                                    If AppHost._settings.PrivateKeyFilePath <> String.Empty AndAlso System.IO.File.Exists(AppHost._settings.PrivateKeyFilePath) Then
                                        PrivateKeyText = My.Computer.FileSystem.ReadAllText(AppHost._settings.PrivateKeyFilePath)
                                        BoolRetrievedAnswer = True
                                        GoTo GotChallengeAnswer
                                    End If

' Retry target: a key that fails to decrypt the challenge brings the dialog back.
get4PasswordAnswer:
                                    'Was Not Given the PubKey Path at Startup
                                    Dim NewAuthRequestFrm As New frmPublicKeyAuth()

                                    ' ShowDialog runs its own message loop, so ProgressChanged
                                    ' calls queued behind this one can be handled while the dialog
                                    ' is open.
                                    Select Case NewAuthRequestFrm.ShowDialog()
                                        Case System.Windows.Forms.DialogResult.OK
                                            PrivateKeyText = NewAuthRequestFrm.KeyTextBox.Text
                                            BoolRetrievedAnswer = True
                                        Case Else
                                            ' Cancelling sends a fixed text, encrypted, in place
                                            ' of an answer.
                                            Dim EncryptedMessage As EncryptedPayload = RsaCrypto.EncryptText("DisplayServerMessageCancel", OtherSidePublicKey)
                                            Call SendToClient(MessageCodes.PUBLICKEYAUTHCHALLENGERESPONSE, EncryptedMessage.GetBase64())
                                    End Select

GotChallengeAnswer:
                                    ' Leaves the case when the dialog was cancelled, since there
                                    ' is no answer to send.
                                    If Not BoolRetrievedAnswer Then Exit Select
                                    Try
                                        ' A key that doesn't match throws here, which sends
                                        ' control back to the dialog.
                                        Dim DecryptedChallenge As EncryptedPayload = RsaCrypto.DecryptData(ChallengeQuestion, PrivateKeyText)
                                        ChallengeAnswerString = DecryptedChallenge.GetText()
                                        Dim AuthenticationKeyPhrase As EncryptedPayload = RsaCrypto.EncryptText(ChallengeAnswerString, OtherSidePublicKey)
                                        Call SendToClient(MessageCodes.PUBLICKEYAUTHCHALLENGERESPONSE, AuthenticationKeyPhrase.GetBase64())
                                    Catch ex As Exception
                                        MsgBox("Private Key Authentication failed. (Exception Thrown.)", MsgBoxStyle.Exclamation)
                                        BoolRetrievedAnswer = False
                                        ' The key file is not tried again: after a failure the
                                        ' dialog repeats until a key works or the user cancels.
                                        GoTo get4PasswordAnswer
                                    End Try

                                Case MessageCodes.NICKNAMESET
                                    ' An incoming side that requires Password or Credentials
                                    ' ignores the nickname until a correct AUTHRESPONSE has set
                                    ' blnAuthenticated.
                                    If blnIncomingConnection AndAlso Not blnAuthenticated AndAlso
                                        (AppHost._settings.AuthType = authtype.Password OrElse AppHost._settings.AuthType = authtype.Credentials) Then
                                        Exit Select
                                    End If

                                    ' Accepting a nickname completes the handshake on this side.
                                    ' It then replies with its own nickname, its status if set,
                                    ' and a forced new encryption password.
                                    blnConnectionFullyInitialized = True
                                    ' Decrypted with this side's private key, matching the peer's
                                    ' EncryptText to OtherSidePublicKey.
                                    Dim DecryptedNickName As EncryptedPayload = RsaCrypto.DecryptData(Convert.FromBase64String(sMsgParameter), MyKeyPair.PrivateKey)
                                    OtherSideNickName = DecryptedNickName.GetText()
                                    Me.Text = "Chat with: " & DecryptedNickName.GetText()
                                    DisplayMessage(Color.Red, DecryptedNickName.GetText() & " has Connected.")
                                    If Not cbMute.Checked Then My.Computer.Audio.Play(LocalizedResources.ConnectedSound(), AudioPlayMode.Background)
                                    Dim EncryptedMessage3 As EncryptedPayload = RsaCrypto.EncryptText(strMyNickName, OtherSidePublicKey)
                                    Call SendToClient(MessageCodes.NICKNAMESETRESPONSE, EncryptedMessage3.GetBase64())
                                    If AppHost._settings.MyStatus <> String.Empty Then
                                        Dim EncryptedMessage5 As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.MyStatus, OtherSidePublicKey)
                                        Call SendToClient(MessageCodes.STATUSCHANGE, EncryptedMessage5.GetBase64())
                                    End If

                                    ' Only the password is sent from here; the Rijndael setup
                                    ' comes from the peer in its NICKNAMESETRESPONSE branch.
                                    Call SendNewRandomEncryptionPassword(True)

                                Case MessageCodes.NICKNAMESETRESPONSE

                                    ' Accepted only after this side has itself become initialized,
                                    ' which happens when it sent its NICKNAMESET.
                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    Dim DecryptedNickName As EncryptedPayload = RsaCrypto.DecryptData(Convert.FromBase64String(sMsgParameter), MyKeyPair.PrivateKey)
                                    OtherSideNickName = DecryptedNickName.GetText()
                                    Me.Text = "Chat with: " & DecryptedNickName.GetText()
                                    DisplayMessage(Color.Red, DecryptedNickName.GetText() & " has Connected.")
                                    If Not cbMute.Checked Then My.Computer.Audio.Play(LocalizedResources.ConnectedSound(), AudioPlayMode.Background)
                                    If AppHost._settings.MyStatus <> String.Empty Then
                                        Dim EncryptedMessage6 As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.MyStatus, OtherSidePublicKey)
                                        Call SendToClient(MessageCodes.STATUSCHANGE, EncryptedMessage6.GetBase64())
                                    End If

                                    ' Password, then Rijndael setup, then controls on. The peer
                                    ' enables its own controls when the RIJNDAELSALT from this
                                    ' call arrives.
                                    Call SendNewRandomEncryptionPassword(True)
                                    Call SendRijndaelSetupInfo(True)
                                    Call SetChatState(True)

                                Case MessageCodes.TYPING
                                    'This just sets Text to our Internal object to Display the Typing Status to the User.
                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    ' A Static local in an instance method lives once per window.
                                    ' Starting at -1 makes the first TYPING show index 0.
                                    Static intArrayTypingProgress As Integer = -1
                                    'Cycle Through the Array.
                                    intArrayTypingProgress += 1
                                    ' With four indicators the upper bound is 3: indexes run 0, 1,
                                    ' 2, 3, then the fifth TYPING wraps back to 0.
                                    If intArrayTypingProgress > msAllPossibleTypingIndicators.GetUpperBound(0) Then intArrayTypingProgress = 0

                                    'Write New Text to Screen
                                    StatusLabel.Text = sMsgParameter & ": " & msAllPossibleTypingIndicators(intArrayTypingProgress)

                                Case MessageCodes.TYPINGCANCEL
                                    ' Not gated, so a cancel clears the label at any time.
                                    StatusLabel.Text = String.Empty

                                Case MessageCodes.TEXT
                                    'This just displays any text message coming in from the other chat client.
                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    ' Decrypted with the peer's last password and the current
                                    ' salt, vector and iteration count. A mismatch throws, and the
                                    ' outer Catch logs it.
                                    Call DisplayMessage(Color.DarkGreen, DecryptMessageFromClient(sMsgParameter))
                                    If Not cbMute.Checked Then My.Computer.Audio.Play(LocalizedResources.MessageSound(), AudioPlayMode.Background)
                                    If cbFlash.Checked Then Call FlashTaskBarItem(Me.Handle)

                                Case MessageCodes.PAGE
                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    ' The sound and flash follow the window's Mute and Flash
                                    ' checkboxes.
                                    If Not cbMute.Checked Then My.Computer.Audio.Play(LocalizedResources.PokeSound(), AudioPlayMode.Background)
                                    If cbFlash.Checked Then Call FlashTaskBarItem(Me.Handle)
                                    Call DisplayMessage(Color.Green, "You were Poked by: " & OtherSideNickName & ".")

                                ' The reading thread has already stopped. The UI side shows the
                                ' peer's reason, disables the controls and plays the disconnect
                                ' sound.
                                Case MessageCodes.DISCONNECTED
                                    blnContinueChatThread = False
                                    StatusLabel.Text = String.Empty
                                    Call DisplayMessage(Color.Red, sMsgParameter)
                                    Me.Text += " (Disconnected)"
                                    Call SetChatState(False)
                                    blnChatClientConnectionStarted = False
                                    If Not cbMute.Checked Then My.Computer.Audio.Play(LocalizedResources.DisconnectedSound(), AudioPlayMode.Background)

                                    ' This exact text is what a peer sends when it doesn't
                                    ' recognise the requested authentication method. Receiving it
                                    ' closes the window outright.
                                    If sMsgParameter = "ByeBye Incoming..." Then Me.Close()

                                Case MessageCodes.LASTENCRYPTIONKEY
                                    ' The peer's new password is stored for decrypting its later
                                    ' traffic. It is not used for this side's own sending.
                                    Dim Portion As Byte() = Convert.FromBase64String(sMsgParameter)
                                    Dim DecryptedPayload As EncryptedPayload = RsaCrypto.DecryptData(Portion, MyKeyPair.PrivateKey)
                                    strLastEncryptionPassword = DecryptedPayload.GetText()

                                Case MessageCodes.RIJNDAELINITVECTOR
                                    Dim Portion As Byte() = Convert.FromBase64String(sMsgParameter)
                                    Dim DecryptedPayload As EncryptedPayload = RsaCrypto.DecryptData(Portion, MyKeyPair.PrivateKey)
                                    strRijndaelInitVector = DecryptedPayload.GetText()

                                Case MessageCodes.RIJNDAELSALT
                                    Dim Portion As Byte() = Convert.FromBase64String(sMsgParameter)
                                    Dim DecryptedPayload As EncryptedPayload = RsaCrypto.DecryptData(Portion, MyKeyPair.PrivateKey)
                                    ' The salt arrives after the init vector in
                                    ' SendRijndaelSetupInfo, so its arrival is taken as the point
                                    ' where chatting can begin.
                                    strRijndaelSalt = DecryptedPayload.GetText()
                                    Call SetChatState(True)

                                Case MessageCodes.RIJNDAELITERATIONS
                                    Dim Portion As Byte() = Convert.FromBase64String(sMsgParameter)
                                    Dim DecryptedPayload As EncryptedPayload = RsaCrypto.DecryptData(Portion, MyKeyPair.PrivateKey)
                                    ' Builds 59 and up send "count;seed", older ones just the
                                    ' count, and both parse from the first field. If that field
                                    ' isn't a number, TryParse leaves 0 in intRijndaelIterations.
                                    If Integer.TryParse(DecryptedPayload.GetText().Split(";"c)(0), intRijndaelIterations) Then Exit Select
                                    Integer.TryParse(DecryptedPayload.GetText(), intRijndaelIterations)

                                ' This side is being asked to authenticate. The payload names the
                                ' method, and it is compared with the authtype values.
                                Case MessageCodes.AUTHREQUEST
                                    Select Case sMsgParameter
                                        Case authtype.Password
                                            strMyAuthType = authtype.Password

                                            ' An empty password only triggers a warning; it is
                                            ' still sent.
                                            If AppHost._settings.UserPassword = String.Empty Then
                                                Call DisplayMessage(Color.Red, "Notice:  Returning Empty Handed. Your not Sending an Alias!")
                                            End If
                                            Dim m As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.UserPassword, OtherSidePublicKey)
                                            Call SendToClient(MessageCodes.AUTHRESPONSE, m.GetBase64())

                                        Case authtype.Credentials
                                            strMyAuthType = authtype.Credentials

                                            If AppHost._settings.UserPassword = String.Empty Then
                                                Call DisplayMessage(Color.Red, "Notice:  Returning Empty Handed. Your not Sending an Alias!")
                                            End If
                                            ' Credentials go as "nickname FieldSeparator
                                            ' password", which the AUTHRESPONSE handler splits
                                            ' back apart.
                                            Dim tmp As String = strMyNickName & ChatUtilities.FieldSeparator & AppHost._settings.UserPassword
                                            Dim m As EncryptedPayload = RsaCrypto.EncryptText(tmp, OtherSidePublicKey)
                                            Call SendToClient(MessageCodes.AUTHRESPONSE, m.GetBase64())

                                            ChangePasswordItem.Enabled = True
                                        Case Else
                                            'Don't understand what's going on, Hang Up on him.
                                            Call DisplayMessage(Color.Red, "Your Connection Partner Wants to Authenticate using a Method I don't Recognize.")
                                            ' An unknown method hangs up with the text that makes
                                            ' the peer close its window, then disables the
                                            ' controls here.
                                            Call SendToClient(MessageCodes.DISCONNECTED, "ByeBye Incoming...")
                                            Call SetChatState(False)
                                    End Select

                                ' This side asked for authentication. Success stops AuthTimer,
                                ' marks the connection authenticated and initialized, and sends
                                ' this side's nickname, starting the NICKNAMESET exchange. Any
                                ' failure logs, sends DISCONNECTED and closes.
                                Case MessageCodes.AUTHRESPONSE
                                    Dim Portions As Byte() = Convert.FromBase64String(sMsgParameter)
                                    Dim SenderMessage As EncryptedPayload = RsaCrypto.DecryptData(Portions, MyKeyPair.PrivateKey)

                                    Select Case AppHost._settings.AuthType

                                        Case authtype.Password
                                            ' Password mode compares the decrypted text with
                                            ' ReplyPhrase from settings.
                                            If SenderMessage.GetText() = AppHost._settings.ReplyPhrase Then
                                                AuthTimer.Enabled = False
                                                blnAuthenticated = True
                                                blnConnectionFullyInitialized = True
                                                Dim EncryptedMessage2 As EncryptedPayload = RsaCrypto.EncryptText(strMyNickName, OtherSidePublicKey)
                                                Call SendToClient(MessageCodes.NICKNAMESET, EncryptedMessage2.GetBase64())
                                            Else
                                                Call ChatUtilities.AppendLogEntry("AuthenticationLog", "FAILED AUTHENTICATION: " & ChatRemoteEndpoint.ToDisplayString() & " Presented an Incorrect Challenge Phrase.")
                                                Call SendToClient(MessageCodes.DISCONNECTED, "Out-of-Band Traffic was Prevented to Avoid Brute Force... Goodbye!")
                                                blnChatClientConnectionStarted = False
                                                Me.Close()
                                            End If

                                        Case authtype.Credentials
                                            Dim SenderMessageString As String = SenderMessage.GetText()
                                            Dim SenderMessageArray As String() = SenderMessageString.Split(ChatUtilities.FieldSeparator)

                                            ' Fewer than two fields means no separator was in the
                                            ' decrypted text, which is logged as no password
                                            ' presented.
                                            If SenderMessageArray.Length >= 2 Then

                                                If AppHost._accounts.VerifyCredentials(SenderMessageArray(0), SenderMessageArray(1)) Then
                                                    AuthTimer.Enabled = False
                                                    blnAuthenticated = True
                                                    blnConnectionFullyInitialized = True
                                                    Dim EncryptedMessage2 As EncryptedPayload = RsaCrypto.EncryptText(strMyNickName, OtherSidePublicKey)
                                                    Call SendToClient(MessageCodes.NICKNAMESET, EncryptedMessage2.GetBase64())
                                                Else
                                                    Call ChatUtilities.AppendLogEntry("AuthenticationLog", "FAILED AUTHENTICATION: " & ChatRemoteEndpoint.ToDisplayString() & " Presented an Incorrect Server Password: " & SenderMessageArray(0))
                                                    Call SendToClient(MessageCodes.DISCONNECTED, "Out-of-Band Traffic was Prevented to Avoid Brute Force... Goodbye!")
                                                    blnChatClientConnectionStarted = False
                                                    Me.Close()
                                                End If

                                            Else
                                                Call ChatUtilities.AppendLogEntry("AuthenticationLog", "FAILED AUTHENTICATION: " & ChatRemoteEndpoint.ToDisplayString() & " Didn't Present a Password.")
                                                Call SendToClient(MessageCodes.DISCONNECTED, "Out-of-Band Traffic was Prevented to Avoid Brute Force... Goodbye!")
                                                blnChatClientConnectionStarted = False
                                                Me.Close()
                                            End If

                                    End Select

                                Case MessageCodes.PASSWORDCHANGEREQUEST
                                    ' Handled only once initialized, and only when
                                    ' AppHost._isStarted is set.
                                    If Not blnConnectionFullyInitialized Or Not AppHost._isStarted Then
                                        Exit Select
                                    End If

                                    Select Case AppHost._settings.AuthType
                                        Case authtype.Credentials
                                            Dim SenderMessage As Byte() = Convert.FromBase64String(sMsgParameter)
                                            Dim RecipientMessage As EncryptedPayload = RsaCrypto.DecryptData(SenderMessage, MyKeyPair.PrivateKey)
                                            ' Expects "nickname|password|email". Fewer than three
                                            ' fields makes the indexing throw, the outer Catch
                                            ' logs it, and no response is sent.
                                            Dim PasswordRequestArray() As String = RecipientMessage.GetText().Split(ChatUtilities.FieldSeparator)

                                            Dim strNickName As String = PasswordRequestArray(0)
                                            Dim strNewPassword As String = PasswordRequestArray(1)
                                            Dim strEmailAddress As String = PasswordRequestArray(2)

                                            Dim strMessageSending As String = String.Empty

                                            ' The peer gets either PASSWORDACCEPTED or the account
                                            ' store's last error text.
                                            If AppHost._accounts.ChangeCredentialsPassword(strNickName, strNewPassword, strEmailAddress) Then
                                                strMessageSending = "PASSWORDACCEPTED"
                                            Else
                                                strMessageSending = AppHost._accounts.GetLastError()
                                            End If

                                            'Response with what happened.
                                            Call SendToClient(MessageCodes.PASSWORDCHANGEREQUESTRESPONSE, strMessageSending)
                                    End Select

                                Case MessageCodes.PASSWORDCHANGEREQUESTRESPONSE
                                    ' PASSWORDACCEPTED is the only success value; any other text
                                    ' is shown as the reason for the refusal.
                                    Select Case sMsgParameter
                                        Case "PASSWORDACCEPTED"
                                            MessageBox.Show(Me, "Server Password was Accepted and Changed.", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        Case Else
                                            MessageBox.Show(Me, "Server Didn't Like Your Change. Reason: " & sMsgParameter, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    End Select

                                Case MessageCodes.STATUSCHANGE

                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    Dim Portion As Byte() = Convert.FromBase64String(sMsgParameter)
                                    Dim DecryptedPayload As EncryptedPayload = RsaCrypto.DecryptData(Portion, MyKeyPair.PrivateKey)
                                    DisplayMessage(Color.Green, OtherSideNickName & " has Changed Their Status to: " & DecryptedPayload.GetText())

                                ' The offer is "name|size", RSA-encrypted. Accepting prepares an
                                ' empty file before replying, because the chunks that follow are
                                ' appended on the reading thread.
                                Case MessageCodes.TRANSFERFILEREQUEST
                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    Dim Portion As Byte() = Convert.FromBase64String(sMsgParameter)
                                    Dim DecryptedPayload As EncryptedPayload = RsaCrypto.DecryptData(Portion, MyKeyPair.PrivateKey)
                                    Dim arrFileRequest As String() = DecryptedPayload.GetText().Split(ChatUtilities.FieldSeparator)
                                    Dim strIncomingFileName As String = arrFileRequest(0)
                                    ' Implicit conversion to Long. A non-numeric size throws here,
                                    ' the outer Catch logs it, and no answer goes back.
                                    Dim intIncomingFileSize As Long = arrFileRequest(1)

                                    DisplayMessage(Color.Green, OtherSideNickName & " want's to send you a File: " & strIncomingFileName)
                                    ' Sending stays off while an offer is open; it comes back on a
                                    ' decline or on DATAFILETRANSFERCOMPLETE.
                                    SendFileButton.Enabled = False
                                    If cbFlash.Checked Then Call FlashTaskBarItem(Me.Handle)

                                    Dim frmIFT As frmIncomingFileTransfer = New frmIncomingFileTransfer(strIncomingFileName, intIncomingFileSize)
                                    frmIFT.Owner = Me
                                    frmIFT.InfoLabel.Text = "[" & OtherSideNickName & "] is sending you a File!"
                                    If frmIFT.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                        blnReceivingFile = True
                                        strFileNameBeingReceived = strIncomingFileName
                                        intFileSizeInBytes = intIncomingFileSize
                                        strFileSaveDirectory = frmIFT.strSaveDirectory
                                        ' Plain string concatenation, so the file lands inside the
                                        ' folder only when strSaveDirectory ends with a path
                                        ' separator. GetFileName strips any folder part the sender
                                        ' put in the name.
                                        strFilePathPlusName = strFileSaveDirectory & Path.GetFileName(strFileNameBeingReceived)
                                        Directory.CreateDirectory(strFileSaveDirectory) 'A folder typed in that isn't there yet is made.
                                        My.Computer.FileSystem.WriteAllBytes(strFilePathPlusName, New Byte() {}, False) 'A file of that name is replaced.
                                        ' Sent only after the empty file exists, so the first
                                        ' chunk DoWork appends has somewhere to go.
                                        Call SendToClient(MessageCodes.TRANSFERFILEREQUESTRESPONSE, "ACCEPTED")
                                        DisplayMessage(Color.Black, "Your Accepted the Transfer of File: " & strIncomingFileName)
                                        DisplayMessage(Color.Black, "Please Wait, Data Transfer in Progress...")
                                    Else
                                        Call SendToClient(MessageCodes.TRANSFERFILEREQUESTRESPONSE, "DECLINED")
                                        DisplayMessage(Color.Black, "Your Declined the Transfer of File: " & strIncomingFileName)
                                        SendFileButton.Enabled = True
                                    End If

                                Case MessageCodes.TRANSFERFILEREQUESTRESPONSE

                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    ' ACCEPTED starts SendFile on its own thread, reading the
                                    ' strFilePathPlusName set when the offer was made.
                                    If sMsgParameter = "ACCEPTED" Then
                                        Dim sendFileThread As New System.Threading.Thread(AddressOf SendFile)
                                        sendFileThread.TrySetApartmentState(ApartmentState.STA)
                                        sendFileThread.Start()
                                    Else
                                        SendFileButton.Enabled = True
                                        'Not Continuing.
                                        DisplayMessage(Color.Orange, OtherSideNickName & " didn't accept the file transfer.")
                                    End If

                                ' Progress is bytes already written divided by the announced size.
                                ' For example, 16384 of 40960 bytes gives 40%. The file is written
                                ' on the reading thread, so it may already be ahead of this queued
                                ' frame.
                                Case MessageCodes.DATAFILETRANSFER
                                    If blnReceivingFile Then
                                        Dim fiCheck As New FileInfo(strFilePathPlusName)
                                        Dim iPercentageComplete As Double = fiCheck.Length / intFileSizeInBytes * 100
                                        StatusLabel.Text = "Sending File -> " & iPercentageComplete.ToString("0.##") & "%"
                                    End If

                                ' Not gated by blnReceivingFile: the message always resets the
                                ' receive state and re-enables sending.
                                Case MessageCodes.DATAFILETRANSFERCOMPLETE
                                    DisplayMessage(Color.Green, "Transfer File: " & strFileNameBeingReceived & " Completed Successfully.")
                                    blnReceivingFile = False
                                    strFileNameBeingReceived = String.Empty
                                    intFileSizeInBytes = 0
                                    strFilePathPlusName = String.Empty
                                    strFileSaveDirectory = String.Empty
                                    StatusLabel.Text = String.Empty
                                    SendFileButton.Enabled = True

                                Case MessageCodes.AUDIOREQUEST
                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    DisplayMessage(Color.Green, "(Audio Call Transfer Requested)")
                                    Dim frmIncomingAudioCall As frmIncomingCall = New frmIncomingCall(OtherSideNickName, False)
                                    frmIncomingAudioCall.Owner = Me

                                    ' OK accepts the call, Ignore busies it out, and any other
                                    ' result declines it.
                                    Dim ConnectionStatus As DialogResult = frmIncomingAudioCall.ShowDialog()
                                    If cbFlash.Checked Then Call FlashTaskBarItem(Me.Handle)

                                    If ConnectionStatus = System.Windows.Forms.DialogResult.OK Then
                                        Call SendToClient(MessageCodes.AUDIOREQUESTRESPONSE, "ACCEPTED")
                                        DisplayMessage(Color.Black, "You Accepted the Audio Call. Please Wait, Connection Being Established.")
                                        DisplayMessage(Color.Black, "Please Wait, Data Transfer in Progress...")
                                        ' The accepting side starts recording at once. Setting
                                        ' blnSendingAudio lets DoWork decode the peer's chunks.
                                        snd.RecordMonoSound()
                                        blnSendingAudio = True
                                        VoiceButton.Text = "Stop"

                                    ElseIf ConnectionStatus = System.Windows.Forms.DialogResult.Ignore Then
                                        Call SendToClient(MessageCodes.AUDIOREQUESTRESPONSE, "BUSY")
                                        DisplayMessage(Color.Black, "You Busied out the Audio Call.")
                                    Else
                                        'Not Accepting this Audio Transfer.
                                        Call SendToClient(MessageCodes.AUDIOREQUESTRESPONSE, "DECLINED")
                                        DisplayMessage(Color.Black, "You Declined the Audio Call.")
                                    End If

                                Case MessageCodes.AUDIOREQUESTRESPONSE
                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    ' The requester starts its own recording only on ACCEPTED, so
                                    ' audio runs both ways.
                                    If sMsgParameter = "ACCEPTED" Then
                                        'This is done so that the Client tries to record as well.
                                        snd.RecordMonoSound()
                                        DisplayMessage(Color.Green, "(Audio Call Transfer Accepted. Connection Being Established.)")
                                        blnSendingAudio = True
                                        DisplayMessage(Color.Black, "Please Wait, Data Transfer in Progress...")
                                    ElseIf sMsgParameter = "BUSY" Then
                                        DisplayMessage(Color.Orange, "(Audio Call Transfer was Busied.)")
                                        VoiceButton.Text = "StartVoice"
                                    Else
                                        DisplayMessage(Color.Orange, "(Audio Call Transfer was Declined.)")
                                        VoiceButton.Text = "StartVoice"
                                    End If

                                    ' Re-enabled whatever the answer, since VoiceButton_Click
                                    ' disabled it when the request went out.
                                    VoiceButton.Enabled = True

                                Case MessageCodes.AUDIOTRANSFER
                                    ' Shows the running total DoWork keeps; nothing is decoded
                                    ' here.
                                    StatusLabel.Text = "Receiving Voice Data -> " & ChatUtilities.FormatFileSize(intTotalAudioBytesTransferred) & "."

                                ' The peer ended the call. Recording stops, decoding stops through
                                ' blnSendingAudio, and a fresh AudioPlayer replaces the used one.
                                Case MessageCodes.AUDIOTRANSFERSTOP
                                    'This side needs to stop listening and turn the button back off.
                                    snd.StopRecordMono()
                                    VoiceButton.Text = "StartVoice"
                                    Call DisplayMessage(Color.Green, "Audio Transfer was stopped by: " & OtherSideNickName & ".")
                                    blnSendingAudio = False
                                    'Reallocate this.
                                    snd = New AudioPlayer()
                                    StatusLabel.Text = String.Empty

                                ' Viewer side: a new frmPicture replaces the field. Because frmScr
                                ' is WithEvents, closing it by hand runs frmScr_FormClosed, which
                                ' tells the sharer to stop.
                                Case MessageCodes.SCREENSHAREBEGIN
                                    frmScr = New frmPicture()
                                    frmScr.Owner = Me
                                    frmScr.Text = "Screen Sharing with: " & OtherSideNickName
                                    frmScr.Show()
                                    frmSrcLoaded = True
                                    ShareScreenButton.Text = "Stop"

                                Case MessageCodes.SCREENSHARESTOP
                                    frmScr.Close()
                                    ' Clearing the flag ends the frame chain, since DoWork stops
                                    ' answering SCREENSHAREDATA.
                                    frmSrcLoaded = False
                                    ShareScreenButton.Text = "StartScreenShare"

                                ' Accepting needs a configured webcam. Without one, the config
                                ' dialog is offered once per try, and if it still ends without a
                                ' webcam the peer is told ERROR.
                                Case MessageCodes.VIDEOREQUEST
                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    DisplayMessage(Color.Green, "(Video Call Transfer Requested.)")
                                    Dim frmIncomingVideoCall As frmIncomingCall = New frmIncomingCall(OtherSideNickName, True)
                                    frmIncomingVideoCall.Owner = Me
                                    If cbFlash.Checked Then Call FlashTaskBarItem(Me.Handle)

                                    Dim ConnectionStatus As DialogResult = frmIncomingVideoCall.ShowDialog()
                                    If ConnectionStatus = System.Windows.Forms.DialogResult.OK Then

' Jump target for the retry after the webcam config dialog.
ConfigWebcam:
                                        If AppHost._settings.WebCamIndex >= 0 Then
                                            blnFormWbcLoaded = True
                                            DisplayMessage(Color.Black, "You Accepted the Video Call. Please Wait, Connection Being Established.")
                                            DisplayMessage(Color.Black, "Please Wait, Data Transfer in Progress...")
                                            ' ACCEPTED goes out before this side opens its window
                                            ' and sends its first frame.
                                            Call SendToClient(MessageCodes.VIDEOREQUESTRESPONSE, "ACCEPTED")

                                            ' The new window is wired through the WithEvents
                                            ' field, so closing it runs frmWbc_FormClosed and
                                            ' sends VIDEOSTOP.
                                            frmWbc = New frmWebcamShare()
                                            frmWbc.ChatWindow = Me
                                            frmWbc.Owner = Me
                                            frmWbc.Text = "Web Camming with: " & OtherSideNickName
                                            frmWbc.Show()
                                            VideoButton.Text = "Stop"

                                            'Collect Webcam Data Again.
                                            Dim VideoDataThread As New System.Threading.Thread(AddressOf GetVideoData)
                                            VideoDataThread.TrySetApartmentState(ApartmentState.STA)
                                            ' Both sides start a capture thread after acceptance,
                                            ' so pictures run in both directions, each paced by
                                            ' the other side's VIDEODATANEXT.
                                            VideoDataThread.Start()

                                        Else
                                            Dim frmWC As New frmWebcamConfig()
                                            frmWC.Owner = Me
                                            If frmWC.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                                ' The dialog must both return OK and leave a valid
                                                ' index; otherwise the call is refused with ERROR.
                                                If AppHost._settings.WebCamIndex >= 0 Then
                                                    GoTo ConfigWebcam
                                                End If
                                            End If

                                            'If we get to here we didn't configure the Webcam properly.
                                            Call SendToClient(MessageCodes.VIDEOREQUESTRESPONSE, "ERROR")
                                            DisplayMessage(Color.Black, "Your Webcam is Not Configured Correctly in the Application.")
                                        End If

                                    ElseIf ConnectionStatus = System.Windows.Forms.DialogResult.Ignore Then
                                        Call SendToClient(MessageCodes.VIDEOREQUESTRESPONSE, "BUSY")
                                        DisplayMessage(Color.Black, "You Busied out the Video Call.")
                                    Else
                                        'Not Accepting this Video Transfer.
                                        Call SendToClient(MessageCodes.VIDEOREQUESTRESPONSE, "DECLINED")
                                        DisplayMessage(Color.Black, "You Declined the Video Call.")
                                    End If

                                Case MessageCodes.VIDEOREQUESTRESPONSE
                                    If Not blnConnectionFullyInitialized Then
                                        Exit Select
                                    End If

                                    ' The requester opens its window and starts its own frame
                                    ' loop. ERROR, BUSY and any other answer reset the button
                                    ' text.
                                    If sMsgParameter = "ACCEPTED" Then
                                        blnFormWbcLoaded = True
                                        DisplayMessage(Color.Green, "(Video Call Transfer Accepted. Connection Being Established.)")
                                        DisplayMessage(Color.Black, "Please Wait, Data Transfer in Progress...")
                                        frmWbc = New frmWebcamShare()
                                        frmWbc.ChatWindow = Me
                                        frmWbc.Owner = Me
                                        frmWbc.Text = "Web Camming with: " & OtherSideNickName
                                        frmWbc.Show()

                                        Dim VideoDataThread As New System.Threading.Thread(AddressOf GetVideoData)
                                        VideoDataThread.TrySetApartmentState(ApartmentState.STA)
                                        VideoDataThread.Start()

                                    ElseIf sMsgParameter = "ERROR" Then
                                        DisplayMessage(Color.Orange, "(Video Call Transfer Not Initiated, Your Webcam is Unusable!)")
                                        VideoButton.Text = "StartCamming"
                                    ElseIf sMsgParameter = "BUSY" Then
                                        DisplayMessage(Color.Orange, "(Video Call Transfer was Busied.)")
                                        VideoButton.Text = "StartCamming"
                                    Else
                                        DisplayMessage(Color.Orange, "(Video Call Transfer was Declined.)")
                                        VideoButton.Text = "StartCamming"
                                    End If

                                    ' Re-enabled whatever the answer, since VideoButton_Click
                                    ' disabled it when the request went out.
                                    VideoButton.Enabled = True

                                Case MessageCodes.VIDEOSTOP
                                    ' Closing the window runs frmWbc_FormClosed, which clears
                                    ' blnFormWbcLoaded and sends VIDEOSTOP back. When that echo
                                    ' arrives at the side that stopped first, its flag is already
                                    ' False, so the exchange ends there.
                                    If blnConnectionFullyInitialized AndAlso blnFormWbcLoaded Then
                                        Call DisplayMessage(Color.Black, "Webcam Sharing has Stopped.")
                                        frmWbc.Close()
                                    End If

                                ' No action here. The data codes were handled on the reading
                                ' thread, and the group codes have no handling in this window.
                                Case MessageCodes.SCREENSHAREDATA

                                Case MessageCodes.SCREENSHAREDATANEXT

                                Case MessageCodes.VIDEODATA

                                Case MessageCodes.VIDEODATANEXT

                                Case MessageCodes.GROUPCHATREQUESTRESPONSE

                                Case MessageCodes.GROUPJOINREQUEST

                                Case MessageCodes.GROUPJOINREQUESTRESPONSE

                                Case MessageCodes.GROUPCHATMESSAGESENDREQUEST

                                Case MessageCodes.GROUPCHATMESSAGE

                                Case MessageCodes.GROUPLISTGETREQUEST

                                Case MessageCodes.GROUPLISTGETRESPONSE

                                Case MessageCodes.GROUPMEMBERLISTGETREQUEST

                                Case MessageCodes.GROUPMEMBERLISTGETREQUESTRESPONSE

                            End Select
                        Catch ex As Exception 'Catch Everything.
                            ChatUtilities.AppendLogEntry(ChatUtilities.Logging, "Problem in BackgroundWorker1_ProgressChanged Sub:" & ex.Message)
                        End Try
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Captures one webcam frame, encrypts it with this side's password and sends it as VIDEODATA.
    ''' When there is no image, a one-byte array keeps the pull loop alive.
    ''' </summary>
    Private Sub GetVideoData()
        Dim CamImage As Image = frmWbc.GetWebcamImage()
        If CamImage IsNot Nothing Then
            Dim BitMapObj As Byte() = AppHost._registry.ImageToBytes(CamImage)
            Dim encryptedBitMapObj As String = AppHost._cipher.Encrypt(BitMapObj, strMyEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1", True)
            Call SendToClient(MessageCodes.VIDEODATA, encryptedBitMapObj)
        Else
            ' noImage(0) declares one element, which is the length the receiving side checks for.
            Dim noImage(0) As Byte
            Dim encryptedBitMapObj As String = AppHost._cipher.Encrypt(noImage, strMyEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1", True)
            Call SendToClient(MessageCodes.VIDEODATA, encryptedBitMapObj)
        End If
    End Sub

    ''' <summary>
    ''' Runs on its own thread after the peer accepts. The file is read byte by byte into 8192-byte
    ''' chunks, each encrypted and sent, then the remainder, then DATAFILETRANSFERCOMPLETE.
    ''' </summary>
    Private Sub SendFile()

        ' A missing file sends nothing at all, not even DATAFILETRANSFERCOMPLETE.
        If File.Exists(strFilePathPlusName) Then
            blnSendingFile = True
            ChatUtilities.RunOnOwnThread(Me, Sub() SendFileButton.Enabled = False)
            Call DisplayMessage(Color.Black, "Please Wait, Data Transfer in Progress...")
            Dim lastBufferIndex As Long
            Dim dataBuffer As List(Of Byte)
            Dim fsFile As New FileStream(strFilePathPlusName, FileMode.Open, FileAccess.Read)
            dataBuffer = New List(Of Byte)
            lastBufferIndex = 0
            ' A 20000-byte file goes out as chunks ending at 8192 and 16384 bytes, followed by a
            ' final 3616-byte chunk.
            For bufferIndex As Long = 0 To fsFile.Length - 1
                dataBuffer.Add(fsFile.ReadByte)

                'Sending the data every 8192 bytes read.
                If dataBuffer.Count >= 8192 Then
                    Dim sendBuffer() As Byte = dataBuffer.ToArray
                    dataBuffer.Clear()

                    Dim encryptedFileBuffer As String = AppHost._cipher.Encrypt(sendBuffer, strMyEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1", True)
                    Call SendToClient(MessageCodes.DATAFILETRANSFER, encryptedFileBuffer)
                    lastBufferIndex = bufferIndex

                    ' bufferIndex is the index of the last byte in the chunk. For a 20000-byte
                    ' file the first chunk reports 8191 / 20000 * 100, about 41%.
                    Dim TotalPercentageComplete As Double = (bufferIndex / fsFile.Length) * 100
                    ChatUtilities.RunOnOwnThread(Me, Sub() StatusLabel.Text = "Sending File -> " & TotalPercentageComplete.ToString("0.##") & "%")
                End If
            Next

            'Send the last of the bytes.
            If dataBuffer.Count > 0 Then
                Dim sendBuffer() As Byte = dataBuffer.ToArray
                dataBuffer.Clear()

                Dim encryptedFileBuffer As String = AppHost._cipher.Encrypt(sendBuffer, strMyEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1", True)
                Call SendToClient(MessageCodes.DATAFILETRANSFER, encryptedFileBuffer)

                ' 100% is shown only when a remainder is sent. A file that is an exact multiple of
                ' 8192 bytes ends on its last loop report, just below 100.
                Dim TotalPercentageComplete As Double = 100
                ChatUtilities.RunOnOwnThread(Me, Sub() StatusLabel.Text = "Sending File -> " & TotalPercentageComplete.ToString("0.##") & "%")
            End If

            ' The file is closed before COMPLETE goes out. The receiver resets its state when that
            ' frame arrives.
            fsFile.Close()
            Call SendToClient(MessageCodes.DATAFILETRANSFERCOMPLETE, "Transfer File Completed Successfully.")
            ChatUtilities.RunOnOwnThread(Me, Sub()
                                                 StatusLabel.Text = String.Empty
                                                 SendFileButton.Enabled = True
                                             End Sub)
            blnSendingFile = False
            ' For an outgoing file this field holds the name SendFileXThread stored, so the
            ' completion line names the file just sent.
            Call DisplayMessage(Color.Black, "Transfer File: " & strFileNameBeingReceived & " Completed Successfully.")
        End If
    End Sub

    ''' <summary>
    ''' Sends the Rijndael init vector, salt and, for newer peers, the iteration count, each
    ''' RSA-encrypted. New values are drawn only when asked to, and then only while no transfer or
    ''' share is running, unless Forced. The current values are sent either way.
    ''' </summary>
    Public Sub SendRijndaelSetupInfo(Optional ByVal ChangeDetails As Boolean = False, Optional ByVal Forced As Boolean = False)

        'Whenever a filetransfer event is initiated this should be updated.
        If (ChangeDetails And (blnSendingFile = False) And (blnReceivingFile = False) And (blnSendingAudio = False) _
            And (frmSrcLoaded = False) And (blnFormWbcLoaded = False)) Or (ChangeDetails And Forced) Then
            ' BuildSeedString is called with (16, 0) for the vector and with (0,
            ' OtherSidePublicKeySize) for the salt.
            strRijndaelInitVector = ChatUtilities.BuildSeedString(16, 0)
            strRijndaelSalt = ChatUtilities.BuildSeedString(0, OtherSidePublicKeySize)
            Randomize()
            ' Peers older than build 44 never receive a count, so theirs stays at its current
            ' value and this side keeps its own unchanged.
            If OtherSideBuildNumber >= 44 Then
                intRijndaelIterations = ChatUtilities.RandomInRange(1000, 1500)
            End If
        End If

        'Encrypt them with the other person's public key before sending them.
        Dim encryptedInitVector As EncryptedPayload = RsaCrypto.EncryptText(strRijndaelInitVector, OtherSidePublicKey)
        Call SendToClient(MessageCodes.RIJNDAELINITVECTOR, encryptedInitVector.GetBase64())

        'Encrypt them with the other person's public key before sending them.
        Dim encryptedSalt As EncryptedPayload = RsaCrypto.EncryptText(strRijndaelSalt, OtherSidePublicKey)
        ' The peer enables its controls when this frame arrives, so it must follow the init
        ' vector.
        Call SendToClient(MessageCodes.RIJNDAELSALT, encryptedSalt.GetBase64())

        If OtherSideBuildNumber >= 44 Then
            Dim encryptedIterations As EncryptedPayload
            ' Build 50 is sent just the count, such as "1234". Build 60 gets "1234;" plus a seed,
            ' which the receiver's RIJNDAELITERATIONS case splits off.
            Dim MessageValue As String = intRijndaelIterations
            If OtherSideBuildNumber >= 59 Then
                MessageValue &= ";" & ChatUtilities.BuildSeedString(20, 0)
            End If
            encryptedIterations = RsaCrypto.EncryptText(MessageValue, OtherSidePublicKey)
            Call SendToClient(MessageCodes.RIJNDAELITERATIONS, encryptedIterations.GetBase64())
        End If

        Call Threading.Thread.Sleep(150) 'Need to let the Client process their data.
    End Sub

    ''' <summary>
    ''' Frames one message as ASCII text and blocks until it is written. It returns False on any
    ''' failure and clears blnChatClientConnectionStarted, so FormClosing won't try to send again.
    ''' It is called from the UI, reading and helper threads alike.
    ''' </summary>
    Private Function SendToClient(ByVal messageCode As MessageCodes, ByVal value As String) As Boolean
        Try
            If blnFormTDLoaded Then
                frmTD.DisplayMessage("SENDING:" & messageCode.ToString & ": " & value)
            End If
            ' The code's enum name is what the receiver feeds to Enum.Parse, so the names must
            ' match on both sides.
            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(messageCode.ToString & ChatUtilities.FieldSeparator & value & ChatUtilities.MessageTerminator)
            cTcp.GetStream.BeginWrite(byteData, 0, byteData.Length, AddressOf MyWriteCallBack, cTcp.GetStream).AsyncWaitHandle.WaitOne() 'Waits until written, so a notice sent before closing gets there.

            Return True
        Catch ex As Exception
            blnChatClientConnectionStarted = False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Lets callers that hold only the numeric code send a frame; the value is cast to MessageCodes
    ''' without checking it.
    ''' </summary>
    Public Function PublicSendMessage(ByVal Code As Integer, ByVal Value As String) As Boolean
        Return SendToClient(CType(Code, MessageCodes), Value)
    End Function

    ''' <summary>
    ''' Completes the BeginWrite. Errors are ignored here because SendToClient has already waited on
    ''' the write.
    ''' </summary>
    Public Sub MyWriteCallBack(ByVal ar As IAsyncResult)
        Try
            CType(ar.AsyncState, NetworkStream).EndWrite(ar)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs every 60 s while SetChatState has the timer on. The peer's ACK case does nothing with
    ''' the text.
    ''' </summary>
    Private Sub SendAck(ByVal sender As Object, ByVal e As System.EventArgs) Handles AckTimer.Tick
        Call SendToClient(MessageCodes.ACK, "Test Message Needed to Maintain Connection.")
    End Sub

    ''' <summary>
    ''' Each text change sends TYPING or, once the box is empty, TYPINGCANCEL. The peer advances its
    ''' indicator once per TYPING. Clearing the box after a send also fires this, which sends
    ''' TYPINGCANCEL.
    ''' </summary>
    Private Sub TypeStatus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MessageToSendBox.TextChanged
        If Not NoTypingCheckBox.Checked Then
            If MessageToSendBox.TextLength > 0 Then
                Call SendToClient(MessageCodes.TYPING, "Typing")
            Else
                Call SendToClient(MessageCodes.TYPINGCANCEL, "Not Typing")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sending runs on its own thread because GetEncryptedMessage may create a key pair and sleeps
    ''' 150 ms up to twice.
    ''' </summary>
    Private Sub SendMessageButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendMessageButton.Click
        Dim EnterThread As New System.Threading.Thread(AddressOf SendTypedMessage)
        EnterThread.TrySetApartmentState(ApartmentState.STA)
        EnterThread.Start()
    End Sub

    ''' <summary>
    ''' Reads MessageToSendBox from this helper thread, relying on the cross-thread check being
    ''' turned off in the Load handler.
    ''' </summary>
    Private Sub SendTypedMessage()
        ChatUtilities.RunOnOwnThread(Me, Sub() Me.SendMessageButton.Enabled = False)
        If MessageToSendBox.Text.Trim <> String.Empty Then
            ' An empty argument makes GetEncryptedMessage take the text from the box itself.
            Dim msg As String = GetEncryptedMessage(String.Empty)

            ' Only a successful send is echoed and cleared; a failed one disables the controls and
            ' marks the title.
            If SendToClient(MessageCodes.TEXT, msg) Then
                Call DisplayMessage(Color.Black, MessageToSendBox.Text)
                ChatUtilities.RunOnOwnThread(Me, AddressOf MessageToSendBox.Clear)
            Else 'Critical Failure
                Call SetChatState(False)
                ChatUtilities.RunOnOwnThread(Me, Sub() Me.Text += " (Disconnected)")
            End If
        End If
        ChatUtilities.RunOnOwnThread(Me, Sub() Me.SendMessageButton.Enabled = True)
    End Sub

    ''' <summary>
    ''' Runs on its own thread: new key pair, announce it, wait, then a forced new password and
    ''' forced new Rijndael values, which go out even during transfers.
    ''' </summary>
    Private Sub RegenerateKeys()

        ChatUtilities.RunOnOwnThread(Me, Sub() StatusLabel.Text = "Regenerating Keys...")

        MyKeyPair = Keypair.CreateNewKeys()
        Call SendToClient(MessageCodes.PUBLICKEYSET, MyKeyPair.Publickey)

        ' Gives the peer time to switch to the new public key before the next RSA-encrypted
        ' frames, which must be encrypted to it.
        Call Threading.Thread.Sleep(150) 'Need to let the Client process their data.

        Call SendNewRandomEncryptionPassword(True)
        ' Both arguments True satisfy the (ChangeDetails And Forced) half of the condition, so new
        ' values are drawn even mid-transfer.
        Call SendRijndaelSetupInfo(True, True)

        ChatUtilities.RunOnOwnThread(Me, Sub() StatusLabel.Text = String.Empty)

    End Sub

    ''' <summary>
    ''' Encrypts one chat message. When nothing else is running, each message gets a fresh key pair
    ''' and a fresh password. During a transfer or share, the current ones are reused so running
    ''' streams keep decrypting.
    ''' </summary>
    Public Function GetEncryptedMessage(Optional ByVal message As String = "") As String

        ' An empty argument means the text in the box, so an explicit empty string is never
        ' encrypted as such.
        If message = String.Empty Then
            message = MessageToSendBox.Text
        End If

        'Whenever a filetransfer event is initiated this should be updated.
        If (blnSendingFile = False) And (blnReceivingFile = False) And (blnSendingAudio = False) _
            And (frmSrcLoaded = False) And (blnFormWbcLoaded = False) Then
            ' Re-generate the key pair
            MyKeyPair = Keypair.CreateNewKeys()
            Call SendToClient(MessageCodes.PUBLICKEYSET, MyKeyPair.Publickey)
            Call Threading.Thread.Sleep(150) 'Need to let the Client process their data.
        End If

        ' Returns the fresh password when one was sent, otherwise the one already in use.
        Dim encryptionPassword As String = SendNewRandomEncryptionPassword(False)

        Return AppHost._cipher.Encrypt(message, encryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1")
    End Function

    ''' <summary>
    ''' And binds tighter than Or, so the condition reads (no transfer, audio, screen or webcam is
    ''' active) Or Forced. The new password is RSA-encrypted to the peer and sent, and stored only
    ''' after a 150 ms pause.
    ''' </summary>
    Public Function SendNewRandomEncryptionPassword(Optional ByVal Forced As Boolean = False) As String

        'Whenever a filetransfer event is initiated this should be updated.
        If (blnSendingFile = False) And (blnReceivingFile = False) And (blnSendingAudio = False) _
            And (frmSrcLoaded = False) And (blnFormWbcLoaded = False) Or Forced Then
            'Only send this string if we aren't doing anything important.

            Dim encryptedEncryptionPassToken As EncryptedPayload
            Dim myEncryPass As String = ChatUtilities.BuildSeedString(0, OtherSidePublicKeySize)
            encryptedEncryptionPassToken = RsaCrypto.EncryptText(myEncryPass, OtherSidePublicKey)
            Call SendToClient(MessageCodes.LASTENCRYPTIONKEY, encryptedEncryptionPassToken.GetBase64())
            Call Threading.Thread.Sleep(150) 'Need to let the Client process their data.

            ' Stored after the peer has had it, so this side starts using it only then.
            strMyEncryptionPassword = myEncryPass
            Return myEncryPass
        End If

        ' Busy and not forced: the current password is returned unchanged.
        Return strMyEncryptionPassword
    End Function

    ''' <summary>
    ''' Uses the peer's last password, not this side's, with the shared salt, vector and iteration
    ''' count.
    ''' </summary>
    Private Function DecryptMessageFromClient(ByVal message As String) As String
        Return AppHost._cipher.DecryptString(message, strLastEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1")
    End Function

    ''' <summary>
    ''' Appends a time-stamped, coloured line to ConversationBox and restores the caret in the input
    ''' box. It can be called from any thread, and display errors are swallowed so they can't break
    ''' the message handlers.
    ''' </summary>
    Public Sub DisplayMessage(ByVal clr As Color, ByVal msg As String)

        Try
            If InvokeRequired Then ChatUtilities.RunOnOwnThread(Me, Sub() DisplayMessage(clr, msg)) : Exit Sub
            ' Saved because the focus and caret move while the text is appended.
            Dim iOrigSelectionStart As Integer = MessageToSendBox.SelectionStart
            Dim iOrigSelectionLength As Integer = MessageToSendBox.SelectionLength

            ' If it's a new line...
            ConversationBox.SelectionStart = ConversationBox.TextLength

            ' Set the line color
            ConversationBox.SelectionColor = clr

            ' Add the received text
            ConversationBox.SelectedText = vbCrLf & "[" & Date.Now.ToShortTimeString & "] " & msg & vbCrLf

            ' Move the caret down one line (the focus moves only in the window that has it: a copy's windows share one)
            If ContainsFocus Then ConversationBox.Focus()
            ' Keeps the newest line in view.
            ConversationBox.ScrollToCaret()

            'Re-define the Original Selection Start, and the Length. Since we are changing the Focus.
            If ContainsFocus Then MessageToSendBox.Focus()
            MessageToSendBox.SelectionStart = iOrigSelectionStart
            MessageToSendBox.SelectionLength = iOrigSelectionLength
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Opens a clicked link only when it forms an absolute URI with an http, https or mailto
    ''' scheme. Anything else, or any error, shows a message box instead.
    ''' </summary>
    Private Sub WebLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles ConversationBox.LinkClicked
        ' Open the link in the default web browser
        Try
            Dim linkUri As Uri = Nothing
            If Not Uri.TryCreate(e.LinkText, UriKind.Absolute, linkUri) Then Uri.TryCreate("http://" & e.LinkText, UriKind.Absolute, linkUri)
            If linkUri IsNot Nothing AndAlso (linkUri.Scheme = Uri.UriSchemeHttp OrElse linkUri.Scheme = Uri.UriSchemeHttps OrElse linkUri.Scheme = Uri.UriSchemeMailto) Then
                Process.Start(linkUri.AbsoluteUri)
            Else
                MessageBox.Show("Unable to Open: " & e.LinkText, "Navigational Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("Unable to Open: " & e.LinkText, "Navigational Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' No response is expected. The peer plays a sound, may flash, and shows who poked it.
    ''' </summary>
    Private Sub btnSendPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSendPage.Click
        Call SendToClient(MessageCodes.PAGE, String.Empty)
        Call DisplayMessage(Color.Black, "You Poked: " & OtherSideNickName & ".")
    End Sub

    Private Sub frmChat_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        For Each owned As Form In OwnedForms ' closed with the chat, as Mono only hides them
            owned.Close()
        Next
        ' Sent only while the connection is marked started; SendToClient blocks until the write
        ' completes, so the notice is out before the socket closes.
        If blnChatClientConnectionStarted Then
            Call SendToClient(MessageCodes.DISCONNECTED, "Peer has Disconnected...")
        End If
        Try
            ' Closing the socket also ends the reader's blocking Read.
            If IsNothing(cTcp) = False Then cTcp.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Flashes the caption and taskbar button until the window is brought to the front. Count and
    ''' Timeout stay 0.
    ''' </summary>
    Private Sub FlashTaskBarItem(ByVal hWnd As IntPtr)

        Dim fwi As New FlashWindowInfo()
        ' Marshal.SizeOf gives the unmanaged size, which depends on pointer width: 20 bytes in a
        ' 32-bit process (five 4-byte fields).
        fwi.CbSize = Runtime.InteropServices.Marshal.SizeOf(fwi)
        fwi.WindowHandle = hWnd
        fwi.Flags = FLASHW_ALL Or FLASHW_TIMERNOFG
        FlashWindowEx(fwi)

    End Sub

    ''' <summary>
    ''' Setting Checked here raises the CheckedChanged handlers, which write the same values back to
    ''' settings.
    ''' </summary>
    Private Sub SetCheckBoxes(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Control.CheckForIllegalCrossThreadCalls = False 'This code is done on thread but still isn't thread safe.

        'Syncing Check Boxes.
        cbFlash.Checked = AppHost._settings.DoFlash
        cbMute.Checked = AppHost._settings.MuteSounds
        NoTypingCheckBox.Checked = AppHost._settings.NoTyping

    End Sub

    ''' <summary>
    ''' 20 s passed without a correct AUTHRESPONSE, so the connection is dropped.
    ''' </summary>
    Private Sub AuthTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AuthTimer.Tick
        AuthTimer.Enabled = False
        Call ChatUtilities.AppendLogEntry("AuthenticationLog", "Connection from " & ChatRemoteEndpoint.ToDisplayString() & " did not authenticate in time.")
        Me.Close()
    End Sub

    Private Sub ChangePasswordItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangePasswordItem.Click
        ' Only a peer that asked this side for Credentials can receive a password change. The
        ' request goes as "nickname|new password|email", RSA-encrypted.
        If strMyAuthType = authtype.Credentials Then
            Dim frmCMSP As frmChangeMyPassword = New frmChangeMyPassword()
            frmCMSP.Owner = Me
            If frmCMSP.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim ot As String = strMyNickName & ChatUtilities.FieldSeparator & frmCMSP.txtChangeSignupPassword.Text & ChatUtilities.FieldSeparator & frmCMSP.txtChangeSignupEmailAddress.Text
                Dim m As EncryptedPayload = RsaCrypto.EncryptText(ot, OtherSidePublicKey)
                Call SendToClient(MessageCodes.PASSWORDCHANGEREQUEST, m.GetBase64())
            End If
        Else
            MsgBox("We are not this Authentication type.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' The peer never answered the greeting, so the window gives up and closes.
    ''' </summary>
    Private Sub GreetingTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GreetingTimer.Tick
        GreetingTimer.Enabled = False
        Call ChatUtilities.AppendLogEntry(ChatUtilities.Logging, "Connection from " & ChatRemoteEndpoint.ToDisplayString() & " did not respond to the greeting in time.")
        Me.Close()

    End Sub

    Private Sub NewChatButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewChatButton.Click

        Dim frmSetupForm As New frmSetup
        ' The host option is turned off when AppHost._isStarted is already set.
        If AppHost._isStarted Then
            frmSetupForm.HostRadio.Enabled = False
        End If
        frmSetupForm.Show()

    End Sub

    Private Sub SetStatusButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetStatusButton.Click

        ' InputBox returns an empty string when cancelled, so cancelling or clearing the text
        ' leaves the status unchanged.
        Dim strNewStatus As String = InputBox("Please Enter the New Status in Which You Will Display To the Other Side!", String.Empty, AppHost._settings.MyStatus, Location.X, Location.Y)
        If strNewStatus <> String.Empty Then
            AppHost._settings.MyStatus = strNewStatus
            AppHost.CloseOpenForms()
        End If

    End Sub

    ''' <summary>
    ''' Sends the current status to the peer and echoes it, but only once the connection is
    ''' initialized; before that, nothing is sent.
    ''' </summary>
    Public Sub NewStatusCallback()
        If blnConnectionFullyInitialized = True Then
            Dim EncryptedMessage5 As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.MyStatus, OtherSidePublicKey)
            Call SendToClient(MessageCodes.STATUSCHANGE, EncryptedMessage5.GetBase64())
            Call DisplayMessage(Color.Black, "You Changed Your Status To: " & AppHost._settings.MyStatus)
        End If
    End Sub

    Private Sub cbFlash_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFlash.CheckedChanged
        AppHost._settings.DoFlash = cbFlash.Checked
    End Sub

    Private Sub cbMute_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbMute.CheckedChanged
        AppHost._settings.MuteSounds = cbMute.Checked
    End Sub

    ''' <summary>
    ''' The thread immediately re-invokes SendFileXThread on the window's thread, where the dialog
    ''' must run.
    ''' </summary>
    Private Sub SendFileButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendFileButton.Click
        Dim SendFileThread As New System.Threading.Thread(AddressOf SendFileXThread)
        SendFileThread.TrySetApartmentState(ApartmentState.STA)
        SendFileThread.Start()
    End Sub

    Private Sub SendFileXThread()
        ' The file dialog, like the rest of this window, belongs to the window's own thread.
        If InvokeRequired Then ChatUtilities.RunOnOwnThread(Me, AddressOf SendFileXThread) : Exit Sub

        ' Stays off until the peer answers the offer or the dialog is cancelled.
        SendFileButton.Enabled = False

        Dim ofdFileToSend As New OpenFileDialog
        ofdFileToSend.Filter = "All Files (*.*)|*.*|Executables (*.exe)|*.exe|Dynamic Libraries (*.dll)|*.dll"

        If ofdFileToSend.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The same field SendFile reads once the peer accepts; the file's size is taken now,
            ' for the offer.
            strFilePathPlusName = ofdFileToSend.FileName
            Dim fiCheck As FileInfo
            Dim iBytes As Long
            Dim encryptedFileObjectRequest As EncryptedPayload
            Dim sFileName As String = ofdFileToSend.SafeFileName
            strFileNameBeingReceived = sFileName
            fiCheck = New FileInfo(strFilePathPlusName)
            iBytes = fiCheck.Length
            ' Matches the "name|size" split in the receiver's TRANSFERFILEREQUEST case.
            Dim strFileRequest As String = sFileName & ChatUtilities.FieldSeparator & iBytes
            encryptedFileObjectRequest = RsaCrypto.EncryptText(strFileRequest, OtherSidePublicKey)
            Call SendToClient(MessageCodes.TRANSFERFILEREQUEST, encryptedFileObjectRequest.GetBase64())
            DisplayMessage(Color.Black, "You are requesting to send the File: " & sFileName)
        Else
            SendFileButton.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Called for each buffer snd records. It is encrypted with this side's password and sent. A
    ''' failure is logged and not rethrown, so recording carries on.
    ''' </summary>
    Private Sub SendAudio(ByVal buffer() As Byte) Handles snd.AudioDataAvailable

        Try
            Call SendToClient(MessageCodes.AUDIOTRANSFER, AppHost._cipher.Encrypt(buffer, strMyEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1", True))
        Catch ex As Exception
            ChatUtilities.AppendLogEntry("TrafficLog", "Audio Data Couldn't be Sent: " & ex.Message)
        End Try

    End Sub

    Private Sub VoiceButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VoiceButton.Click
        ' The button text doubles as the call state: "StartVoice" sends a request, anything else
        ' ends the current call on both sides.
        If VoiceButton.Text = "StartVoice" Then

            VoiceButton.Text = "Stop"
            'Initiating Microphone Record Request
            Call SendToClient(MessageCodes.AUDIOREQUEST, String.Empty)
            Call DisplayMessage(Color.Black, "You are requesting to send Audio.")
            ' Disabled until AUDIOREQUESTRESPONSE arrives and turns it back on.
            VoiceButton.Enabled = False

        Else
            'Trying to end the record request.
            Call SendToClient(MessageCodes.AUDIOTRANSFERSTOP, String.Empty)
            VoiceButton.Text = "StartVoice"
            'Microphone Based Data Sent Stopped
            snd.StopRecordMono()
            Call DisplayMessage(Color.Black, "You Stopped the Audio Transfer.")

            blnSendingAudio = False
            ' A fresh AudioPlayer for the next call; the WithEvents field moves the
            ' AudioDataAvailable handler to it.
            snd = New AudioPlayer
            StatusLabel.Text = String.Empty
        End If

    End Sub

    Private Sub ShareScreenButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShareScreenButton.Click
        ' Starting sends SCREENSHAREBEGIN and the first frame at once. Later frames go out only as
        ' the viewer answers each one with SCREENSHAREDATANEXT.
        If ShareScreenButton.Text = "StartScreenShare" Then
            Call SendToClient(MessageCodes.SCREENSHAREBEGIN, String.Empty)
            Call SendNewScreenShot()
            frmSrcLoaded = True
            ShareScreenButton.Text = "Stop"
        Else
            Call SendToClient(MessageCodes.SCREENSHARESTOP, String.Empty)
            frmSrcLoaded = False
            ShareScreenButton.Text = "StartScreenShare"
            frmScr.Close()
        End If
    End Sub

    ''' <summary>
    ''' Captures the screen, converts and encrypts it, and sends it as SCREENSHAREDATA. Any failure
    ''' is swallowed; with no frame sent, no SCREENSHAREDATANEXT comes back, so the chain stops.
    ''' </summary>
    Private Sub SendNewScreenShot()

        Try
            Dim ScreenImage As Bitmap = AppHost._registry.CaptureScreen()
            Dim ScreenBytes As Byte() = AppHost._registry.ImageToBytes(ScreenImage)
            Dim encryptedScreenBytes As String = AppHost._cipher.Encrypt(ScreenBytes, strMyEncryptionPassword, strRijndaelSalt, 256, intRijndaelIterations, strRijndaelInitVector, "SHA1", True)

            Call SendToClient(MessageCodes.SCREENSHAREDATA, encryptedScreenBytes)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Closing the viewer tells the sharer to stop and resets this side's flag and button.
    ''' </summary>
    Private Sub frmScr_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles frmScr.FormClosed
        Call SendToClient(MessageCodes.SCREENSHARESTOP, String.Empty)
        frmSrcLoaded = False
        ShareScreenButton.Text = "StartScreenShare"
    End Sub

    Private Sub VideoButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VideoButton.Click

        ' Starting needs a configured webcam (index 0 or more). The config dialog is offered when
        ' the index is -1, and the request is dropped if it doesn't leave a valid one.
        If VideoButton.Text = "StartCamming" Then

            If AppHost._settings.WebCamIndex = -1 Then
                Dim frmWC As New frmWebcamConfig()
                frmWC.Owner = Me
                If frmWC.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    If AppHost._settings.WebCamIndex < 0 Then Exit Sub
                Else
                    Exit Sub
                End If
            End If

            'Initiating Webcam Request
            Call SendToClient(MessageCodes.VIDEOREQUEST, String.Empty)
            VideoButton.Text = "Stop"
            ' Disabled until VIDEOREQUESTRESPONSE arrives and turns it back on.
            VideoButton.Enabled = False
            Call DisplayMessage(Color.Black, "You are requesting to send Video!.")

        Else

            ' Stopping only closes the window; frmWbc_FormClosed does the rest.
            frmWbc.Close()

        End If

    End Sub

    ''' <summary>
    ''' Tells the peer to stop and clears the flag, which also halts this side's VIDEODATA handling
    ''' and frame loop.
    ''' </summary>
    Private Sub frmWbc_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles frmWbc.FormClosed
        Call SendToClient(MessageCodes.VIDEOSTOP, String.Empty)
        VideoButton.Text = "StartCamming"
        blnFormWbcLoaded = False
    End Sub

    Private Sub RegenerateEncryptionItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RegenerateEncryptionItem.Click
        Dim RegenerateThread As New System.Threading.Thread(AddressOf RegenerateKeys)
        RegenerateThread.TrySetApartmentState(ApartmentState.STA)
        RegenerateThread.Start()
    End Sub

    Private Sub ViewTransmittedDataItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewTransmittedDataItem.Click

        ' The menu item toggles the viewer: an open viewer is closed; otherwise a confirmation is
        ' asked before a new one opens.
        If blnFormTDLoaded Then
            frmTD.Close()
        Else
            Dim MBR As System.Windows.Forms.DialogResult = MsgBox("Do you Have to View Raw Network Interface Data?  Use this at Your Own Risk!  We Advise Strongly that you Don't for a similar reason you don't password exploit!.", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question)
            If MBR = System.Windows.Forms.DialogResult.Yes Then
                frmTD = New frmTransmittedData()
                frmTD.Owner = Me
                frmTD.Show()
                ' Placed 3 pixels right of the chat window at the same height: a window at X 100
                ' and 500 wide puts the viewer at X 603.
                frmTD.Location = New System.Drawing.Point(Me.Location.X + Me.Width + 3, Me.Location.Y)
                frmTD.Height = Me.Height
                blnFormTDLoaded = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clearing the flag stops SendToClient and DoWork from logging to the closed viewer.
    ''' </summary>
    Private Sub frmTD_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles frmTD.FormClosing
        blnFormTDLoaded = False
    End Sub

    Private Sub NoTypingCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NoTypingCheckBox.CheckedChanged
        AppHost._settings.NoTyping = NoTypingCheckBox.Checked
    End Sub
End Class
