' Compiles either a procedure's code range or a single property value into a syntax-node tree,
' reading tokens from the shared Cursor and passing each to CurrentNode through Prepare, then
' AddToken or Tokens.Add, then Finish. The procedure constructor prepares for BuildProcedure and
' the property constructor for BuildProperty. Cursor and ActiveParseObject are used without
' checks, so they must be assigned before a build. After a build, AnalyzeLine re-parses one edited
' line against the stored tree for code assistance, and the token lookups share the remembered
' offset of the last token found.
Imports RalvaRel.Navgate.Parsing.CALObject

Namespace Compiler
  Partial Public NotInheritable Class CompileUnit
    ''' <summary>
    ''' Filled by BuildProcedure with the procedure's instances plus the one added by
    ''' AddTableRecordLocal.
    ''' </summary>
    Private _localInstances As Identification.Instances
    ''' <summary>
    ''' The collecting loops read this property again before every Prepare, AddToken and Finish
    ''' call, so whatever node it holds at that moment receives the token.
    ''' </summary>
    Private _currentNode As SyntaxNodes.ISyntaxNode
    Private _ownerProcedure As CALObject.Procedure
    Private _ownerProperty As Properties.IProperty
    ''' <summary>
    ''' Exclusive limit for procedure code: a token starting at or past it ends collection and is
    ''' not added to any node.
    ''' </summary>
    Private _endOffset As Integer
    Private _cursor As SourceCursor
    ''' <summary>
    ''' Receives every identifier token read during a build; nothing here clears it, so a second
    ''' build on the same unit appends.
    ''' </summary>
    Private _identificationTokens As New ObjectModel.Collection(Of Tokens.IToken)
    Private _messages As New Parsing.CodeMessages
    Private _syntaxNodeMain As SyntaxNodes.ISyntaxNode
    Private _syntaxNodeLine As SyntaxNodes.SyntaxNodeMainProcedure
    ''' <summary>
    ''' Start offset of the token last returned by TokenAtOffset or LineTokenAtOffset, or 0 after a
    ''' None token; GetPreviousToken reads it.
    ''' </summary>
    Private _previousTokenOffset As Integer
    ''' <summary>
    ''' Token-based messages are kept only past this offset, so the first one needs a start offset
    ''' above 0.
    ''' </summary>
    Private _lastMessageOffset As Integer
    ''' <summary>
    ''' Ranges of With blocks; AnalyzeLine re-enters those that cover the analysed offset.
    ''' </summary>
    Private _withScopes As New ObjectModel.Collection(Of Parsing.WithScope)
    Private _activeParse As Parsing.ParseObject

    Public Property Locals As Identification.Instances
      Get
        Return _localInstances
      End Get
      Set(value As Identification.Instances)
        _localInstances = value
      End Set
    End Property

    Friend Property CurrentNode As SyntaxNodes.ISyntaxNode
      Get
        Return _currentNode
      End Get
      Set(value As SyntaxNodes.ISyntaxNode)
        _currentNode = value
      End Set
    End Property

#Region "    Compile Targets"
    Public Property Procedure As CALObject.Procedure
      Get
        Return _ownerProcedure
      End Get
      Set(value As CALObject.Procedure)
        _ownerProcedure = value
      End Set
    End Property

    Private Property OwnerProperty As Properties.IProperty
      Get
        Return _ownerProperty
      End Get
      Set(value As Properties.IProperty)
        _ownerProperty = value
      End Set
    End Property

    Private Property EndOffset As Integer
      Get
        Return _endOffset
      End Get
      Set(value As Integer)
        _endOffset = value
      End Set
    End Property

    Friend Property Cursor As SourceCursor
      Get
        Return _cursor
      End Get
      Set(value As SourceCursor)
        _cursor = value
      End Set
    End Property
#End Region

    Friend Property IdentificationTokens As ObjectModel.Collection(Of Tokens.IToken)
      Get
        Return _identificationTokens
      End Get
      Set(value As ObjectModel.Collection(Of Tokens.IToken))
        _identificationTokens = value
      End Set
    End Property

    ''' <summary>
    ''' Compile Errors And Messages
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property CodeMessages As Parsing.CodeMessages
      Get
        Return _messages
      End Get
      Set(value As Parsing.CodeMessages)
        _messages = value
      End Set
    End Property

    ''' <summary>
    ''' The main syntax node for the multiline parse (ie procedure, property etc...)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SyntaxNodeMain As SyntaxNodes.ISyntaxNode
      Get
        Return _syntaxNodeMain
      End Get
      Set(value As SyntaxNodes.ISyntaxNode)
        _syntaxNodeMain = value
      End Set
    End Property

    Public Property SyntaxNodeLine As SyntaxNodes.SyntaxNodeMainProcedure
      Get
        Return _syntaxNodeLine
      End Get
      Set(value As SyntaxNodes.SyntaxNodeMainProcedure)
        _syntaxNodeLine = value
      End Set
    End Property

    Friend Property WithScopes As ObjectModel.Collection(Of Parsing.WithScope)
      Get
        Return _withScopes
      End Get
      Set(value As ObjectModel.Collection(Of Parsing.WithScope))
        _withScopes = value
      End Set
    End Property

    Public Property ActiveParseObject As Parsing.ParseObject
      Get
        Return _activeParse
      End Get
      Set(value As Parsing.ParseObject)
        _activeParse = value
      End Set
    End Property

    ''' <summary>
    ''' OwnerProperty stays Nothing on a unit made this way, so only BuildProcedure applies to it.
    ''' </summary>
    Public Sub New(procedure2 As CALObject.Procedure)
      Me.Procedure = procedure2
    End Sub

#Region "   Build Procedure"
    ''' <summary>
    ''' Builds the local instance table first, so Locals exists even when the procedure has no code
    ''' range.
    ''' </summary>
    Friend Sub BuildProcedure()
      Locals = New Identification.Instances
      Locals.AddProcedureInstances(ActiveParseObject.Obj, Procedure)
      AddTableRecordLocal()
      ' Code is read only after a line that Procedure recognises (see ParseCode); without it there
      ' is no code range and nothing to compile.
      If Procedure.CodeRange.StartLocation Is Nothing Then Return
      ' For a procedure under a property of type bdd, the matching local instance, if Locals holds
      ' it, is pushed onto the parse scope for the whole token pass and popped after
      ' CollectTokens.
      Dim usesFormScope As Boolean = Procedure.ParentProperty IsNot Nothing AndAlso Procedure.ParentProperty.PropertyId = Properties.PropertyType.bdd
      If usesFormScope Then
        If Locals.KeyedInstances.ContainsKey(StaticInitializer.awo("MZ\")) Then
          ActiveParseObject.Scope.AddObject(New Identification.Identity(Locals.KeyedInstances(StaticInitializer.awo("MZ\"))))
        End If
      End If
      ' Positions the shared cursor at the start of the code and bounds the pass at the code
      ' range's end.
      Cursor.OffSet = Procedure.CodeRange.StartLocation.Offset
      EndOffset = Procedure.CodeRange.EndLocation.Offset
      ' The main node starts at the start of the whole procedure range, not at the start of the
      ' code range the cursor reads.
      Me.SyntaxNodeMain = New SyntaxNodes.SyntaxNodeMainProcedure(Me, Procedure.Range.StartLocation.Offset)
      CollectTokens()
      If usesFormScope Then
        ActiveParseObject.Scope.RemoveObject()
      End If
    End Sub
#End Region

    Public Sub New(property2 As Properties.IProperty)
      Me.OwnerProperty = property2
    End Sub

#Region "   SingleLineExpressions"
    ''' <summary>
    ''' Reads from the start of the property's value up to the end of its whole range into an
    ''' expression node typed by the property type's ValueType.
    ''' </summary>
    Friend Sub BuildProperty()
      Cursor.OffSet = OwnerProperty.ValueRange.StartLocation.Offset
      EndOffset = OwnerProperty.Range.EndLocation.Offset
      SyntaxNodeMain = New SyntaxNodes.SyntaxNodeMainExpression(Me, Properties.PropertyType.GetById(OwnerProperty.PropertyId).ValueType, OwnerProperty.Range.StartLocation.Offset)
      CollectPropertyTokens()
      ' CollectPropertyTokens only closes the children of the main node, so the main node itself
      ' is closed here.
      SyntaxNodeMain.Close(Nothing)
    End Sub
#End Region

#Region "   Procedures"
    ''' <summary>
    ''' Stops at the first token that starts at or past EndOffset, closing all open nodes at that
    ''' token's offset, or when the cursor runs out.
    ''' </summary>
    Private Sub CollectTokens()
      Dim token As Tokens.IToken = Nothing
      Cursor.PropertyValueMode = False
      While Cursor.ReadToken(token)
        If token.Id = Tokens.TokenId.Break Then
          ' Inside a Switch node a Break token is re-read as an identifier; this precedes the
          ' identifier check so the converted token is collected too.
          If CurrentNode.Type = SyntaxNodes.NodeType.Switch Then
            token = DirectCast(token, BreakToken).AsIdentifier()
          End If
        End If
        If token.Id = Tokens.TokenId.Identifier Then IdentificationTokens.Add(token)
        If token.StartOffset >= EndOffset Then
          CloseNodes(SyntaxNodeMain, token.StartOffset)
          Return
        End If
        CurrentNode.Prepare(token)
        ' Tokens of type Empty skip AddToken and go straight into the node's token list.
        If token.Type = Tokens.TokenType.Empty Then
          CurrentNode.Tokens.Add(token)
        Else
          CurrentNode.AddToken(token)
          ' A Text token whose last character differs from the one this call yields gets an error
          ' message at that token.
          If token.Id = Tokens.TokenId.Text AndAlso Right(token.Text, 1) <> StaticInitializer.awo(ChrW(24)) Then
            AddMessage(token, StaticInitializer.awo("kZGK" & ChrW(31) & "VL" & ChrW(31) & "QPK" & ChrW(31) & "\SPLZ[" & ChrW(17)))
          End If
        End If
        CurrentNode.Finish(token)
      End While
    End Sub

    ''' <summary>
    ''' Ends at the first token past the range, at the first semicolon, or, in property-value mode,
    ''' at the first CloseProperty.
    ''' </summary>
    Private Sub CollectPropertyTokens()
      Dim skipToken As Boolean
      Dim hasTerminatingChar As Boolean
      Dim token As Tokens.IToken = Nothing
      Dim isFirstToken As Boolean = True
      Cursor.PropertyValueMode = False
      While Cursor.ReadToken(token)
        If token.Id = Tokens.TokenId.Identifier Then IdentificationTokens.Add(token)
        ' A leading OpenProperty switches the cursor to property-value mode, where only CloseProperty ends the
        ' value; otherwise a semicolon does.
        If isFirstToken Then
          If token.Id = Tokens.TokenId.OpenProperty Then
            Cursor.PropertyValueMode = True
            ' The opening OpenProperty is only a marker and is not passed to any node.
            skipToken = True
          End If
          isFirstToken = False
        End If
        ' hasTerminatingChar is never reset, but every path that sets it returns at once.
        If token.StartOffset >= EndOffset Then hasTerminatingChar = True
        If Cursor.PropertyValueMode Then
          If token.Id = Tokens.TokenId.CloseProperty Then hasTerminatingChar = True
        ElseIf token.Id = Tokens.TokenId.SemiColon Then
          hasTerminatingChar = True
        End If
        If hasTerminatingChar Then
          CloseNodes(SyntaxNodeMain, token.StartOffset)
          Return
        End If
        ' The skip comes after the terminator checks, so an opening token already past EndOffset
        ' still ends the value.
        If skipToken Then
          skipToken = False
          Continue While
        End If
        CurrentNode.Prepare(token)
        If token.Type = Tokens.TokenType.Empty Then
          CurrentNode.Tokens.Add(token)
        Else
          CurrentNode.AddToken(token)
        End If
        CurrentNode.Finish(token)
      End While
    End Sub
#End Region

#Region "   Intellisense And Other Code Assistance"
    ''' <summary>
    ''' Rebuilds one edited line into SyntaxNodeLine. It replays the stored tokens of the closest
    ''' preceding Procedure-type node up to offset, then the new line's tokens, so the line is
    ''' parsed in the context of the statement before it.
    ''' </summary>
    Public Sub AnalyzeLine(line As String, offset As Integer)
      Dim token As Tokens.IToken = Nothing
      SyntaxNodeLine = Nothing
      If SyntaxNodeMain Is Nothing Then Return
      ' A fixed suffix is appended to the line before tokenizing.
      Dim lineCursor As New SourceCursor(line & StaticInitializer.awo("25"))
      Dim lineSyntaxNode = NodeBeforeOffset(SyntaxNodeMain, SyntaxNodes.NodeType.Procedure, offset)
      If lineSyntaxNode Is Nothing Then Return

      For Each withScopeItem In WithScopes
        ' Keeps scopes with StartOffset <= offset < EndOffset; for a With spanning 100 to 200,
        ' offset 150 qualifies and 200 does not.
        If Not (withScopeItem.StartOffset > offset) And withScopeItem.EndOffset > offset Then
          ActiveParseObject.Scope.ReenterWith(withScopeItem)
        End If
      Next

      Cursor.MoveToToken(lineSyntaxNode.Tokens(0))
      SyntaxNodeLine = New SyntaxNodes.SyntaxNodeMainProcedure(Me)
      CurrentNode = SyntaxNodeLine

      While Cursor.ReadToken(token)
        CurrentNode.Prepare(token)
        If token.Type = Tokens.TokenType.Empty Then
          CurrentNode.Tokens.Add(token)
        Else
          CurrentNode.AddToken(token)
        End If
        CurrentNode.Finish(token)
        ' Replay ends at the first stored token reaching offset; when that token is multi-line
        ' comment text the method returns before the new line is parsed.
        If token.EndOffset >= offset Then
          If token.Id = Tokens.TokenId.MultiLineCommentText Then Return
          Exit While
        End If
      End While

      While lineCursor.ReadToken(token)
        With token.StartLocation
          ' Line tokens are counted from the line's start, so they are shifted by offset: a token
          ' at 3 with offset 120 is placed at 123.
          .Offset += offset
        End With
        With token.EndLocation
          .Offset += offset
        End With
        CurrentNode.Prepare(token)
        If token.Type = Tokens.TokenType.Empty Then
          CurrentNode.Tokens.Add(token)
        Else
          CurrentNode.AddToken(token)
        End If
        CurrentNode.Finish(token)
      End While

      ' Closes every node of the line tree still open after the line's last token.
      CloseNodes(SyntaxNodeLine, offset + 10000)
      ' Undoes the ReenterWith calls made above.
      ActiveParseObject.Scope.LeaveReenteredWiths()
    End Sub
#End Region

#Region "   Static Methods"
    Public Shared Function NodeBeforeOffset(baseNode As SyntaxNodes.ISyntaxNode, nodeType As SyntaxNodes.NodeType, offset As Integer) As SyntaxNodes.ISyntaxNode
      ' Takes the node found at offset and from it the nearest node of nodeType before offset.
      Return baseNode.NodeAtOffset(offset).GetNodeBeforeOffset(nodeType, offset)
    End Function
#End Region

    Public Function TokenAtOffset(ByVal offset As Integer) As Tokens.IToken
      ' With no tree built, callers get a None token.
      If Me.SyntaxNodeMain Is Nothing Then Return New NoneToken
      Dim token = Me.SyntaxNodeMain.TokenAtOffset(offset)
      ' A None token resets the remembered offset to 0.
      If token.Id = Tokens.TokenId.None Then
        _previousTokenOffset = 0
        Return token
      End If
      _previousTokenOffset = token.StartOffset
      Return token
    End Function

    Public Function LineTokenAtOffset(ByVal offset As Integer, identifierIsPreferred As Boolean) As Tokens.IToken
      If Me.SyntaxNodeLine Is Nothing Then Return New NoneToken
      Dim token = Me.SyntaxNodeLine.TokenAtOffset(offset)
      ' When an identifier is preferred and the token at offset fails StandardHelpers.IsIdentifier, the
      ' token one position to the left is used if it passes, as when the caret sits just after a
      ' word.
      If identifierIsPreferred AndAlso Not StandardHelpers.IsIdentifier(token) Then
        Dim tokenBefore = Me.SyntaxNodeLine.TokenAtOffset(offset - 1)
        If StandardHelpers.IsIdentifier(tokenBefore) Then token = tokenBefore
      End If
      If token.Id = Tokens.TokenId.None Then
        _previousTokenOffset = 0
        Return token
      End If
      _previousTokenOffset = token.StartOffset
      Return token
    End Function

    Public Function GetPreviousToken() As Tokens.IToken
      ' Looks one position left of the last found token: if it started at 40, the line token
      ' covering 39 is returned; after a None token this looks up -1.
      Return LineTokenAtOffset(_previousTokenOffset - 1, False)
    End Function

    Friend Sub AddMessage(token As Tokens.IToken, text As String)
      ' Keeps at most one token-based error per source offset, and drops any raised at or before
      ' the last one recorded.
      If token.StartOffset > _lastMessageOffset Then
        CodeMessages.Add(Parsing.MessageType.Error, token, text, ActiveParseObject.Obj)
        _lastMessageOffset = token.StartOffset
      End If
    End Sub

    ''' <summary>
    ''' Position-based messages are never filtered and leave _lastMessageOffset unchanged.
    ''' </summary>
    Friend Sub AddMessage(ByVal startPosition As Navigate.Position, stopPosition As Navigate.Position, text As String)
      CodeMessages.Add(startPosition, stopPosition, text, ActiveParseObject.Obj)
    End Sub

    Public Overrides Function ToString() As String
      ' Shows the built tree when there is one.
      If SyntaxNodeMain IsNot Nothing Then
        Return SyntaxNodeMain.ToString
      End If
      Return MyBase.ToString()
    End Function

    ''' <summary>
    ''' Sets endOffset on node and on each descendant still open, where EndOffset is 0, and closes
    ''' every child that has tokens with its first token after its own children. Node itself is not
    ''' closed, and children without tokens get the offset but no Close call.
    ''' </summary>
    Private Shared Sub CloseNodes(node As SyntaxNodes.ISyntaxNode, endOffset As Integer)
      node.EndOffset = endOffset
      If node.ChildNodes IsNot Nothing Then
        For Each childNode In node.ChildNodes
          If childNode.EndOffset = 0 Then
            CloseNodes(childNode, endOffset)
            If childNode.Tokens.Count > 0 Then
              childNode.Close(childNode.Tokens(0))
            End If
          End If
        Next
      End If
    End Sub

  End Class
End Namespace
