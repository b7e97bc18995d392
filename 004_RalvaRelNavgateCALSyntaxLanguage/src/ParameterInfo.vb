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

  Public Shared Function GetParameterInfo(snapshot As ITextSnapshot, offSet As Integer, ByRef functionOffset As Integer) As ParameterInfoSession
    ' When the switch is on, any exception is reported and yields no session instead of reaching
    ' the editor.
    If Parsing.Settings.ErrorHandling Then
      Return getParameterInfoOnTextAfterAsync(snapshot, offSet, functionOffset)
    End If
    Return getParameterInfoOn(snapshot, offSet, functionOffset)
  End Function

  Private Shared Function getParameterInfoOnTextAfterAsync(e As ITextSnapshot, o As Integer, ByRef s As Integer) As ParameterInfoSession
    Try
      Return getParameterInfoOn(e, o, s)
    Catch ex As Exception
      ErrorDisplay.Display(ex)
    End Try
    Return Nothing
  End Function

  Private Shared Function getParameterInfoOn(e As ITextSnapshot, o As Integer, ByRef s As Integer) As ParameterInfoSession
    Dim currentParser As Parser = EditorFunctions.GetParser(e)
    If currentParser IsNot Nothing Then
      If currentParser.ObjectTree IsNot Nothing Then
        Dim n As IObjectNode = currentParser.ObjectTree.FindDescendantNode(EditorFunctions.GetParseData(e).OldOffset(e, o))
        If n IsNot Nothing Then
          Return getParameterinfoAsync(n, e, o, s)
        End If
      End If
    End If
    Return Nothing
  End Function

  Private Shared Function getParameterInfoFromProcedure(e As Procedure, o As ITextSnapshot, s As Integer, ByRef x As Integer) As ParameterInfoSession
    If e.CompileUnit Is Nothing Then
      Return Nothing
    End If
    Return getParameterInfoFromUnit(e.CompileUnit, o, s, x)
  End Function

  Private Shared Function getParameterInfoFromUnit(e As CompileUnit, o As ITextSnapshot, s As Integer, ByRef x As Integer) As ParameterInfoSession
    Dim parameterIndex As Integer = 0
    Dim foundEntity As IEntity = Nothing
    Dim offset As Integer = s
    If CStr(o.GetReader(s - 1).Character) = "" Then
      offset = s - 1
    End If
    Dim reader As ITextSnapshotReader = o.GetReader(offset)
    ' Only the cursor's line is recompiled. Its start offset is passed so that node and token
    ' offsets line up with snapshot offsets.
    e.AnalyzeLine(reader.SnapshotLine.Text, reader.SnapshotLine.StartOffset)
    Dim mainNode As ISyntaxNode = e.SyntaxNodeLine
    Dim node As ISyntaxNode = mainNode?.GetNodeBeforeOffset(NodeType.FunctionCall, offset)
    If node Is Nothing Then
      Return Nothing
    End If
    For Each token As IToken In node.Tokens
      ' Only text before the cursor counts. Tokens starting at or after it are ignored.
      If token.StartOffset >= offset Then
        Continue For
      End If
      ' Commas before the cursor give the zero-based argument index. For example, "f(a, b" at the
      ' end gives index 1.
      If token.Id = TokenId.Comma Then
        parameterIndex += 1
      End If
      If token.Type = TokenType.Empty Then
        Continue For
      End If
      ' x must be 0 on entry. Only the first non-whitespace token before the cursor sets x and the
      ' entity. If x is already nonzero, no entity is found and Nothing is returned.
      If x <> 0 Then
        Continue For
      End If
      x = token.StartOffset
      Dim tokenIdentity As Identity = token.Identity
      foundEntity = tokenIdentity.Entity
    Next
    If foundEntity Is Nothing Then
      Return Nothing
    End If
    Dim session As ParameterInfoSession = New ParameterInfoSession()
    session.Signatures.Add(New SignatureItem(newSignatureItem(foundEntity, parameterIndex), ""))
    Return session
  End Function

  Private Shared Function newSignatureItem(e As IEntity, o As Integer) As ParameterizedContentProvider
    Dim s As ParameterizedContentProvider
    Select Case e.EntityType
      Case EntityType.GlobalProcedure, EntityType.LocalProcedure
        Dim procedureEntity As IEntity = e
        s = New ParameterizedContentProvider(procedureEntity.Name, procedureEntity.ReturnValue, CommonImageProvider.EntityImage(procedureEntity))
        s._parameters = procedureEntity.Parameters
        s.ParameterIndex = o
        Return s
      Case EntityType.SystemFunction
        Dim functionEntity As IEntity = e
        s = New ParameterizedContentProvider(functionEntity.Name, functionEntity.ReturnValue, CommonImageProvider.EntityImage(functionEntity))
        s._parameters = functionEntity.Parameters
        s.ParameterIndex = o
        Return s
      Case EntityType.MemberFunction
        ' An unnamed record function lists the table's first key, taken as the primary key,
        ' instead of declared parameters. With no keys, there is no signature.
        If e.Name = "" Then
          Dim tableKeys As KeyCollection = ReferenceManager.GetKeys(e.ObjectNo)
          If tableKeys Is Nothing Then
            Return Nothing
          End If
          If tableKeys.Keys.Count <= 0 Then
            Return Nothing
          End If
          Dim primaryKey As EntityKey = tableKeys.Keys(0)
          s = New ParameterizedContentProvider(e.Name, e.ReturnValue, CommonImageProvider.EntityImage(primaryKey))
          Dim keyParameters As Parameters = New Parameters()
          ' Parameters follow key field order. A key field with no matching table field member
          ' adds no parameter, so the indexes then shift.
          For Each keyField As Field In primaryKey.Fields
            Dim tableMembers As Members = ReferenceManager.GetPublicMembers(ObjectType.Table, e.ObjectNo)
            For Each member As IEntity In tableMembers.Items.Values
              If member.EntityType = EntityType.Field And member.Name = keyField.Name Then
                keyParameters.AddParameter(keyField.Name, member.ReturnValue, RepeatableType.One, False)
              End If
            Next
          Next
          s._parameters = keyParameters
          s.ParameterIndex = o
          Return s
        End If
        s = New ParameterizedContentProvider(e.Name, e.ReturnValue, CommonImageProvider.EntityImage(e))
        s._parameters = e.Parameters
        s.ParameterIndex = o
        Return s
      Case Else
        Return Nothing
    End Select
  End Function

  ''' <summary>
  ''' Parameter info is given inside procedure code only.
  ''' </summary>
  Private Shared Function getParameterinfoAsync(n As IObjectNode, e As ITextSnapshot, o As Integer, ByRef s As Integer) As ParameterInfoSession
    Dim procedureNode As ObjectNodeProcedure = TryCast(n, ObjectNodeProcedure)
    If procedureNode Is Nothing OrElse procedureNode.Procedure Is Nothing Then
      Return Nothing
    End If
    Return getParameterInfoFromProcedure(procedureNode.Procedure, e, o, s)
  End Function

End Class
