' Builds the IntelliPrompt parameter-info popup for a call being typed in the editor. The public
' entry point can wrap the work in an exception handler. It then looks up the object-tree node at
' the caret and continues only when that node is a procedure with a compile unit. The caret's line
' is re-analyzed with that unit to find the enclosing function call. The call's tokens before the
' caret give the called entity and the zero-based argument index, which become one signature
' carrying name, return value, image and parameter list.
Imports ActiproSoftware.Text
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Compiler.SyntaxNodes
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.References.Entities
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing

Partial Public NotInheritable Class ParameterInfo

  ''' <summary>
  ''' functionOffset is filled by reference with the start offset of the called name when an entity
  ''' is found, so the caller learns where the call begins.
  ''' </summary>
  Public Shared Function GetParameterInfo(snapshot As ITextSnapshot, offSet As Integer, ByRef functionOffset As Integer) As ParameterInfoSession
    If Parsing.Settings.ErrorHandling Then
      Return getParameterInfoSafe(snapshot, offSet, functionOffset)
    End If
    Return getParameterInfoOn(snapshot, offSet, functionOffset)
  End Function

  ''' <summary>
  ''' Any exception while building the session is passed to ErrorDisplay and turned into Nothing, so
  ''' the editor shows no popup instead of failing.
  ''' </summary>
  Private Shared Function getParameterInfoSafe(snapshot As ITextSnapshot, offset As Integer, ByRef functionOffset As Integer) As ParameterInfoSession
    Try
      Return getParameterInfoOn(snapshot, offset, functionOffset)
    Catch ex As Exception
      ErrorDisplay.Display(ex)
    End Try
    Return Nothing
  End Function

  Private Shared Function getParameterInfoOn(snapshot As ITextSnapshot, offset As Integer, ByRef functionOffset As Integer) As ParameterInfoSession
    Dim currentParser As Parser = EditorFunctions.GetParser(snapshot)
    If currentParser IsNot Nothing Then
      If currentParser.ObjectTree IsNot Nothing Then
        ' The tree is searched with the offset returned by the parse data's OldOffset for this
        ' snapshot, not with the raw caret offset.
        Dim node As IObjectNode = currentParser.ObjectTree.FindDescendantNode(EditorFunctions.GetParseData(snapshot).OldOffset(snapshot, offset))
        If node IsNot Nothing Then
          Return getParameterInfoFromNode(node, snapshot, offset, functionOffset)
        End If
      End If
    End If
    Return Nothing
  End Function

  Private Shared Function getParameterInfoFromProcedure(procedure As Procedure, snapshot As ITextSnapshot, offset As Integer, ByRef functionOffset As Integer) As ParameterInfoSession
    If procedure.CompileUnit Is Nothing Then
      Return Nothing
    End If
    Return getParameterInfoFromUnit(procedure.CompileUnit, snapshot, offset, functionOffset)
  End Function

  Private Shared Function getParameterInfoFromUnit(compileUnit As CompileUnit, snapshot As ITextSnapshot, caretOffset As Integer, ByRef functionOffset As Integer) As ParameterInfoSession
    Dim parameterIndex As Integer = 0
    Dim foundEntity As IEntity = Nothing
    Dim offset As Integer = caretOffset
    If CStr(snapshot.GetReader(caretOffset - 1).Character) = "" Then
      offset = caretOffset - 1
    End If
    ' Only the caret's own line is analyzed. Its start offset is passed along with its text so
    ' node and token offsets can be compared with the caret offset below.
    Dim reader As ITextSnapshotReader = snapshot.GetReader(offset)
    compileUnit.AnalyzeLine(reader.SnapshotLine.Text, reader.SnapshotLine.StartOffset)
    Dim mainNode As ISyntaxNode = compileUnit.SyntaxNodeLine
    ' The nearest function-call node before the caret decides which call is described. With no
    ' analyzed line or no such node, there is nothing to show.
    Dim node As ISyntaxNode = mainNode?.GetNodeBeforeOffset(NodeType.FunctionCall, offset)
    If node Is Nothing Then
      Return Nothing
    End If
    For Each token As IToken In node.Tokens
      ' Tokens at or after the caret are ignored, so a comma right after the caret does not
      ' advance the argument index.
      If token.StartOffset >= offset Then
        Continue For
      End If
      ' Each comma before the caret moves to the next argument. For example, in MyFunc(a, b with
      ' the caret after b, one comma precedes the caret, so parameterIndex is 1, the second
      ' parameter.
      If token.Id = TokenId.Comma Then
        parameterIndex += 1
      End If
      ' Empty tokens are skipped only after the comma check, and they can never become the called
      ' entity.
      If token.Type = TokenType.Empty Then
        Continue For
      End If
      ' functionOffset must be 0 on entry. Only the first non-whitespace token before the cursor sets functionOffset and the
      ' entity. If functionOffset is already nonzero, no entity is found and Nothing is returned.
      If functionOffset <> 0 Then
        Continue For
      End If
      functionOffset = token.StartOffset
      ' The entity behind the first qualifying token's identity is taken as the procedure or
      ' function being called.
      Dim tokenIdentity As Identity = token.Identity
      foundEntity = tokenIdentity.Entity
    Next
    ' If that token carried no entity, no session is created.
    If foundEntity Is Nothing Then
      Return Nothing
    End If
    Dim session As ParameterInfoSession = New ParameterInfoSession()
    session.Signatures.Add(New SignatureItem(newSignatureItem(foundEntity, parameterIndex), ""))
    Return session
  End Function

  ''' <summary>
  ''' Maps an entity to a content provider whose ParameterIndex marks the current argument. Only
  ''' global and local procedures, system functions and member functions get a provider; any other
  ''' entity type yields Nothing.
  ''' </summary>
  Private Shared Function newSignatureItem(entity As IEntity, parameterIndex As Integer) As ParameterizedContentProvider
    Dim provider As ParameterizedContentProvider
    Select Case entity.EntityType
      Case EntityType.GlobalProcedure, EntityType.LocalProcedure
        Dim procedureEntity As IEntity = entity
        provider = New ParameterizedContentProvider(procedureEntity.Name, procedureEntity.ReturnValue, CommonImageProvider.EntityImage(procedureEntity))
        provider._parameters = procedureEntity.Parameters
        provider.ParameterIndex = parameterIndex
        Return provider
      Case EntityType.SystemFunction
        Dim functionEntity As IEntity = entity
        provider = New ParameterizedContentProvider(functionEntity.Name, functionEntity.ReturnValue, CommonImageProvider.EntityImage(functionEntity))
        provider._parameters = functionEntity.Parameters
        provider.ParameterIndex = parameterIndex
        Return provider
      Case EntityType.MemberFunction
        ' A member function with an empty name takes its parameters from the table's first key
        ' instead of its own parameter list.
        If entity.Name = "" Then
          Dim tableKeys As KeyCollection = ReferenceManager.GetKeys(entity.ObjectNo)
          If tableKeys Is Nothing Then
            Return Nothing
          End If
          If tableKeys.Keys.Count <= 0 Then
            Return Nothing
          End If
          ' The first key returned by ReferenceManager for the object number is used. With no key
          ' collection or no keys there is no signature.
          Dim primaryKey As EntityKey = tableKeys.Keys(0)
          provider = New ParameterizedContentProvider(entity.Name, entity.ReturnValue, CommonImageProvider.EntityImage(primaryKey))
          Dim keyParameters As Parameters = New Parameters()
          ' One parameter is added per key field, in key order, typed with the ReturnValue of the
          ' table's public field member of the same name. A key field with no matching member adds
          ' nothing.
          For Each keyField As Field In primaryKey.Fields
            Dim tableMembers As Members = ReferenceManager.GetPublicMembers(ObjectType.Table, entity.ObjectNo)
            For Each member As IEntity In tableMembers.Items.Values
              If member.EntityType = EntityType.Field And member.Name = keyField.Name Then
                keyParameters.AddParameter(keyField.Name, member.ReturnValue, RepeatableType.One, False)
              End If
            Next
          Next
          provider._parameters = keyParameters
          provider.ParameterIndex = parameterIndex
          Return provider
        End If
        provider = New ParameterizedContentProvider(entity.Name, entity.ReturnValue, CommonImageProvider.EntityImage(entity))
        provider._parameters = entity.Parameters
        provider.ParameterIndex = parameterIndex
        Return provider
      Case Else
        Return Nothing
    End Select
  End Function

  ''' <summary>
  ''' Parameter info is given inside procedure code only.
  ''' </summary>
  Private Shared Function getParameterInfoFromNode(node As IObjectNode, snapshot As ITextSnapshot, offset As Integer, ByRef functionOffset As Integer) As ParameterInfoSession
    ' Any other node type, or a procedure node without a procedure, yields no popup.
    Dim procedureNode As ObjectNodeProcedure = TryCast(node, ObjectNodeProcedure)
    If procedureNode Is Nothing OrElse procedureNode.Procedure Is Nothing Then
      Return Nothing
    End If
    Return getParameterInfoFromProcedure(procedureNode.Procedure, snapshot, offset, functionOffset)
  End Function

End Class
