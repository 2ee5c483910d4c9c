Imports SecureIPChat

''' <summary>A host and a joiner's chat window over loopback, as two users see them.</summary>
Public Class ChatTests
    Implements IDisposable

    Public Sub New()
        AppHost._settings.RSAKeySize = 1024
        AppHost._settings.AuthType = String.Empty
        AppHost._settings.NickName = "host"
        AppHost._settings.MyStatus = String.Empty
        StartHost()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>Joins the running host as "guest"; returns the guest's and the host's chat windows.</summary>
    Friend Shared Function Connect() As frmChat()
        Dim guest As frmChat = OpenForm(Function() New frmChat("127.0.0.1", "guest"))
        Dim host As frmChat = WaitForForm(Of frmChat)(Function(f) f IsNot guest)
        WaitUntil(Function() guest.Text = "Chat with: host" AndAlso host.Text = "Chat with: guest", "both sides to know each other")
        ' Tall windows: under Mono a conversation box that scrolls while other windows' threads read
        ' X events can wait forever for its scroll to be drawn.
        OnUi(guest, Sub() guest.Height = 900)
        OnUi(host, Sub() host.Height = 900)
        Threading.Thread.Sleep(2000) ' the host sends its cipher settings twice after the hand-over
        Return {guest, host}
    End Function

    Friend Shared Sub Send(ByVal from As frmChat, ByVal text As String)
        SetText(from.MessageToSendBox, text)
        Click(from.SendMessageButton)
    End Sub

    <Fact>
    Public Sub ChatBothWaysWithTypingPokeStatusAndDisconnect()
        Dim chat As frmChat() = Connect()
        Dim guest As frmChat = chat(0), host As frmChat = chat(1)

        Send(guest, "hello host")
        WaitUntil(Function() host.ConversationBox.Text.Contains("hello host"), "text at the host")
        Send(host, "hello guest")
        WaitUntil(Function() guest.ConversationBox.Text.Contains("hello guest"), "text at the guest")

        SetText(guest.MessageToSendBox, "typ")
        WaitUntil(Function() host.StatusLabel.Text.StartsWith("Typing: "), "typing notice")

        Click(guest.btnSendPage)
        WaitUntil(Function() host.ConversationBox.Text.Contains("You were Poked by: guest."), "poke")

        AppHost._settings.MyStatus = "away"
        AppHost.CloseOpenForms()
        WaitUntil(Function() guest.ConversationBox.Text.Contains("host has Changed Their Status to: away"), "status at the guest")
        Assert.True(host.Visible)

        OnUi(guest, Sub() guest.Close())
        WaitUntil(Function() host.Text.EndsWith("(Disconnected)") AndAlso host.ConversationBox.Text.Contains("Peer has Disconnected..."), "disconnect notice")
    End Sub

End Class
