Imports System.Threading

''' <summary>
''' The synchronization context of one run of the program: what background work started on its thread
''' reports (a BackgroundWorker's progress and completion) runs back on that thread. A test process
''' starts the program anew on a new thread once its last window has closed, and under Mono
''' WindowsFormsSynchronizationContext posts to the one thread that first made one (the first run's);
''' this one posts through a control made on the thread that installs it.
''' </summary>
Friend NotInheritable Class ThreadSynchronizationContext
    Inherits SynchronizationContext

    Private ReadOnly _owner As Control

    ''' <summary>
    ''' Installs a context for the current thread. Called first on each thread that runs the program.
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
