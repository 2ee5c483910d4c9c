Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Under Mono, the background workers of every window report through the message loop of the
        ''' thread that first made a WindowsFormsSynchronizationContext. That thread is made here and
        ''' runs for the program's life, so reports still arrive once the setup window has closed.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim ready As New Threading.ManualResetEvent(False)
            Dim pump As New Threading.Thread(Sub()
                                                 Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                                 ready.Set()
                                                 System.Windows.Forms.Application.Run()
                                             End Sub)
            pump.IsBackground = True
            pump.Start()
            ready.WaitOne()
        End Sub

    End Class

End Namespace
