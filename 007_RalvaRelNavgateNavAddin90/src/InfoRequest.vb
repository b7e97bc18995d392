''' <summary>
''' One question of the parser that the NAV client answers: RequestType 1 object no. of a name,
''' 2 name of an object no., 3 C/AL code of an object no., 4 object no. of a typed-in name.
''' </summary>
Public NotInheritable Class InfoRequest

    Private mRequestType As Integer
    Private mObjectType As Integer
    Private mObjectNo As Integer
    Private mObjectName As String
    Private mInfo As Object

    Public Sub New(ByVal requestType As Integer, ByVal objectType As Integer, ByVal objectName As String)
        mRequestType = requestType
        mObjectType = objectType
        mObjectName = objectName
    End Sub

    Public Sub New(ByVal requestType As Integer, ByVal objectType As Integer, ByVal objectNo As Integer)
        mRequestType = requestType
        mObjectType = objectType
        mObjectNo = objectNo
    End Sub

    Public ReadOnly Property RequestType() As Integer
        Get
            Return mRequestType
        End Get
    End Property

    Public ReadOnly Property ObjectType() As Integer
        Get
            Return mObjectType
        End Get
    End Property

    Public ReadOnly Property ObjectNo() As Integer
        Get
            Return mObjectNo
        End Get
    End Property

    Public ReadOnly Property ObjectName() As String
        Get
            Return mObjectName
        End Get
    End Property

    ''' <summary>
    ''' The answer the client saved (Integer or String), Nothing until then.
    ''' </summary>
    Public Property Info() As Object
        Get
            Return mInfo
        End Get
        Set(ByVal value As Object)
            mInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Two requests asking the same question have the same key.
    ''' </summary>
    Public ReadOnly Property Key() As Tuple(Of Integer, Integer, Integer, String)
        Get
            Return Tuple.Create(mRequestType, mObjectType, mObjectNo, mObjectName)
        End Get
    End Property

    ''' <summary>
    ''' The object asked about (type name from the specification, then name or number), for the
    ''' client's progress bar.
    ''' </summary>
    Public Function ProgressbarString() As String
        Dim definition = RalvaRel.Navgate.Parsing.CALObject.ObjectType.GetById(mObjectType)
        Return String.Format("{0} {1}", If(definition Is Nothing, CStr(mObjectType), definition.Name), If(mObjectName, CStr(mObjectNo)))
    End Function

End Class
