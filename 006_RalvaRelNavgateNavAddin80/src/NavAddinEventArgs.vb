''' <summary>
''' Event arguments carrying an add-in event kind and, optionally, a stack trace string.
''' </summary>
Public Class NavAddinEventArgs
    Inherits EventArgs
    Public Property EventType As AddInEventType
    Public Property StackTrace As String

    ''' <summary>
    ''' With this constructor StackTrace is left unset and stays Nothing.
    ''' </summary>
    Sub New(type As AddInEventType)
        Me.EventType = type

    End Sub

    Sub New(type As AddInEventType, stacktrace As String)
        Me.EventType = type
        Me.StackTrace = stacktrace

    End Sub

End Class
