Imports System.Threading
Imports SecureIPChat

''' <summary>
''' Starts the program's parts the way the program does (each on its own STA thread with its own
''' message loop) and finds, waits for and drives their windows from the test thread.
''' </summary>
Friend Module TestKit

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
        Dim ready As New ManualResetEvent(False)
        StartSta(Sub()
                     made = create()
                     AddHandler made.Shown, Sub() ready.Set()
                     Application.Run(made)
                 End Sub)
        Assert.True(ready.WaitOne(20000), "window did not open: " & GetType(T).Name)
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

    ''' <summary>Waits for an open window of type T (that satisfies the condition, if given).</summary>
    Public Function WaitForForm(Of T As Form)(Optional ByVal condition As Func(Of T, Boolean) = Nothing, Optional ByVal seconds As Integer = 20) As T
        Dim found As T = Nothing
        WaitUntil(Function()
                      found = OpenForms().OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso (condition Is Nothing OrElse condition(f)))
                      Return found IsNot Nothing
                  End Function, GetType(T).Name & " to open", seconds)
        Return found
    End Function

    ''' <summary>Runs an action on the window's own thread, without waiting (it may open a modal dialog).</summary>
    Public Sub OnUi(ByVal form As Control, ByVal action As Action)
        form.BeginInvoke(action)
    End Sub

    Public Sub Click(ByVal button As Button)
        OnUi(button, Sub() button.PerformClick())
    End Sub

    ''' <summary>Closes every window the program left open and ends the host.</summary>
    Public Sub CloseAll()
        If AppHost._mainContext IsNot Nothing Then
            Dim server As Form = OpenForms().OfType(Of frmServerOptions)().FirstOrDefault()
            Dim context As TrayListenerContext = AppHost._mainContext
            AppHost._mainContext = Nothing
            If server IsNot Nothing Then server.Invoke(New Action(Sub() context.ExitThread()))
        End If
        For Each f As Form In OpenForms()
            Try
                f.Invoke(New Action(Sub() f.Close()))
            Catch
            End Try
        Next
        WaitUntil(Function() OpenForms().Count = 0, "all windows to close")
    End Sub

End Module
