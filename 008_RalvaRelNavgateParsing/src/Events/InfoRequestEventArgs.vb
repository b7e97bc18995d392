' Carries one query from parsing code to its handler: the request kind, an object type, and an
' object number or name, with Info holding the answer. Each constructor also records whether it
' ran on the main thread.
Namespace Events
Public NotInheritable Class InfoRequestEventArgs
    Inherits System.EventArgs

    Public Sub New(ByVal infoRequestType2 As InfoRequestType, ByVal objectType2 As Integer, ByVal objectNo2 As Integer)
        ' Comparison, not assignment: True only when the current thread's managed id equals
        ' Settings.MainThreadId.
        MainThread = Settings.MainThreadId = Threading.Thread.CurrentThread.ManagedThreadId
        InfoRequestType = infoRequestType2
        ObjectType = objectType2
        ObjectNo = objectNo2
    End Sub

    Public Sub New(ByVal infoRequestType2 As InfoRequestType, ByVal objectType2 As Integer, ByVal objectName2 As String)
        MainThread = Settings.MainThreadId = Threading.Thread.CurrentThread.ManagedThreadId
        InfoRequestType = infoRequestType2
        ObjectType = objectType2
        ObjectName = objectName2
    End Sub

    Public Property InfoRequestType() As InfoRequestType

    Public Property ObjectType() As Integer

    Public Property ObjectNo() As Integer

    Public Property ObjectName() As String

    Public Property DelayedAnswer() As Boolean

    ''' <summary>
    ''' Set by an InfoRequest handler; callers read it back through CInt or CStr.
    ''' </summary>
    Public Property Info() As Object

    Public Property MainThread() As Boolean

    Public Overrides Function ToString() As String
        Return String.Format("InfoRequestType: {0} ObjectType {1} ObjectNo: {3}", InfoRequestType, ObjectType, ObjectName, ObjectNo)
    End Function

End Class

End Namespace
