' Shows a progress window on its own STA thread with its own dispatcher loop, so the window keeps
' drawing while the calling thread is busy. Open starts that thread, which builds the window, sets
' the title, empty status and zero percent, then runs Dispatcher.Run until Close shuts that
' dispatcher down. Update writes status and percentage into the window kept in a shared field, and
' does nothing until the thread has created it. Any exception in these methods is caught and
' ignored, so a failing progress window never stops the caller.
Namespace Dialogs.Classes

Public Class Progressbar
    Private Shared Property ProgressWindow As ProgressbarWindow
    Private Shared Property ProgressbarThread As System.Threading.Thread

    Public Shared Sub Open(title As String)
        Try
            ' When the global ProgressbarAllowed flag is off, no thread or window is created.
            If Not Global.RalvaRel.Navgate.Editor.Classes.GlobalVariables.ProgressbarAllowed Then Exit Sub

            ' Forgets any earlier thread and window so the shared fields describe only the pair
            ' started below.
            If ProgressbarThread IsNot Nothing Then
                ProgressbarThread = Nothing
                ProgressWindow = Nothing
            End If

            ProgressbarThread = New System.Threading.Thread(Sub()
                                                                Try
                                                                    ' Gives this thread a dispatcher-based
                                                                    ' synchronization context, so async continuations
                                                                    ' started here return to this thread's dispatcher.
                                                                    System.Threading.SynchronizationContext.SetSynchronizationContext(New System.Windows.Threading.DispatcherSynchronizationContext(System.Windows.Threading.Dispatcher.CurrentDispatcher))
                                                                    ProgressWindow = New ProgressbarWindow
                                                                    ProgressWindow.SeparatedThread = True
                                                                    ProgressWindow.Show()
                                                                    ProgressWindow.StatusText = ""
                                                                    ProgressWindow.Percentage = 0
                                                                    ProgressWindow.Title = title
                                                                    ProgressWindow.Refresh()
                                                                    ' Blocks here, pumping messages for the window,
                                                                    ' until Close queues a shutdown on this dispatcher;
                                                                    ' the thread then ends.
                                                                    System.Windows.Threading.Dispatcher.Run()
                                                                Catch ex As Exception

                                                                End Try
                                                            End Sub)

            ' WPF windows need an STA thread, and a background thread does not keep the process
            ' alive if Close is never called.
            ProgressbarThread.SetApartmentState(System.Threading.ApartmentState.STA)
            ProgressbarThread.IsBackground = True
            ProgressbarThread.Start()
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub Update(statusText As String, percentage As Integer)
        Try
            ' Until the progress thread has created the window, updates are dropped.
            If ProgressWindow IsNot Nothing Then
                ProgressWindow.StatusText = statusText
                ProgressWindow.Percentage = percentage
                ProgressWindow.Refresh()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub Close()
        Try
            If ProgressbarThread IsNot Nothing Then
                ' Close can come right after Open, before the progress thread has made its window.
                System.Threading.SpinWait.SpinUntil(Function() ProgressWindow IsNot Nothing OrElse Not ProgressbarThread.IsAlive)

                ' The shutdown is queued on the window's own dispatcher at Background priority, so
                ' higher-priority work already queued there runs first and Dispatcher.Run then
                ' returns.
                ProgressWindow.Dispatcher.BeginInvokeShutdown(System.Windows.Threading.DispatcherPriority.Background)
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class

End Namespace
