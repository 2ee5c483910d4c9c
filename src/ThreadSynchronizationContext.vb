Imports System.Threading

''' <summary>
''' The synchronization context of one window thread: what background work started on the thread
''' reports (a BackgroundWorker's progress and completion) runs back on that thread. Under Mono,
''' WindowsFormsSynchronizationContext posts the reports of every thread to the one thread that
''' first made one; this one posts through a control made on the thread that installs it.
''' </summary>
Friend NotInheritable Class ThreadSynchronizationContext
    Inherits SynchronizationContext

    Private ReadOnly _owner As Control

    ''' <summary>
    ''' Installs a context for the current thread. Called first on each thread that makes windows.
    ''' </summary>
    Public Shared Sub Install()
        ' Else Mono's Control constructor puts its own context in place of this one.
        WindowsFormsSynchronizationContext.AutoInstall = False
        SetSynchronizationContext(New ThreadSynchronizationContext())
    End Sub

    Private Sub New()
        _owner = New Control()
        ' The handle is made now, on this thread, so that posts reach this thread's message queue.
        Dim handle As IntPtr = _owner.Handle
    End Sub

    Public Overrides Sub Post(ByVal d As SendOrPostCallback, ByVal state As Object)
        _owner.BeginInvoke(d, state)
    End Sub

    Public Overrides Sub Send(ByVal d As SendOrPostCallback, ByVal state As Object)
        _owner.Invoke(d, state)
    End Sub

    Public Overrides Function CreateCopy() As SynchronizationContext
        Return Me
    End Function

End Class
