Imports System.Threading
Imports SecureIPChat

''' <summary>
''' Starts the program's parts the way the program does (each on its own STA thread with its own
''' message loop), then finds, waits for and drives their windows from the test thread without ever
''' blocking on a window's thread.
''' </summary>
Friend Module TestKit

    Private started As Boolean = False

    ''' <summary>
    ''' Starts the program as a user does (its setup window as main form, and the message loop its
    ''' start keeps for background work) once per test run, then cancels that first setup window.
    ''' </summary>
    Public Sub EnsureStarted()
        If started Then Return
        started = True
        AppHost._settings.MuteSounds = True
        StartSta(Sub() Global.SecureIPChat.My.MyProject.Application.Run(New String() {}))
        Click(WaitForForm(Of frmSetup)().CancelButton)
        WaitUntil(Function() OpenForms().Count = 0, "the first setup window to close")
        Thread.Sleep(1000)
    End Sub

    ''' <summary>Starts the host as frmSetup does, on a free port, and waits until it listens.</summary>
    Public Sub StartHost()
        EnsureStarted()
        AppHost._settings.PortNumber = FreePort()
        StartSta(AddressOf AppHost.StartMainContext)
        WaitForForm(Of frmServerOptions)()
        WaitUntil(Function()
                      Using probe As New Net.Sockets.TcpClient()
                          probe.Connect("127.0.0.1", AppHost._settings.PortNumber)
                      End Using
                      Return True
                  End Function, "the host to listen")
    End Sub

    Public Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>Runs start on a new STA thread, as frmSetup starts the host and the joiners.</summary>
    Public Sub StartSta(ByVal start As ThreadStart)
        Dim t As New Thread(start)
        t.IsBackground = True
        t.TrySetApartmentState(ApartmentState.STA)
        t.Start()
    End Sub

    ''' <summary>Opens a form on its own STA thread with its own message loop.</summary>
    Public Function OpenForm(Of T As Form)(ByVal create As Func(Of T)) As T
        Dim made As T = Nothing
        StartSta(Sub()
                     made = create()
                     Application.Run(made)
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

    ''' <summary>Closes every window the program left open and ends the host.</summary>
    Public Sub CloseAll()
        If AppHost._mainContext IsNot Nothing Then
            Dim context As TrayListenerContext = AppHost._mainContext
            AppHost._mainContext = Nothing
            Dim server As Form = OpenForms().OfType(Of frmServerOptions)().FirstOrDefault()
            ' The window first, on the host's own thread: once the host's loop ends, nothing could close it.
            If server IsNot Nothing Then OnUi(server, Sub()
                                                         server.Close()
                                                         context.ExitThread()
                                                     End Sub)
        End If
        For Each f As Form In OpenForms().Where(Function(w) w.Visible AndAlso w.IsHandleCreated)
            OnUi(f, Sub() f.Close())
        Next
        WaitUntil(Function() Not OpenForms().Any(Function(w) w.Visible), "all windows to close")
    End Sub

End Module
