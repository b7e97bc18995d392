' Turns a request into a synchronous lookup: each public getter raises the shared InfoRequest
' event with the caller's args, then converts whatever a handler left in Info. ProcessInfoRequests
' separately raises a second event with no sender or arguments.
Namespace Events
Public NotInheritable Class ParseEvents


    Public Shared Event InfoRequest(sender As Object, e As InfoRequestEventArgs)

    Public Shared Event ProcessInfoRequestsEvent(sender As Object, e As EventArgs)

    Public Shared Function ObjectNo(e As InfoRequestEventArgs) As Integer
        RequestInfo(e)
        ' With no handler setting Info, CInt(Nothing) yields 0 and CStr(Nothing) yields Nothing.
        Return CInt(e.Info)
    End Function

    Public Shared Function ObjectName(e As InfoRequestEventArgs) As String
        RequestInfo(e)
        Return CStr(e.Info)
    End Function

    Public Shared Function GetCALCode(e As InfoRequestEventArgs) As String
        RequestInfo(e)
        Return CStr(e.Info)
    End Function

    Public Shared Function ObjectNoOfInputName(e As InfoRequestEventArgs) As Integer
        RequestInfo(e)
        Return CInt(e.Info)
    End Function

    Private Shared Sub RequestInfo(e As InfoRequestEventArgs)
        RaiseEvent InfoRequest(Nothing, e)
    End Sub

    Public Shared Sub ProcessInfoRequests()
        RaiseEvent ProcessInfoRequestsEvent(Nothing, Nothing)
    End Sub

End Class

End Namespace
