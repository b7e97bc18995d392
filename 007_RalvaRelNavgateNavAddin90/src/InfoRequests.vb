''' <summary>
''' The answers of the NAV client kept for the parser (SavedInfo), and the questions still waiting
''' for the client (OpenRequests). Used from the UI thread and from parser threads.
''' </summary>
Public NotInheritable Class InfoRequests

    Private ReadOnly mOpenRequests As New List(Of InfoRequest)
    Private ReadOnly mSavedInfo As New Dictionary(Of Tuple(Of Integer, Integer, Integer, String), Object)

    ''' <summary>Per thread: a parser thread reads the answer its own GetInfo found.</summary>
    <ThreadStatic()> Private Shared mExistingInfo As Object

    Public ReadOnly Property OpenRequests() As List(Of InfoRequest)
        Get
            Return mOpenRequests
        End Get
    End Property

    Public ReadOnly Property SavedInfo() As Dictionary(Of Tuple(Of Integer, Integer, Integer, String), Object)
        Get
            Return mSavedInfo
        End Get
    End Property

    ''' <summary>
    ''' The answer found by the last GetInfo that returned True on this thread.
    ''' </summary>
    Public ReadOnly Property ExistingInfo() As Object
        Get
            Return mExistingInfo
        End Get
    End Property

    ''' <summary>
    ''' True when the client already answered this question; the answer is then in ExistingInfo.
    ''' </summary>
    Public Function GetInfo(ByVal request As InfoRequest) As Boolean
        SyncLock mSavedInfo
            Return mSavedInfo.TryGetValue(request.Key, mExistingInfo)
        End SyncLock
    End Function

    ''' <summary>
    ''' Queues a question for the client, once.
    ''' </summary>
    Public Sub AddRequest(ByVal request As InfoRequest)
        SyncLock mOpenRequests
            If Not mOpenRequests.Exists(Function(r) r.Key.Equals(request.Key)) Then mOpenRequests.Add(request)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Keeps the client's answer: infoRequestNo 0 answers mainThreadRequest, n answers OpenRequests(n - 1).
    ''' </summary>
    Public Sub SaveInfo(ByVal infoRequestNo As Integer, ByVal mainThreadRequest As InfoRequest, ByVal value As Object)
        Dim request As InfoRequest = If(infoRequestNo = 0, mainThreadRequest, mOpenRequests(infoRequestNo - 1))
        request.Info = value
        SyncLock mSavedInfo
            mSavedInfo(request.Key) = value
        End SyncLock
    End Sub

End Class
