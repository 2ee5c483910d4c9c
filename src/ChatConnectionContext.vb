Public NotInheritable Class ChatConnectionContext
    Inherits ApplicationContext

    Public _client As Net.Sockets.TcpClient = Nothing
    Private _remoteEndpoint As SocketHelper.HostEndpoint
    Friend WithEvents BackgroundWorker1 As ComponentModel.BackgroundWorker = New ComponentModel.BackgroundWorker()
    Private _firstMessage As Boolean = True
    Private _authenticated As Boolean = False
    Private _keypair As SecureIPChat.Keypair
    Private _remotePublicKey As String = String.Empty
    Private _keySize As Integer = 2048
    Private _keyLength As Integer = 44
    Private _initVector As String = StringLookup.GetString(-930268462)
    Private _saltValue As String = StringLookup.GetString(-930268519)
    Private _iterations As Integer = 1000
    Private _password As String = String.Empty
    Private _nickname As String = String.Empty
    Friend WithEvents tmrAuthTimeout As Timer = New Timer()
    Friend WithEvents tmrGreetingTimeout As Timer = New Timer()
    Private _receiveBuffer As String = String.Empty
    Private _status As ChatUtilities.ConnectionState = ChatUtilities.ConnectionState.Disconnected
    Public _statusText As String = String.Empty
    Private _chatWindow As SecureIPChat.frmChat
    Friend WithEvents snd As AudioPlayer = New AudioPlayer()
    Private _inCall As Boolean = False
    Private _callCounter As Integer = 0
    Friend WithEvents frmCall As SecureIPChat.frmDirectVoiceCall
    Private _fileName As String = String.Empty

    Public Sub New()
        BackgroundWorker1.WorkerReportsProgress = True
    End Sub

    Public Sub New(ByVal client As Net.Sockets.TcpClient)
        BackgroundWorker1.WorkerReportsProgress = True
        _client = client
        BackgroundWorker1.RunWorkerAsync()
        frmCall = New SecureIPChat.frmDirectVoiceCall()
    End Sub

End Class
