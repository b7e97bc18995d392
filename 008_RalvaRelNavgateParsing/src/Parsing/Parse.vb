' Turns a byte buffer of C/AL source into a collection of objects, resolves their
' cross-references, builds an object tree and parses it, with every problem recorded in a
' CodeMessages instance that carries the document and dock site ids. Callers assign CALCode and
' then call Parse. Afterwards ObjectTree, Objs and IdentificationTokens answer editor queries by
' offset: which property containers, identifier token, entity or object sit at a position.
' ParseObject holds per-object state, and AddError and RegisterIdentifiers both dereference
' ActiveParseObject.Obj, so an active parse object must be assigned before either runs. Tokenize
' is a separate shared path that lexes a string with no parser state.
Imports System.Collections.ObjectModel

Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.References.Entities


Namespace Parsing

    Public NotInheritable Class ParseObject

        Private pObj As CALObject.Obj
        Private pGlobals As Identification.Instances
        Private pScope As IndentationCollector
        Private pDataItemTableNo As Integer


        ''' <summary>
        ''' Gives each parse object its own Instances, so Globals is not Nothing unless a caller
        ''' replaces it.
        ''' </summary>
        Public Sub New()
            Me.Globals = New Identification.Instances
        End Sub

        Friend Property Obj As CALObject.Obj
            Set(value As CALObject.Obj)
                pObj = value
            End Set
            Get
                Return pObj
            End Get
        End Property

        Public Property Globals As Identification.Instances
            Set(value As Identification.Instances)
                pGlobals = value
            End Set
            Get
                Return pGlobals
            End Get
        End Property

        Friend Property Scope As IndentationCollector
            Set(value As IndentationCollector)
                pScope = value
            End Set
            Get
                Return pScope
            End Get
        End Property

        ''' <summary>
        ''' Stays 0 until assigned.
        ''' </summary>
        Friend Property DataItemTableNo As Integer
            Set(value As Integer)
                pDataItemTableNo = value
            End Set
            Get
                Return pDataItemTableNo
            End Get
        End Property

    End Class


    Public NotInheritable Class Parser

        Private pObjs As Collection(Of CALObject.Obj)
        Private pActiveParseObject As ParseObject
        Private pCodeMessages As CodeMessages
        Private pObjectTree As ObjectNodeObjects
        Private pCodeStream As SourceCursor
        ''' <summary>
        ''' Only stored here; nothing in this class sets or reads it.
        ''' </summary>
        Private pReady As Boolean

        Private pDocumentId As Integer
        Private pDockId As Integer
        ''' <summary>
        ''' Written only through the write-only CALCode and read only when LoadObjects wraps it in a
        ''' SourceCursor.
        ''' </summary>
        Private pCALCode As Byte()
        Private pIdentificationTokens As Collection(Of IToken)
        Private pReadPosition As Integer


        Public Property Objs As Collection(Of CALObject.Obj)
            Set(value As Collection(Of CALObject.Obj))
                pObjs = value
            End Set
            Get
                Return pObjs
            End Get
        End Property

        Public Property ActiveParseObject As ParseObject
            Set(value As ParseObject)
                pActiveParseObject = value
            End Set
            Get
                Return pActiveParseObject
            End Get
        End Property

        Public Property CodeMessages As CodeMessages
            Set(value As CodeMessages)
                pCodeMessages = value
            End Set
            Get
                Return pCodeMessages
            End Get
        End Property

        Public Property ObjectTree As ObjectNodeObjects
            Set(value As ObjectNodeObjects)
                pObjectTree = value
            End Set
            Get
                Return pObjectTree
            End Get
        End Property

        Friend Property CodeStream As SourceCursor
            Set(value As SourceCursor)
                pCodeStream = value
            End Set
            Get
                Return pCodeStream
            End Get
        End Property

        Public Property Ready As Boolean
            Set(value As Boolean)
                pReady = value
            End Set
            Get
                Return pReady
            End Get
        End Property

        ''' <summary>
        ''' CodeMessages is created first because the DocumentId and DockSiteId setters forward into
        ''' it and would fail on Nothing.
        ''' </summary>
        Public Sub New()
            Me.CodeMessages = New CodeMessages
            Me.IdentificationTokens = New Collection(Of IToken)
            Compiler.Keywords.Initialize()
        End Sub

        ''' <summary>
        ''' The setter copies the id into CodeMessages. If CodeMessages is replaced later, the new
        ''' instance does not get the id until this is set again.
        ''' </summary>
        Public Property DocumentId As Integer
            Set(value As Integer)
                pDocumentId = value
                Me.CodeMessages.DocumentId = value
            End Set
            Get
                Return pDocumentId
            End Get
        End Property

        Public Property DockSiteId As Integer
            Set(value As Integer)
                pDockId = value
                Me.CodeMessages.DockSiteId = value
            End Set
            Get
                Return pDockId
            End Get
        End Property

        Public Property IdentificationTokens As Collection(Of IToken)
            Set(value As Collection(Of IToken))
                pIdentificationTokens = value
            End Set
            Get
                Return pIdentificationTokens
            End Get
        End Property

        Friend Property ReadPosition As Integer
            Set(value As Integer)
                pReadPosition = value
            End Set
            Get
                Return pReadPosition
            End Get
        End Property


        Public WriteOnly Property CALCode As Byte()
            Set(value As Byte())
                pCALCode = value
            End Set
        End Property

        ''' <summary>
        ''' When Settings.ErrorHandling is on, any exception from ParseInternal becomes one message
        ''' at position (0,0) with the fixed message key, and the caller sees no exception. When it
        ''' is off, exceptions propagate.
        ''' </summary>
        Public Sub Parse()

            If Settings.ErrorHandling Then
                Try
                    Me.ParseInternal()
                Catch ex As Exception
                    Me.CodeMessages.Add(New Navigate.Position(0, 0), "#RTN_VALUE_MISSING#", Nothing)
                End Try
            Else
                Me.ParseInternal()
            End If

        End Sub

        ''' <summary>
        ''' Every object is fed to ReferenceManager before the tree is built, so the tree parse sees
        ''' resolved references. Reading failures skip both steps.
        ''' </summary>
        Private Sub ParseInternal()

            If Me.ReadObjects() Then
                'Resolve references
                For Each Obj As CALObject.Obj In Me.Objs
                    ReferenceManager.UpdateWithObj(Obj)
                Next
                ' On an early return ObjectTree is left untouched, which may be Nothing or the
                ' tree from an earlier parse. The offset queries then answer from that.
                If ReferenceManager.WaitForAnswer Then
                    Return
                End If
                Me.ObjectTree = ObjectTreeBuilder.Build(Me.Objs)
                Me.ObjectTree.Parse(Me)
            End If

        End Sub

        ''' <summary>
        ''' With error handling on, a failure while loading becomes a message at the reader's
        ''' current position. The message uses the converter's ParseError when one is set and the
        ''' fixed key otherwise. False is returned so ParseInternal builds no tree.
        ''' </summary>
        Private Function ReadObjects() As Boolean

            'Parse the entire Obj
            Dim ObjectReader As New Conversion.CALCodeToObj
            Dim CALReader As New Conversion.ObjReader

            If Settings.ErrorHandling Then
                Try
                    Return Me.LoadObjects(CALReader, ObjectReader)
                Catch ex As Exception
                    If IsNothing(ObjectReader) Then
                        Me.CodeMessages.Add(New Navigate.Position(0, 0), "#RTN_VALUE_MISSING#", Nothing)
                    ElseIf IsNothing(ObjectReader.ParseError) Then
                        Me.CodeMessages.Add(CALReader.CurrentLocation.Position, "#RTN_VALUE_MISSING#", Nothing)
                    Else
                        Me.CodeMessages.Add(CALReader.CurrentLocation.Position, ObjectReader.ParseError, Nothing)
                    End If
                    Return False
                End Try
            End If

            Return Me.LoadObjects(CALReader, ObjectReader)

        End Function

        ''' <summary>
        ''' Wraps the raw bytes in a SourceCursor, hands its code to the reader and lets the
        ''' converter read all objects. Zero objects gives a message at (0,0). Otherwise a
        ''' ParseError gives a message at the reader position. Objs is assigned even when False is
        ''' returned, so ObjAtOffset can still see partially read objects.
        ''' </summary>
        Private Function LoadObjects(CALReader As Conversion.ObjReader, ObjectReader As Conversion.CALCodeToObj) As Boolean

            Me.CodeStream = New SourceCursor(pCALCode)
            CALReader.CALCode = Me.CodeStream.CALCode
            Me.Objs = ObjectReader.Objs(CALReader)

            If Me.Objs.Count = 0 Then
                Me.CodeMessages.Add(New Navigate.Position(0, 0), "#RTN_VALUE_MISSING#", Nothing)
                Return False
            End If

            If IsNothing(ObjectReader.ParseError) Then
                Return True
            End If

            Me.CodeMessages.Add(CALReader.CurrentLocation.Position, ObjectReader.ParseError, Nothing)
            Return False

        End Function


        ''' <summary>
        ''' Before any tree exists, this returns an empty collection rather than Nothing. A
        ''' collapsed selection yields at most one container. For example, with start=end=120 the
        ''' deepest node at 120 (or the root) picks its best container. A range such as 100–180
        ''' yields one container per collected node that has one.
        ''' </summary>
        Public Function ActivePropertyContainers(startOffset As Integer, endOffset As Integer) As Collection(Of IPropertyContainer)
            Dim Containers As New Collection(Of IPropertyContainer)
            If IsNothing(Me.ObjectTree) Then
                Return Containers
            End If
            Dim Node As IObjectNode
            If startOffset = endOffset Then
                Node = Me.ObjectTree.FindDescendantNode(endOffset)
                If IsNothing(Node) Then
                    Node = Me.ObjectTree
                End If
                Dim Container As IPropertyContainer = Node.GetBestPropertyContainer()
                If Not IsNothing(Container) Then
                    Containers.Add(Container)
                End If
            Else
                Dim ObjectNodes As New Collection(Of ObjectNodeBase)
                Me.ObjectTree.CollectNodesInRange(startOffset, endOffset, ObjectNodes)
                For Each Node In ObjectNodes
                    If Not IsNothing(Node.PropertyContainer) Then
                        Containers.Add(Node.PropertyContainer)
                    End If
                Next
            End If
            Return Containers
        End Function

        ''' <summary>
        ''' Linear scan with inclusive bounds on both ends: a token spanning 10–14 matches offsets
        ''' 10 through 14. The earliest added token wins where tokens overlap.
        ''' </summary>
        Public Function GetIdentifierToken(offset As Integer) As Compiler.Tokens.IToken
            For Each Item As Compiler.Tokens.IToken In Me.IdentificationTokens
                If Not (offset < Item.StartOffset) And Not (offset > Item.EndOffset) Then
                    Return Item
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Unlike GetIdentifierToken, a covering token without Identity or Entity does not end the
        ''' search. Later tokens covering the same offset are still tried.
        ''' </summary>
        Public Function GetIdentifierEntity(offset As Integer) As IEntity
            For Each Item As Compiler.Tokens.IToken In Me.IdentificationTokens
                If Not (offset < Item.StartOffset) And Not (offset > Item.EndOffset) Then
                    If Not IsNothing(Item.Identity) Then
                        If Not IsNothing(Item.Identity.Entity) Then
                            Return Item.Identity.Entity
                        End If
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The tokens of a C/AL text, in order, covering all of it: what the editor's lexer classifies.
        ''' </summary>
        Public Shared Iterator Function Tokenize(code As String) As IEnumerable(Of Compiler.Tokens.IToken)
            ' The method is shared, so no Parser constructor may have run; keywords are
            ' initialized here as well.
            Compiler.Keywords.Initialize()
            Dim cursor As New SourceCursor(code)
            Dim token As Compiler.Tokens.IToken = Nothing
            ' The iterator is lazy: each step of the caller's enumeration reads one token. The
            ' loop ends when ReadToken returns False.
            While cursor.ReadToken(token)
                Yield token
            End While
        End Function

        ''' <summary>
        ''' Messages are tagged with the object currently being parsed. A NullReferenceException
        ''' follows if ActiveParseObject is Nothing.
        ''' </summary>
        Friend Sub AddError(token As Compiler.Tokens.IToken, message As String)
            Me.CodeMessages.Add(MessageType.Error, token, message, Me.ActiveParseObject.Obj)
        End Sub

        Friend Sub AddError(token As Compiler.Tokens.IToken, message As String, codeError As Errors.IError)
            Me.CodeMessages.Add(MessageType.Error, token, message, Me.ActiveParseObject.Obj, codeError)
        End Sub

        ''' <summary>
        ''' Inclusive range test, returning the first match in Objs order. Objs is Nothing until
        ''' LoadObjects has run, and the For Each then throws.
        ''' </summary>
        Public Function ObjAtOffset(offset As Integer) As CALObject.Obj
            For Each Obj As CALObject.Obj In Me.Objs
                If Not (Obj.Range.StartLocation.Offset > offset) And Not (Obj.Range.EndLocation.Offset < offset) Then
                    Return Obj
                End If
            Next
            Return Nothing
        End Function

        Friend Sub RegisterIdentifiers()
            ' Adds a token spanning from the start of the object's range to Obj.Location, named
            ' after the object, and binds the object to it.
            Dim Token As IToken = PlaceholderScope.AddIdentificationToken(Me.IdentificationTokens, New Navigate.Range(Me.ActiveParseObject.Obj.Range.StartLocation, Me.ActiveParseObject.Obj.Location), Me.ActiveParseObject.Obj.Name)
            Identifier.BindObjectReference(Me.ActiveParseObject.Obj, Token)
            For Each Container As Identification.Instance In Me.ActiveParseObject.Globals.KeyedInstances.Values
                If Not IsNothing(Container.Entity) Then
                    ' GetType Is tests for the exact type, so subclasses of EntityVariable are
                    ' skipped. Entities without a Variable are skipped silently as well.
                    If Container.Entity.GetType Is GetType(EntityVariable) Then
                        Dim Entity As EntityVariable = DirectCast(Container.Entity, EntityVariable)
                        If Entity.Variable IsNot Nothing Then
                            Dim VariableToken As IToken = PlaceholderScope.AddIdentificationToken(Me.IdentificationTokens, Entity.Variable.NameRange, Entity.Variable.Name)
                            Identifier.BindEntity(Entity, VariableToken)
                        End If
                    End If
                End If
            Next
        End Sub

    End Class

End Namespace
