Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Threading
Imports ChatUtilities

''' <summary>
''' Runs one outgoing direct voice call as an ApplicationContext. The constructor shows the call
''' window and starts BackgroundWorker1. Its DoWork connects, reads terminator-delimited frames and
''' answers the key exchange, authentication and audio messages. Work that needs the window goes
''' either to ProgressChanged through numeric progress codes or through RunOnOwnThread. Outgoing
''' audio comes from snd's AudioDataAvailable event, and closing frmCall tells the partner the call
''' ended and closes the socket.
''' </summary>
Public NotInheritable Class ChatSession
    Inherits ApplicationContext

    ''' <summary>
    ''' Target host passed to the constructor and used only by Client.Connect in DoWork.
    ''' </summary>
    Private hostAddress As String = String.Empty
    ''' <summary>
    ''' Created in DoWork only while still Nothing; SendMessage and Disconnect both read it, and
    ''' SendMessage returns False while it is Nothing.
    ''' </summary>
    Public Client As TcpClient = Nothing
    Private remoteEndpoint As SocketHelper.HostEndpoint
    ''' <summary>
    ''' Controls the read loop in DoWork. It is cleared by a failed connect, a zero-byte read, a
    ''' read or parse error, AUDIOTRANSFERSTOP, a refused key challenge and FormClosing. The loop
    ''' checks it only between reads, so a blocked Read ends only when the socket is closed.
    ''' </summary>
    Private keepReading As Boolean = True
    ''' <summary>
    ''' Set when NICKNAMESET arrives; until then AUDIOREQUESTRESPONSE frames are ignored.
    ''' </summary>
    Private ConnectionEstablished As Boolean = False
    ''' <summary>
    ''' Runs the connect-and-read loop off the window's thread; WorkerReportsProgress is enabled in
    ''' the constructor so ReportProgress can carry status codes and raw frames to ProgressChanged.
    ''' </summary>
    Dim WithEvents BackgroundWorker1 As New BackgroundWorker
    ''' <summary>
    ''' Incoming decrypted audio is passed to its WriteData; its AudioDataAvailable event is handled
    ''' by snd_AudioDataAvailable, which encrypts and sends each chunk.
    ''' </summary>
    Private WithEvents snd As New AudioPlayer
    ''' <summary>
    ''' Call window; its FormClosing handler ends the call, and RunWorkerCompleted closes it when
    ''' the read loop finishes.
    ''' </summary>
    Dim WithEvents frmCall As frmDirectVoiceCall
    ''' <summary>
    ''' My Keys for this session
    ''' </summary>
    ''' <remarks></remarks>
    Private MyKeys As Keypair

    ''' <summary>
    ''' Key used to encrypt last encryption key
    ''' </summary>
    ''' <remarks></remarks>
    Private partnerPublicKey As String = String.Empty
    ''' <summary>
    ''' Length of the session encryption key string
    ''' </summary>
    ''' <remarks></remarks>
    Private partnerKeySize As Integer = 2048

    ''' <summary>
    ''' Build number the partner sends as the fourth GREETING field. It stays 44 when that field is
    ''' missing, but a non-numeric field leaves it 0 because Integer.TryParse writes zero on
    ''' failure.
    ''' </summary>
    Private foreignBuildNumber As Integer = 44
    ''' <summary>
    ''' Salt that is used to add entropy to key during generation
    ''' </summary>
    ''' <remarks></remarks>
    Private foreignRijndaelEncryptionSalt As String = "SALT_PLACEHOLDER"
    ''' <summary>
    ''' Initilization Vector Used by Rijndael
    ''' </summary>
    ''' <remarks></remarks>
    Private foreignRijndaelInitVector As String = "IV_PLACEHOLDER16"
    ''' <summary>
    ''' Rijndael Key Generation iterations, the product of this
    ''' value and the length of the key is the number of 
    ''' randomization factors that is used to generate the key
    ''' </summary>
    ''' <remarks></remarks>
    Private foreignRijndaelIterations As Integer = 1000
    ''' <summary>
    ''' The last encryption key used by us
    ''' </summary>
    ''' <remarks></remarks>
    Private myLastSFCryptingKey As String = String.Empty
    ''' <summary>
    ''' The last encryption key used by the partner
    ''' </summary>
    ''' <remarks></remarks>
    Private foreignLastSFCryptingKey As String = String.Empty
    ''' <summary>
    ''' Partner's nickname, RSA-decrypted from NICKNAMESET and used in the window title and status
    ''' labels.
    ''' </summary>
    Public Nickname As String = String.Empty
    Private lastAskedAuth As String = String.Empty
    ''' <summary>
    ''' Set when the partner answers an audio request with ACCEPT; AUDIOTRANSFER frames are dropped
    ''' until then.
    ''' </summary>
    Dim audioAccepted As Boolean = False
    ''' <summary>
    ''' Running count of decrypted incoming audio bytes.
    ''' </summary>
    Dim totalBytes As Integer = 0

    ''' <summary>
    ''' Shows the call window before any network work, then starts the worker, so the constructor
    ''' returns while the connection is still being made.
    ''' </summary>
    Public Sub New(ByVal ip As String)
        frmCall = New frmDirectVoiceCall(ip)
        frmCall.CallStateLabel.Text = "Calling"
        frmCall.Show()
        Me.hostAddress = ip
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.RunWorkerAsync()
    End Sub
    ''' <summary>
    ''' Connects if needed, then reads from the stream into a growing string and cuts it into frames
    ''' at MessageTerminator. Each frame is a code, FieldSeparator and fields; the code selects a
    ''' MessageCodes case that updates key material, answers the partner or reports a progress code.
    ''' Every frame is then reported with code 0 so ProgressChanged can handle cases that need a
    ''' dialog. Any exception inside the loop ends the session.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            If Client Is Nothing Then
                Try
                    'Generating each user security keys
                    MyKeys = Keypair.CreateNewKeys
                    'Connecting to the desired ip and port number
                    Client = New TcpClient
                    ' Uses the configured port. A failure leaves Client constructed but
                    ' unconnected, so the Connected check below skips the loop, and progress code
                    ' -2 labels the call "Connection Refused".
                    Client.Connect(hostAddress, AppHost._settings.PortNumber)
                Catch ex As Exception
                    keepReading = False
                    BackgroundWorker1.ReportProgress(-2)
                End Try
            End If
            If Not IsNothing(Client) AndAlso Client.Connected Then
                Dim myMes As String
                'Sending id password
                BackgroundWorker1.ReportProgress(1)
                ' Resolves the partner's address and port through SocketHelper's reflection
                ' lookup.
                remoteEndpoint = SocketHelper.GetRemoteEndpoint(Client)
                'Receive the response from the server
                Dim buffer(1024) As Byte
                ' Carries unterminated text between reads so a frame split across two reads is
                ' completed by the next one.
                Dim message As String = String.Empty
                While keepReading
                    Try
                        ' Blocks until data arrives; 0 means the partner closed the connection.
                        Dim byteCount As Integer = Client.GetStream.Read(buffer, 0, buffer.Length)
                        If byteCount > 0 Then
                            ' ASCII decoding turns any byte above 127 into '?', so frames must
                            ' stay within ASCII, which base64 payloads do.
                            message += System.Text.Encoding.ASCII.GetString(buffer, 0, byteCount)
                            ' Example: if message holds a full frame, the terminator, then "GREE",
                            ' the loop handles the full frame and removes it with its terminator.
                            ' It then finds no further terminator and leaves "GREE" for the next
                            ' read to complete.
                            Dim index As Integer = message.IndexOf(MessageTerminator)
                            Do Until index = -1
                                'remove each command from the message
                                Dim received As String = message.Substring(0, index)
                                ' CChar keeps only the first character of FieldSeparator. A frame
                                ' with no separator makes message_Split(1) throw, and the Catch
                                ' below closes the session.
                                Dim message_Split() As String = received.Split(CChar(FieldSeparator))
                                Dim code As String = message_Split(0)
                                Dim content As String = message_Split(1)
                                ' ToUpper makes the code match regardless of case. A code that is
                                ' not a MessageCodes name throws ArgumentException, which also
                                ' ends the session, while a known code with no case here is only
                                ' reported below.
                                Select Case CType([Enum].Parse(GetType(MessageCodes), code.ToUpper), MessageCodes)
                                    ' Fields are the partner's public key, its key size and an
                                    ' optional build number. The reply carries our public key,
                                    ' port, client version and a trailing 1. partnerPublicKey must
                                    ' be set here before NICKNAMESET, which encrypts with it.
                                    Case MessageCodes.GREETING
                                        Dim publicKey As String = message_Split(1)
                                        Dim keySize As Integer = CInt(message_Split(2))
                                        partnerPublicKey = publicKey
                                        partnerKeySize = keySize
                                        Try
                                            Dim foreignBuild As String = message_Split(3)
                                            Integer.TryParse(foreignBuild, foreignBuildNumber)
                                        Catch ex As Exception
                                            foreignBuildNumber = 44
                                        End Try
                                        myMes = MyKeys.Publickey & FieldSeparator & AppHost._settings.PortNumber & FieldSeparator & AppHost._settings.GetClientVersion() & FieldSeparator & 1
                                        SendMessage(MessageCodes.GREETINGRESPONSE, myMes)
                                    ' Order matters. The nickname is decrypted with our private
                                    ' key, then our nickname and optional status are encrypted
                                    ' with the partner key from GREETING. Only after that does
                                    ' GenerateEncryptionKey send our session key.
                                    Case MessageCodes.NICKNAMESET
                                        ConnectionEstablished = True
                                        Dim rms As EncryptedPayload = RsaCrypto.DecryptData(Convert.FromBase64String(content), MyKeys.PrivateKey)
                                        Nickname = rms.GetText
                                        ' This handler runs on the worker thread, so window
                                        ' changes go through RunOnOwnThread.
                                        RunOnOwnThread(frmCall, Sub()
                                                                    frmCall.Text = "ESS-Secure Direct Call with " & Nickname
                                                                    frmCall.CallStateLabel.Text = "Call Accepted"
                                                                End Sub)
                                        Dim ams As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.NickName, partnerPublicKey)
                                        SendMessage(MessageCodes.NICKNAMESETRESPONSE, ams.GetBase64)
                                        If AppHost._settings.myStatus <> String.Empty Then
                                            Dim smsg As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.myStatus, partnerPublicKey)
                                            SendMessage(MessageCodes.STATUSCHANGE, smsg.GetBase64)
                                        End If

                                        GenerateEncryptionKey()
                                    ' Replaces the partner key with the raw content, which is not
                                    ' RSA-decrypted like the other key fields.
                                    Case MessageCodes.PUBLICKEYSET
                                        'From the server, told me his public key
                                        partnerPublicKey = content

                                    ' The partner's session key, RSA-decrypted with our private
                                    ' key; AUDIOTRANSFER decrypts incoming audio with it.
                                    Case MessageCodes.LASTENCRYPTIONKEY
                                        Dim msg() As Byte = Convert.FromBase64String(content)
                                        Dim rms As EncryptedPayload = RsaCrypto.DecryptData(msg, MyKeys.PrivateKey)
                                        foreignLastSFCryptingKey = rms.GetText

                                    ' The IV, salt and iterations received here are used in both
                                    ' directions: to decrypt incoming audio and, with our own key,
                                    ' to encrypt outgoing audio in snd_AudioDataAvailable.
                                    Case MessageCodes.RIJNDAELINITVECTOR
                                        Dim msg() As Byte = Convert.FromBase64String(content)
                                        Dim rms As EncryptedPayload = RsaCrypto.DecryptData(msg, MyKeys.PrivateKey)
                                        foreignRijndaelInitVector = rms.GetText
                                    Case MessageCodes.RIJNDAELSALT
                                        Dim msg() As Byte = Convert.FromBase64String(content)
                                        Dim rms As EncryptedPayload = RsaCrypto.DecryptData(msg, MyKeys.PrivateKey)
                                        foreignRijndaelEncryptionSalt = rms.GetText
                                    ' Takes the text before the first ';' and falls back to the
                                    ' whole text. Example: "1000;x" gives 1000, while "abc" fails
                                    ' both parses and leaves 0.
                                    Case MessageCodes.RIJNDAELITERATIONS
                                        Dim msg() As Byte = Convert.FromBase64String(content)
                                        Dim rms As EncryptedPayload = RsaCrypto.DecryptData(msg, MyKeys.PrivateKey)
                                        If Integer.TryParse(rms.GetText.Split(";"c)(0), foreignRijndaelIterations) = False Then
                                            Integer.TryParse(rms.GetText, foreignRijndaelIterations)
                                        End If
                                    ' Content names the auth type. Both types need a stored
                                    ' UserPassword and send it RSA-encrypted with the partner key
                                    ' as AUTHRESPONSE.
                                    Case MessageCodes.AUTHREQUEST
                                        RunOnOwnThread(frmCall, Sub() frmCall.CallStateLabel.Text = "ESS-Secure Password Chat with ")
                                        Select Case content
                                            Case authtype.Password
                                                lastAskedAuth = authtype.Password
                                                If AppHost._settings.UserPassword = String.Empty Then
                                                    MsgBoxOn(frmCall, "Partner requesting authentication via PublicKey, please enter password by opening ESS-Secure and considering that user as trusted friend.", MsgBoxStyle.Exclamation)
                                                    ' Without a password the application exits, and Exit
                                                    ' Select skips sending any AUTHRESPONSE.
                                                    Application.Exit()
                                                    Exit Select
                                                End If
                                                Dim ams As EncryptedPayload = RsaCrypto.EncryptText(AppHost._settings.UserPassword, partnerPublicKey)
                                                SendMessage(MessageCodes.AUTHRESPONSE, ams.GetBase64)
                                            Case authtype.Credentials
                                                lastAskedAuth = authtype.Credentials
                                                If AppHost._settings.UserPassword = String.Empty Then
                                                    MsgBoxOn(frmCall, "Partner requesting authentication via Password, please enter password by clicking Settings->Global Settings->Secure Password and assign a password.", MsgBoxStyle.Exclamation)
                                                    Application.Exit()
                                                    Exit Select
                                                End If


                                                ' Nickname and password are joined by FieldSeparator
                                                ' inside the encrypted payload, so the receiver can
                                                ' split them the same way frames are split.
                                                Dim sharedAuth As String = AppHost._settings.NickName & FieldSeparator & AppHost._settings.UserPassword
                                                Dim rms As EncryptedPayload = RsaCrypto.EncryptText(sharedAuth, partnerPublicKey)
                                                SendMessage(MessageCodes.AUTHRESPONSE, rms.GetBase64)
                                            ' An unrecognized type is refused with a DISCONNECTED
                                            ' frame carrying the reason; the read loop keeps
                                            ' running.
                                            Case Else
                                                MsgBoxOn(frmCall, "Partner is using an unknown validation method to secure communication.", MsgBoxStyle.Critical)
                                                SendMessage(MessageCodes.DISCONNECTED, "Unable to establish secure communication")
                                        End Select

                                    ' Ignored before NICKNAMESET. ACCEPT reports 8, which starts
                                    ' recording, and enables incoming audio; DENIED reports -4;
                                    ' any other reply reports -1.
                                    Case MessageCodes.AUDIOREQUESTRESPONSE
                                        If ConnectionEstablished = False Then Exit Select
                                        If content = "ACCEPT" Then
                                            Me.BackgroundWorker1.ReportProgress(8)
                                            audioAccepted = True
                                        ElseIf content = "DENIED" Then
                                            Me.BackgroundWorker1.ReportProgress(-4)
                                        Else
                                            Me.BackgroundWorker1.ReportProgress(-1)
                                        End If
                                        Exit Select
                                    ' Each chunk is decrypted with the partner's session key,
                                    ' salt, IV and iterations; a chunk that fails is logged and
                                    ' dropped without ending the call.
                                    Case MessageCodes.AUDIOTRANSFER
                                        Try
                                            If audioAccepted = True Then
                                                ' Key size 256 and the final text argument match the
                                                ' Encrypt call in snd_AudioDataAvailable; both sides
                                                ' must use the same values for chunks to decrypt.
                                                Dim t As Byte() = AppHost._cipher.DecryptToBytes(content, foreignLastSFCryptingKey, foreignRijndaelEncryptionSalt, 256, foreignRijndaelIterations, foreignRijndaelInitVector, "Private Call It worked")
                                                totalBytes += t.Length
                                                snd.WriteData(t)
                                            End If
                                        Catch ex As Exception
                                            AppendLogEntry(Logging, "ERROR in audio" & ex.Message)
                                        End Try
                                    ' Partner hung up: the socket is closed and the loop stops,
                                    ' which leads to RunWorkerCompleted closing the window.
                                    Case MessageCodes.AUDIOTRANSFERSTOP
                                        Me.BackgroundWorker1.ReportProgress(-5)
                                        Disconnect()
                                        keepReading = False
                                    ' Only informs the user; the loop continues until the partner
                                    ' closes the socket and Read returns 0 or throws.
                                    Case MessageCodes.DISCONNECTED
                                        RunOnOwnThread(frmCall, Sub() frmCall.CallStateLabel.Text = "Disconnected: " & content)
                                        MsgBoxOn(frmCall, "Disconnected: " & content, MsgBoxStyle.Exclamation) 'told before the host closes the connection, which closes the call window
                                End Select

                                ' Every frame, whether handled above or not, is passed to
                                ' ProgressChanged. Only PUBLICKEYAUTHCHALLENGE is acted on there,
                                ' since it may show a modal dialog.
                                Me.BackgroundWorker1.ReportProgress(0, received)
                                'remove the command from the buffer
                                message = message.Remove(0, index + MessageTerminator.Length)
                                ' Searches again from the start because the handled frame was
                                ' removed; the loop ends when no complete frame remains.
                                index = message.IndexOf(MessageTerminator)
                            Loop
                        Else
                            'the other side has closed the connection
                            keepReading = False
                        End If
                    Catch ex As Exception
                        ' A single malformed frame or a socket error ends the read loop and closes
                        ' the connection.
                        keepReading = False
                        AppendLogEntry(Logging, "ERROR" & ex.Message)
                        Disconnect()
                    End Try
                End While
            End If
        Catch ex As Exception
            ' Catches errors outside the loop, such as the endpoint lookup failing, and labels the
            ' call "Connection Refused".
            keepReading = False
            BackgroundWorker1.ReportProgress(-2)
        End Try
    End Sub
    ''' <summary>
    ''' Maps progress codes to window changes: negative codes are failure or end states, 8 starts
    ''' the call, and 0 carries a raw frame in UserState that is parsed again here.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Select Case e.ProgressPercentage
            Case -3
                Application.Exit()
            Case -2
                frmCall.CallStateLabel.Text = "Connection Refused"
            Case -1
                frmCall.CallStateLabel.Text = Nickname & " didn't receive your request"
            Case -4
                frmCall.CallStateLabel.Text = Nickname & " denied your request."
            Case -5
                frmCall.CallStateLabel.Text = Nickname & " ended the call."
                ' Code -5 comes from AUDIOTRANSFERSTOP.
                frmCall.blnCountTime = False
            Case 8
                frmCall.blnCountTime = True
                ' Code 8 follows an ACCEPT reply; starting recording begins the AudioDataAvailable
                ' events that send our audio.
                snd.RecordMonoSound()
            Case 0
                Dim aSplitReceived() As String
                Dim tmpMessageReceived As String = CStr(e.UserState)
                Dim tmpCode As String
                Dim tmpContent As String
                'Searching the command and the content for each auth_msg
                aSplitReceived = tmpMessageReceived.Split(CChar(FieldSeparator))
                tmpCode = aSplitReceived(0)
                tmpContent = aSplitReceived(1)
                'Verifying the command received from the server and react
                Dim msgCmd As MessageCodes = CType([Enum].Parse(GetType(MessageCodes), tmpCode.ToUpper), MessageCodes)
                Select Case msgCmd

                    ' Proves possession of a private key: the challenge is RSA-decrypted with it,
                    ' and the plain text is sent back encrypted with the partner's public key. The
                    ' key comes from the configured file if that file exists, otherwise from a
                    ' dialog.
                    Case MessageCodes.PUBLICKEYAUTHCHALLENGE
                        'Determine Key according to account_information
                        Dim cryptedChallenge() As Byte = Convert.FromBase64String(aSplitReceived(1))
                        Dim decryptedChallenge As String = String.Empty
                        Dim privateKey As String = String.Empty
                        Dim keyAcquired As Boolean = False
                        If AppHost._settings.PrivateKeyFilePath <> String.Empty Then
                            If IO.File.Exists(AppHost._settings.PrivateKeyFilePath) Then
                                privateKey = My.Computer.FileSystem.ReadAllText(AppHost._settings.PrivateKeyFilePath)
                                keyAcquired = True
                                ' A readable configured key file skips the dialog.
                                GoTo CryptStart
                            End If
                        End If
' Reached directly when no key file is available, or from the Catch below after a decryption
' failure. A wrong key therefore asks again until decryption works or the user cancels.
AskForKeyFile:
                        Dim newKeyDiag As New frmPublicKeyAuth
                        newKeyDiag.Owner = frmCall
                        If newKeyDiag.ShowDialog = Windows.Forms.DialogResult.OK Then
                            privateKey = newKeyDiag.KeyTextBox.Text
                            keyAcquired = True
                        Else
                            ' Cancelling sends an encrypted refusal as the challenge response,
                            ' then closes the socket and stops the loop.
                            Dim refusal As EncryptedPayload = RsaCrypto.EncryptText("I refused to validate you my identity because i don't know who you are.", partnerPublicKey)
                            SendMessage(MessageCodes.PUBLICKEYAUTHCHALLENGERESPONSE, refusal.GetBase64)
                            Disconnect()
                            keepReading = False
                            frmCall.CallStateLabel.Text = "Call Refused from User"
                        End If
CryptStart:
                        ' False only after cancelling, in which case nothing more is sent.
                        If keyAcquired Then
                            Try
                                Dim decryptedPayload As EncryptedPayload = RsaCrypto.DecryptData(cryptedChallenge, privateKey)
                                decryptedChallenge = decryptedPayload.GetText
                                Dim cryptedAnswer As EncryptedPayload = RsaCrypto.EncryptText(decryptedChallenge, partnerPublicKey)
                                SendMessage(MessageCodes.PUBLICKEYAUTHCHALLENGERESPONSE, cryptedAnswer.GetBase64)
                            Catch ex As Exception
                                MsgBox("message was not able to be decrypted by specified public key; please recheck the key and try again.", MsgBoxStyle.Exclamation)
                                keyAcquired = False
                                ' Clears keyAcquired and returns to the dialog for another key.
                                GoTo AskForKeyFile
                            End Try
                        End If
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Raised once DoWork returns for any reason, including a refused connection.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Closed as a user closes it: its FormClosing ends the call.
        frmCall.Close()
    End Sub

    ''' <summary>
    ''' Frames a message as the code name, FieldSeparator, the text and MessageTerminator,
    ''' ASCII-encoded, and starts an asynchronous write. True means the write was started, not
    ''' delivered. Any exception, including one from a Nothing or closed Client, gives False.
    ''' </summary>
    Private Function SendMessage(ByVal command As MessageCodes, ByVal message As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command.ToString & FieldSeparator & message & MessageTerminator)
            ' The stream is passed as state so CallBack can call EndWrite on it.
            Client.GetStream().BeginWrite(msg, 0, msg.Length, AddressOf CallBack, Client.GetStream())
            result = True
        Catch ex As Exception
            Return False
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Completes the write started in SendMessage; failures are discarded, so a lost frame is not
    ''' reported.
    ''' </summary>
    Private Sub CallBack(ByVal ar As IAsyncResult)
        Try
            Dim SendData As NetworkStream = DirectCast(ar.AsyncState, NetworkStream)
            SendData.EndWrite(ar)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Closes the socket, which makes a pending Read in DoWork return or throw. Exceptions are
    ''' discarded, and Client is not reset to Nothing.
    ''' </summary>
    Public Sub Disconnect()
        Try
            If Not IsNothing(Client) Then
                Client.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds a key string from BuildSeedString with the partner's key size and sends it
    ''' RSA-encrypted as LASTENCRYPTIONKEY. It then waits 150 ms on the calling thread and stores
    ''' the string as the key for outgoing audio.
    ''' </summary>
    Public Function GenerateEncryptionKey() As String
        Dim tmpkey As String = BuildSeedString(0, partnerKeySize)
        Dim am As EncryptedPayload = RsaCrypto.EncryptText(tmpkey, partnerPublicKey)
        SendMessage(MessageCodes.LASTENCRYPTIONKEY, am.GetBase64)
        System.Threading.Thread.Sleep(150)
        myLastSFCryptingKey = tmpkey
        Return tmpkey
    End Function
    ''' <summary>
    ''' Encrypts each recorded chunk with our session key and the partner's salt, IV and iterations,
    ''' then sends it as AUDIOTRANSFER; an encryption failure is logged and the chunk dropped.
    ''' </summary>
    Private Sub snd_AudioDataAvailable(ByVal msg As Byte()) Handles snd.AudioDataAvailable
        Try
            Dim encryptedAudio As String = CStr(AppHost._cipher.Encrypt(msg, myLastSFCryptingKey, foreignRijndaelEncryptionSalt, 256, foreignRijndaelIterations, foreignRijndaelInitVector, "Private Call It worked", True))
            SendMessage(MessageCodes.AUDIOTRANSFER, encryptedAudio)
        Catch ex As Exception
            AppendLogEntry(Logging, "ERROR could not encrypt" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs for any close of the call window, including the one from RunWorkerCompleted. The stop
    ''' and disconnect frames are started before Disconnect closes the socket; if the socket is
    ''' already closed, SendMessage just returns False.
    ''' </summary>
    Private Sub frmDirectVoiceCall_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles frmCall.FormClosing
        SendMessage(MessageCodes.AUDIOTRANSFERSTOP, String.Empty)
        SendMessage(MessageCodes.DISCONNECTED, String.Empty)
        snd.StopRecordMono()
        keepReading = False
        Disconnect()
    End Sub
End Class
