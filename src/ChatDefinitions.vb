''' <summary>
''' The second part of ChatUtilities: the log subject, connection states, authentication modes and
''' window updates from other threads.
''' </summary>
Partial Friend Module ChatUtilities

    ''' <summary>
    ''' The subject of the error log (used in the log file name).
    ''' </summary>
    Public Const Logging As String = "ErrorLog"

    ''' <summary>
    ''' The stages of a connection.
    ''' </summary>
    Public Enum ConnectionState
        Disconnected
        Greeting
        Authenticating
        Connected
    End Enum

    ''' <summary>
    ''' AUTHREQUEST value asking for the password alone.
    ''' </summary>
    Public Const PublicKeyAuth As String = authtype.Password

    ''' <summary>
    ''' AUTHREQUEST value asking for nick and password.
    ''' </summary>
    Public Const PasswordAuth As String = authtype.Credentials

    ''' <summary>
    ''' Runs an update of a window on the thread that made it (under Mono a control may be touched only
    ''' from there): at once on that thread, else queued to it, and dropped once the window has gone.
    ''' </summary>
    Public Sub RunOnOwnThread(ByVal window As Control, ByVal update As MethodInvoker)
        If Not window.InvokeRequired Then
            update()
            Exit Sub
        End If
        Try
            window.BeginInvoke(update)
        Catch ex As Exception
            ' The window has closed.
        End Try
    End Sub

    Private ReadOnly OwnScrollLock As New Object

    ''' <summary>
    ''' What a text box holds while it scrolls (LockScrolling) or the program moves its focus: under
    ''' Mono, the X lock of the X11 driver. The driver waits for a scroll to be drawn without that lock,
    ''' so a second window thread that reads X events meanwhile can take the event, and the scrolling
    ''' window waits for ever; and a focus move frees and remakes the driver's one text caret, which the
    ''' windows of every thread draw while they paint, so another thread's paint would draw with the
    ''' freed caret.
    ''' </summary>
    Public Function ScrollLock() As Object
        Dim driver As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        If driver Is Nothing Then Return OwnScrollLock
        Return If(driver.GetField("XlibLock", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), OwnScrollLock)
    End Function

    ''' <summary>
    ''' Makes a text box hold ScrollLock while it scrolls as the user asks (wheel, scroll bars, keys,
    ''' selecting past its edge). Under Mono those scrolls run in the messages of the box and of its
    ''' scroll bars, and in their repeat timers: each of them runs inside the lock.
    ''' </summary>
    Public Sub LockScrolling(ByVal box As TextBoxBase)
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim selectTimer As Reflection.FieldInfo = GetType(TextBoxBase).GetField("scroll_timer", flags)
        If selectTimer Is Nothing Then Exit Sub
        box.WindowTarget = New LockedTarget(box.WindowTarget)
        For Each name As String In {"hscroll", "vscroll"}
            Dim bar As ScrollBar = CType(GetType(TextBoxBase).GetField(name, flags).GetValue(box), ScrollBar)
            bar.WindowTarget = New LockedTarget(bar.WindowTarget)
            LockTicks(CType(GetType(ScrollBar).GetField("timer", flags).GetValue(bar), Timer), bar, GetType(ScrollBar).GetMethod("OnTimer", flags))
        Next
        ' The box makes this timer when a selection first goes past its edge, unless it is there.
        Dim selecting As New Timer With {.Interval = 100}
        selectTimer.SetValue(box, selecting)
        LockTicks(selecting, box, GetType(TextBoxBase).GetMethod("ScrollTimerTickHandler", flags))
    End Sub

    ' Puts a timer's handler (a method of owner) inside ScrollLock.
    Private Sub LockTicks(ByVal tmr As Timer, ByVal owner As Object, ByVal handler As Reflection.MethodInfo)
        Dim tick As EventHandler = CType([Delegate].CreateDelegate(GetType(EventHandler), owner, handler), EventHandler)
        RemoveHandler tmr.Tick, tick
        AddHandler tmr.Tick, Sub(sender, e)
                                 SyncLock ScrollLock()
                                     tick(sender, e)
                                 End SyncLock
                             End Sub
    End Sub

    ' Handles a control's messages inside ScrollLock.
    Private NotInheritable Class LockedTarget
        Implements IWindowTarget

        Private ReadOnly target As IWindowTarget

        Public Sub New(ByVal target As IWindowTarget)
            Me.target = target
        End Sub

        Public Sub OnHandleChange(ByVal newHandle As IntPtr) Implements IWindowTarget.OnHandleChange
            target.OnHandleChange(newHandle)
        End Sub

        Public Sub OnMessage(ByRef m As Message) Implements IWindowTarget.OnMessage
            SyncLock ScrollLock()
                target.OnMessage(m)
            End SyncLock
        End Sub

    End Class

    ''' <summary>
    ''' Hides the text caret of a closing window's focused box. Under Mono the X11 driver keeps one caret
    ''' for all window threads, which every window draws while it paints, and a closed window leaves it
    ''' behind: hidden, no window draws it while the next box to take the caret frees it.
    ''' </summary>
    Public Sub ReleaseCaret(ByVal window As Form)
        Dim driver As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
        If driver Is Nothing OrElse window.ActiveControl Is Nothing Then Exit Sub
        driver.GetMethod("CaretVisible", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, New Object() {window.ActiveControl.Handle, False})
    End Sub

End Module
