' Data holder for one parse message: its type, start and end positions, description, the dock
' site, document and object it belongs to, and an optional error object. CodeMessages creates and
' fills these, copying the dock site and document ids from itself and the object type and number
' from the CAL object.
Namespace Parsing
''' <summary>
''' A code message may be an error or warning
''' The message consists of a description
''' </summary>
''' <remarks>
''' An error can be corrected 
''' </remarks>
Public NotInheritable Class CodeMessage

    Dim _type As MessageType
    Dim _startPosition As RalvaRel.Navgate.Parsing.Navigate.Position
    Dim _endPosition As RalvaRel.Navgate.Parsing.Navigate.Position
    Dim _description As String
    ''' <summary>
    ''' Dock site and document ids are copied from the owning CodeMessages when the message is
    ''' added.
    ''' </summary>
    Dim _dockSiteId As Integer
    Dim _documentId As Integer
    ''' <summary>
    ''' Object type and number come from the CAL object passed to Add, and they stay 0 if none was
    ''' given.
    ''' </summary>
    Dim _objectType As Integer
    Dim _objectNo As Integer

    ''' <summary>
    ''' Nothing unless an IError was passed to Add; when set, its CanAutoCorrect and AutoCorrect
    ''' tell whether and how the reported problem can be repaired.
    ''' </summary>
    Dim _err As RalvaRel.Navgate.Parsing.Parsing.Errors.IError


    ''' <summary>
    ''' Type of the message
    ''' </summary>
    Public Property [Type]() As RalvaRel.Navgate.Parsing.Parsing.MessageType
        Get
            Return Me._type
        End Get
        Set(ByVal value As RalvaRel.Navgate.Parsing.Parsing.MessageType)
            Me._type = value
        End Set
    End Property

    ''' <summary>
    ''' For messages added at a single position, StartPosition and EndPosition are the same.
    ''' </summary>
    Public Property StartPosition() As RalvaRel.Navgate.Parsing.Navigate.Position
        Get
            Return Me._startPosition
        End Get
        Set(ByVal value As RalvaRel.Navgate.Parsing.Navigate.Position)
            Me._startPosition = value
        End Set
    End Property

    Public Property EndPosition() As RalvaRel.Navgate.Parsing.Navigate.Position
        Get
            Return Me._endPosition
        End Get
        Set(ByVal value As RalvaRel.Navgate.Parsing.Navigate.Position)
            Me._endPosition = value
        End Set
    End Property
    ''' <summary>
    ''' Description of the parse message
    ''' </summary>
    Public Property Description() As String
        Get
            Return Me._description
        End Get
        Set(ByVal value As String)
            Me._description = value
        End Set
    End Property

    Public Property DockSiteId() As Integer
        Get
            Return Me._dockSiteId
        End Get
        Set(ByVal value As Integer)
            Me._dockSiteId = value
        End Set
    End Property

    Public Property DocumentId() As Integer
        Get
            Return Me._documentId
        End Get
        Set(ByVal value As Integer)
            Me._documentId = value
        End Set
    End Property

    Public Property ObjectType() As Integer
        Get
            Return Me._objectType
        End Get
        Set(ByVal value As Integer)
            Me._objectType = value
        End Set
    End Property

    Public Property ObjectNo() As Integer
        Get
            Return Me._objectNo
        End Get
        Set(ByVal value As Integer)
            Me._objectNo = value
        End Set
    End Property

    Public Property Err() As RalvaRel.Navgate.Parsing.Parsing.Errors.IError
        Get
            Return Me._err
        End Get
        Set(ByVal value As RalvaRel.Navgate.Parsing.Parsing.Errors.IError)
            Me._err = value
        End Set
    End Property


End Class
End Namespace
