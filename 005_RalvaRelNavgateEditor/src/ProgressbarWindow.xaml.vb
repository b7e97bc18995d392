' Progress window whose StatusText and Percentage are plain properties; callers set them and then
' call Refresh to push the values to bindings.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading

Public Class ProgressbarWindow
    Implements INotifyPropertyChanged

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property StatusText As String

    Public Property Percentage As Integer

    Public Property SeparatedThread As Boolean

    Public Sub Refresh()
        ' A Nothing property name tells WPF bindings that every property may have changed.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nothing))
    End Sub

    Private Sub Progressbar_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' When the window runs on its own thread, shutting down that thread's dispatcher ends its
        ' message loop after the window closes.
        If SeparatedThread Then
            Dispatcher.CurrentDispatcher.BeginInvokeShutdown(DispatcherPriority.Background)
        End If
    End Sub

End Class
