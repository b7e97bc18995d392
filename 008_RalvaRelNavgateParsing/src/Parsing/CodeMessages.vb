' Collects the parse messages for one document. Every Add overload appends a CodeMessage stamped
' with this collection's DockSiteId and DocumentId and with the type and number of the given
' object. The token overloads keep the caller's message type, while the position and range
' overloads always record an Error. The ids are copied at add time, so they must be set before
' messages are added, and later changes do not reach existing messages.
Namespace Parsing
''' <summary>
''' A code message may be an error or warning
''' The message consists of a description
''' </summary>
''' <remarks>
''' An error can be corrected 
''' </remarks>
Public NotInheritable Class CodeMessages

    Dim _codeMessages As System.Collections.ObjectModel.Collection(Of CodeMessage)
    Dim _dockSiteId As Integer
    Dim _documentId As Integer

    Public Sub New()
        ' Starts empty so Add can be called right away.
        Me.Messages = New System.Collections.ObjectModel.Collection(Of CodeMessage)
    End Sub

    Public Property Messages() As System.Collections.ObjectModel.Collection(Of RalvaRel.Navgate.Parsing.Parsing.CodeMessage)
        Get
            Return Me._codeMessages
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of RalvaRel.Navgate.Parsing.Parsing.CodeMessage))
            Me._codeMessages = value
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

    Friend Sub Add(ByVal messageType As MessageType, ByVal token As Compiler.Tokens.IToken, ByVal description As String, ByVal obj As CALObject.Obj)
        Me.Add(messageType, token, description, obj, Nothing)
    End Sub

    Friend Sub Add(ByVal messageType As MessageType, ByVal token As Compiler.Tokens.IToken, ByVal description As String, ByVal obj As CALObject.Obj, ByVal err As RalvaRel.Navgate.Parsing.Parsing.Errors.IError)

        Dim cm As CodeMessage = New CodeMessage

        ' A token without a start location is dropped silently, and the end location is then read
        ' without a check.
        If IsNothing(token.StartLocation) Then Return

        cm.Type = messageType

        cm.StartPosition = token.StartLocation.Position
        cm.EndPosition = token.EndLocation.Position
        cm.Description = description
        cm.DockSiteId = Me.DockSiteId
        cm.DocumentId = Me.DocumentId
        ' obj must not be Nothing here, unlike in the single-position overload.
        cm.ObjectType = obj.ObjectType
        cm.ObjectNo = obj.ObjectNo


        cm.Err = err

        Me._codeMessages.Add(cm)
    End Sub

    Friend Sub Add(ByVal range As Navigate.Range, ByVal description As String, ByVal obj As CALObject.Obj)
        ' Range overloads unpack the range into its start and end positions and pass them on to
        ' the private overload.
        Me.Add(range.StartLocation.Position, range.EndLocation.Position, description, obj, Nothing)
    End Sub

    Friend Sub Add(ByVal range As Navigate.Range, ByVal description As String, ByVal obj As CALObject.Obj, ByVal err As RalvaRel.Navgate.Parsing.Parsing.Errors.IError)
        Me.Add(range.StartLocation.Position, range.EndLocation.Position, description, obj, err)
    End Sub

    Friend Sub Add(ByVal startPosition As Navigate.Position, ByVal endPosition As Navigate.Position, ByVal description As String, ByVal obj As CALObject.Obj)
        Me.Add(startPosition, endPosition, description, obj, Nothing)
    End Sub

    Private Sub Add(ByVal startPosition As Navigate.Position, ByVal endPosition As Navigate.Position, ByVal description As String, ByVal obj As CALObject.Obj, ByVal err As RalvaRel.Navgate.Parsing.Parsing.Errors.IError)
        Dim cm As CodeMessage = New CodeMessage

        ' Type is fixed to Error, since there is no parameter for it.
        cm.Type = MessageType.Error

        cm.StartPosition = startPosition
        cm.EndPosition = endPosition

        cm.Description = description
        cm.DockSiteId = Me.DockSiteId
        cm.DocumentId = Me.DocumentId
        cm.ObjectType = obj.ObjectType
        cm.ObjectNo = obj.ObjectNo
        cm.Err = err
        Me._codeMessages.Add(cm)
    End Sub

    Friend Sub Add(ByVal position As Navigate.Position, ByVal description As String, ByVal obj As CALObject.Obj)
        Dim msg As New CodeMessage

        msg.Type = MessageType.Error

        msg.StartPosition = position
        ' Start and end are the same position, so the message marks a single point.
        msg.EndPosition = position
        msg.Description = description


        msg.DockSiteId = Me.DockSiteId
        msg.DocumentId = Me.DocumentId
        ' obj is optional here; without it ObjectType and ObjectNo keep their default of 0, and no
        ' error object is attached.
        If Not obj Is Nothing Then
            msg.ObjectType = obj.ObjectType
            msg.ObjectNo = obj.ObjectNo
        End If

        Me._codeMessages.Add(msg)
    End Sub

    ''' <summary>
    ''' The given message itself is changed and added: its ids and object fields are overwritten,
    ''' while its type, positions, description and Err stay as the caller set them.
    ''' </summary>
    Friend Sub Add(ByVal codeMessage As CodeMessage, ByVal obj As CALObject.Obj)
        codeMessage.DockSiteId = Me.DockSiteId
        codeMessage.DocumentId = Me.DocumentId
        codeMessage.ObjectType = obj.ObjectType
        codeMessage.ObjectNo = obj.ObjectNo
        Me._codeMessages.Add(codeMessage)
    End Sub
End Class
End Namespace
