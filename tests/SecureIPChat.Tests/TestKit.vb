Imports System.Threading
Imports SecureIPChat

''' <summary>
''' Starts the program and its parts the way its user does (the program on a thread of its own, which
''' all its windows share; its parts from a setup window), then finds, waits for and drives their
''' windows from the test thread without ever blocking on the program's thread.
''' </summary>
Friend Module TestKit

    Private program As Thread

    ''' <summary>
    ''' Starts the program as a user does, unless it runs: its setup window as main form. It runs until
    ''' its last window closes.
    ''' </summary>
    Public Sub EnsureStarted()
        If program IsNot Nothing AndAlso program.IsAlive Then Return
        AppHost._settings.MuteSounds = True
        program = StartSta(Sub() Global.SecureIPChat.My.MyProject.Application.Run(New String() {}))
        WaitForForm(Of frmSetup)()
    End Sub

    ''' <summary>
    ''' A setup window that shows what is stored: the program's first, as it starts, or else one opened
    ''' as "New Chat" and "Options..." open it.
    ''' </summary>
    Public Function OpenSetup() As frmSetup
        If program IsNot Nothing AndAlso program.IsAlive Then Return OpenForm(Function() New frmSetup())
        EnsureStarted()
        Return WaitForForm(Of frmSetup)()
    End Function

    ''' <summary>Chooses Host or Join in a setup window that shows what is stored, and OK.</summary>
    Public Sub StartFromSetup(ByVal host As Boolean)
        Dim setup As frmSetup = OpenSetup()
        OnUi(setup, Sub()
                        If host Then setup.HostRadio.Checked = True Else setup.JoinRadio.Checked = True
                        setup.OkButton.PerformClick()
                    End Sub)
    End Sub

    ''' <summary>Starts the host from a setup window on a free port, and waits until it listens.</summary>
    Public Sub StartHost()
        AppHost._settings.PortNumber = FreePort()
        StartFromSetup(True)
        WaitForForm(Of frmServerOptions)()
        WaitToListen(AppHost._settings.PortNumber, "the host to listen")
    End Sub

    ''' <summary>Waits until a host on this machine takes connections on port.</summary>
    Public Sub WaitToListen(ByVal port As Integer, ByVal what As String, Optional ByVal seconds As Integer = 20)
        WaitUntil(Function()
                      Using probe As New Net.Sockets.TcpClient("127.0.0.1", port)
                          Return True
                      End Using
                  End Function, what, seconds)
    End Sub

    Public Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>Runs start on a new STA thread with a synchronization context of its own; returns the thread.</summary>
    Public Function StartSta(ByVal start As ThreadStart) As Thread
        Dim t As New Thread(Sub()
                                ThreadSynchronizationContext.Install()
                                start()
                            End Sub)
        t.IsBackground = True
        t.TrySetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>Opens a form on the program's thread, as its windows open theirs.</summary>
    Public Function OpenForm(Of T As Form)(ByVal create As Func(Of T)) As T
        EnsureStarted()
        Dim made As T = Nothing
        OnUi(OpenForms().First(Function(f) f.Visible AndAlso Not f.IsDisposed), Sub()
                                                                                   made = create()
                                                                                   made.Show()
                                                                               End Sub)
        WaitUntil(Function() made IsNot Nothing AndAlso made.Visible AndAlso made.IsHandleCreated, GetType(T).Name & " to open")
        Return made
    End Function

    Public Sub WaitUntil(ByVal condition As Func(Of Boolean), ByVal what As String, Optional ByVal seconds As Integer = 20)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        Do
            Try
                If condition() Then Return
            Catch
            End Try
            If DateTime.Now > deadline Then Assert.True(False, "timed out waiting for: " & what)
            Thread.Sleep(50)
        Loop
    End Sub

    Public Function OpenForms() As List(Of Form)
        Do
            Try
                Return Application.OpenForms.Cast(Of Form)().ToList()
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    ''' <summary>Waits for a shown window of type T (that satisfies the condition, if given).</summary>
    Public Function WaitForForm(Of T As Form)(Optional ByVal condition As Func(Of T, Boolean) = Nothing, Optional ByVal seconds As Integer = 20) As T
        Dim found As T = Nothing
        WaitUntil(Function()
                      found = OpenForms().OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso f.IsHandleCreated AndAlso Not f.IsDisposed AndAlso (condition Is Nothing OrElse condition(f)))
                      Return found IsNot Nothing
                  End Function, GetType(T).Name & " to open", seconds)
        Return found
    End Function

    ''' <summary>Runs an action on the window's own thread, without waiting (it may open a modal dialog).</summary>
    Public Sub OnUi(ByVal control As Control, ByVal action As Action)
        control.BeginInvoke(action)
    End Sub

    Public Sub Click(ByVal button As Button)
        OnUi(button, Sub() button.PerformClick())
    End Sub

    ''' <summary>Sets a control's text on its own thread and waits until it shows.</summary>
    Public Sub SetText(ByVal control As Control, ByVal text As String)
        OnUi(control, Sub() control.Text = text)
        WaitUntil(Function() control.Text = text, "text to be set")
    End Sub

    ''' <summary>
    ''' Clicks into a box and turns the mouse wheel as its user does, up (X button 4) or down (5): real
    ''' X events (xdotool) to the box's window, raised first.
    ''' </summary>
    Public Sub Wheel(ByVal box As Control, ByVal button As Integer, ByVal steps As Integer)
        ClickAt(box, New Point(box.Width \ 2, box.Height \ 2))
        Process.Start("xdotool", String.Format("click --repeat {0} --delay 40 {1}", steps, button)).WaitForExit()
    End Sub

    ''' <summary>Types text as its user does, into the window that has the keyboard (real X key events), then Enter if asked.</summary>
    Public Sub TypeKeys(ByVal text As String, Optional ByVal enter As Boolean = False)
        Process.Start("xdotool", "type --delay 30 """ & text & """").WaitForExit()
        If enter Then Process.Start("xdotool", "key Return").WaitForExit()
    End Sub

    ''' <summary>
    ''' Clicks into a box at a point of its own as its user does: raises its window (there is no window
    ''' manager to do it: xdotool raises the X window that Mono puts around the form's own), then points
    ''' and clicks (real X events).
    ''' </summary>
    Public Sub ClickAt(ByVal box As Control, ByVal at As Point)
        Dim hwnd As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.Hwnd")
        Dim frame As Object = hwnd.GetField("whole_window", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(hwnd.GetMethod("ObjectFromHandle").Invoke(Nothing, {box.FindForm().Handle}))
        at = box.PointToScreen(at)
        Process.Start("xdotool", String.Format("windowraise {0} sleep 0.3 mousemove {1} {2} sleep 0.3 click 1", frame, at.X, at.Y)).WaitForExit()
    End Sub

    ''' <summary>Answers the open message box (Mono shows it as a form) with the named button; returns its text.</summary>
    Public Function AnswerMessageBox(ByVal buttonText As String) As String
        Dim box As Form = Nothing
        WaitUntil(Function()
                      box = OpenForms().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible)
                      Return box IsNot Nothing
                  End Function, "a message box")
        Dim text As String = box.Text
        For Each c As Control In box.Controls
            text &= " | " & c.Text
        Next
        Click(box.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = buttonText))
        Return text
    End Function

    Private Const PeerVariable As String = "SECUREIPCHAT_PEER"
    Private ReadOnly peerOutputs As New Dictionary(Of Process, Text.StringBuilder)

    ''' <summary>
    ''' Starts the other copy of the program, as a second user runs it: a process of its own with its
    ''' own HOME under this display, running this assembly's peer test name ("Class.Method") through
    ''' the xunit runner. The values reach it as PeerValues.
    ''' </summary>
    Public Function StartPeer(ByVal name As String, ByVal ParamArray values() As Object) As Process
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" -nologo -noshadow -method SecureIPChat.Tests.{2}",
                                                               Environment.GetCommandLineArgs()(0), GetType(TestKit).Assembly.Location, name))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("HOME") = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        info.EnvironmentVariables(PeerVariable) = String.Join(vbTab, values)
        Dim peer As Process = Process.Start(info)
        Dim output As New Text.StringBuilder()
        Dim keep As DataReceivedEventHandler = Sub(sender, e)
                                                   SyncLock output
                                                       output.AppendLine(e.Data)
                                                   End SyncLock
                                               End Sub
        AddHandler peer.OutputDataReceived, keep
        AddHandler peer.ErrorDataReceived, keep
        peer.BeginOutputReadLine()
        peer.BeginErrorReadLine()
        peerOutputs(peer) = output
        Return peer
    End Function

    ''' <summary>The values StartPeer gave this copy; Nothing in a copy that no test started.</summary>
    Public Function PeerValues() As String()
        Dim values As String = Environment.GetEnvironmentVariable(PeerVariable)
        Return If(values Is Nothing, Nothing, values.Split(CChar(vbTab)))
    End Function

    ''' <summary>Waits for the other copy's test to end; fails with what it printed unless it passed.</summary>
    Public Sub PeerPassed(ByVal peer As Process, Optional ByVal seconds As Integer = 60)
        If Not peer.WaitForExit(seconds * 1000) Then peer.Kill()
        peer.WaitForExit()
        Assert.True(peer.ExitCode = 0, "the other copy: " & peerOutputs(peer).ToString())
    End Sub

    ''' <summary>
    ''' Joins the copy whose port is the first peer value as nick in the connection mode from a setup
    ''' window; returns the program's thread.
    ''' </summary>
    Public Function StartJoiner(ByVal nick As String, ByVal mode As Integer) As Thread
        With AppHost._settings
            .PortNumber = CInt(PeerValues()(0))
            .NickName = nick
            .RemoteHostname = "127.0.0.1"
            .SelectedConnectionMode = mode
            .RSAKeySize = 1024
        End With
        StartFromSetup(False)
        Return program
    End Function

    ''' <summary>Joins as nick in mode 0 (StartJoiner); returns the chat window once it knows the host.</summary>
    Public Function JoinChat(ByVal nick As String) As frmChat
        StartJoiner(nick, 0)
        Dim chat As frmChat = WaitForForm(Of frmChat)(Function(f) f.Text = "Chat with: host", 60)
        Thread.Sleep(2000) ' the host sends its cipher settings twice after the hand-over
        Return chat
    End Function

    ''' <summary>What the program has logged under subject today (read shared, so it can go on writing).</summary>
    Public Function LogText(ByVal subject As String) As String
        Dim path As String = ChatUtilities.GetExecutableFolder() & "Error Logs\" & subject & "-" & Now.Day & "-" & Now.Month & "-" & Now.Year & StringLookup.GetString(-930270837)
        If Not IO.File.Exists(path) Then Return String.Empty
        Using reader As New IO.StreamReader(New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>Closes the chat window and waits until it has gone: the other side is told.</summary>
    Public Sub Leave(ByVal chat As frmChat)
        OnUi(chat, Sub() chat.Close())
        WaitUntil(Function() chat.IsDisposed, "the chat to close")
    End Sub

    ''' <summary>Closes every window the program left open and ends the host.</summary>
    Public Sub CloseAll()
        If AppHost._mainContext IsNot Nothing Then
            Dim context As TrayListenerContext = AppHost._mainContext
            AppHost._mainContext = Nothing
            Dim server As Form = OpenForms().OfType(Of frmServerOptions)().FirstOrDefault()
            If server IsNot Nothing Then OnUi(server, Sub()
                                                         server.Close()
                                                         context.ExitThread()
                                                     End Sub)
        End If
        For Each f As Form In OpenForms().Where(Function(w) w.Visible AndAlso w.IsHandleCreated)
            Try
                OnUi(f, Sub() f.Close())
            Catch ex As InvalidOperationException ' it closed meanwhile
            End Try
        Next
        WaitUntil(Function() Not OpenForms().Any(Function(w) w.Visible), "all windows to close")
        WaitUntil(Function() Not program.IsAlive, "the program to end with its last window")
    End Sub

End Module

''' <summary>One side of a two-copy test: it runs only in the copy that TestKit.StartPeer starts.</summary>
Public NotInheritable Class PeerFactAttribute
    Inherits FactAttribute

    Public Sub New()
        If PeerValues() Is Nothing Then Skip = "the other copy of a two-copy test"
    End Sub

End Class
