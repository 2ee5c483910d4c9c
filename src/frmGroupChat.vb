Public Class frmGroupChat

    ''' <summary>
    ''' Raised by Send when no group is set (the chat room client); the handler sends the text,
    ''' clears MessageTextBox and enables SendButton again itself.
    ''' </summary>
    Public Event SendMessage(ByVal text As String)

    Private _currentGroup As Group = Nothing

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' The handle is made on the creating thread now, so that messages arriving on the reader
        ' thread before the window is first shown can be marshalled to it (InvokeRequired is only
        ' reliable once a handle exists).
        Me.CreateHandle()
    End Sub

    ''' <summary>
    ''' The host's room shown by "View Chat Window". When set, the window shows the room's log,
    ''' follows its MessageArrived event, and Send posts to the room as the host's nick.
    ''' </summary>
    Public Property CurrentGroup() As Group
        Get
            Return _currentGroup
        End Get
        Set(ByVal value As Group)
            If _currentGroup IsNot Nothing Then
                RemoveHandler _currentGroup.MessageArrived, AddressOf Group_MessageArrived
            End If
            _currentGroup = value
            If _currentGroup IsNot Nothing Then
                AddHandler _currentGroup.MessageArrived, AddressOf Group_MessageArrived
            End If
            ShowGroupLog()
        End Set
    End Property

    ''' <summary>
    ''' Appends a coloured, timed line. Callable from any thread.
    ''' </summary>
    Public Sub DisplayMessage(ByVal clr As Color, ByVal msg As String)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New Action(Of Color, String)(AddressOf DisplayMessage), clr, msg)
                Exit Sub
            End If

            ' The line is added first and then coloured, which works the same on an empty box.
            Dim line As String = vbCrLf & "[" & Date.Now.ToShortTimeString & "] " & msg & vbCrLf
            Dim start As Integer = ConversationBox.TextLength
            ConversationBox.AppendText(line)
            ConversationBox.Select(start, ConversationBox.TextLength - start)
            ConversationBox.SelectionColor = clr
            ConversationBox.Select(ConversationBox.TextLength, 0)
            ConversationBox.ScrollToCaret()
        Catch ex As Exception
            ' The window is closing or gone.
        End Try
    End Sub

    ' Raised on the thread of whichever connection posted to the room.
    Private Sub Group_MessageArrived()
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New MethodInvoker(AddressOf ShowGroupLog))
            Else
                ShowGroupLog()
            End If
        Catch ex As Exception
            ' The window is closing or gone.
        End Try
    End Sub

    Private Sub ShowGroupLog()
        If _currentGroup Is Nothing Then Exit Sub
        ConversationBox.Select(0, 0) ' Mono's Text setter reads a selection into the text it replaces
        ConversationBox.Text = _currentGroup.MessageLog
        ConversationBox.SelectionStart = ConversationBox.TextLength
        ConversationBox.ScrollToCaret()
    End Sub

    Private Sub SendButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendButton.Click
        If MessageTextBox.Text.Trim = String.Empty Then Exit Sub

        If _currentGroup IsNot Nothing Then
            Dim msg As String = MessageTextBox.Text
            MessageTextBox.Text = String.Empty
            _currentGroup.SendMessageToMembers(AppHost._settings.NickName, msg)
        Else
            RaiseEvent SendMessage(MessageTextBox.Text)
        End If
        MessageTextBox.Focus()
    End Sub

    Private Sub frmGroupChat_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stop following the room.
        If _currentGroup IsNot Nothing Then
            RemoveHandler _currentGroup.MessageArrived, AddressOf Group_MessageArrived
        End If
    End Sub
End Class
