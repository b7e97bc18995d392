Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing
Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.Parsing.References.Entities
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro

Partial Public NotInheritable Class GoToDefinition
    ''' <summary>
    ''' With Parsing.Settings.ErrorHandling on, a failed lookup is logged and yields Nothing. With it off, exceptions
    ''' reach the caller.
    ''' </summary>
    Public Shared Function GetDefinition(ByVal snapshot As ITextSnapshot, ByVal offset As Int32) As ObjectPosition
        If Parsing.Settings.ErrorHandling Then
            Return GetDefinitionSafe(snapshot, offset)
        End If
        Return FindDefinition(snapshot, offset)
    End Function
    ''' <summary>
    ''' Any exception is logged through ErrorDisplay.Display and reported as no definition.
    ''' </summary>
    Private Shared Function GetDefinitionSafe(ByVal snapshot As ITextSnapshot, ByVal offset As Int32) As ObjectPosition
        Try
            Return FindDefinition(snapshot, offset)
        Catch ex As Exception
            ErrorDisplay.Display(ex)
            Return Nothing
        End Try
    End Function
    Private Shared Function FindDefinition(ByVal snapshot As ITextSnapshot, ByVal offset As Int32) As ObjectPosition
        Dim result As ObjectPosition = Nothing
        Dim cParseData As CALParseData = EditorFunctions.GetParseData(snapshot)
        ' Before the first parse there is no definition to give.
        If cParseData Is Nothing Then Return Nothing
        ' The node lookup below uses this offset from the parse data, not offset itself.
        Dim oldOffset As Int32 = cParseData.OldOffset(snapshot, offset)
        If cParseData.Parser.ObjectTree IsNot Nothing Then
            Dim node As IObjectNode = cParseData.Parser.ObjectTree.FindDescendantNode(oldOffset)
            If node IsNot Nothing Then
                result = GetNodeDefinition(node, snapshot, oldOffset)
            End If
        End If
        If result IsNot Nothing Then
            ' The position is recomputed against snapshot only when the result names no object or
            ' ContainsObj holds for its object. Otherwise Position stays as built.
            If result.ObjectNo = 0 OrElse cParseData.ContainsObj(result.ObjectType, result.ObjectNo) Then
                result.Position = CALFunctions.NewPosition(cParseData.Snapshot, snapshot, result.Position)
            End If
        End If
        Return result
    End Function

    Private Shared Function GetProcedureDefinition(ByVal procedure As Procedure, ByVal offset As Int32) As ObjectPosition
        ' An offset before the procedure's start is resolved against its variables. The first
        ' variable whose range holds offset, with both ends inclusive, wins. No match gives Nothing.
        If offset < procedure.CodeRange.StartLocation.Offset Then
            For Each variable As Variable In procedure.Variables
                If Not variable.Range.StartLocation.Offset > offset And variable.Range.EndLocation.Offset >= offset Then
                    Return GetVariableDefinition(variable)
                End If
            Next
            Return Nothing
        End If
        If procedure.CompileUnit Is Nothing Then Return Nothing
        Return GetCompileUnitDefinition(procedure.CompileUnit, offset)
    End Function

    Private Shared Function GetVariableDefinition(ByVal variable As Variable) As ObjectPosition
        ' Only value types 1 through 19 inclusive produce a position. Anything else gives Nothing.
        If Not (Not CInt(variable.Value.ValueType) < 1 And CInt(variable.Value.ValueType) < 20) Then
            Return Nothing
        Else
            Dim valueKind As Int32 = CInt(variable.Value.ValueType)
            Return New ObjectPosition(valueKind, variable.Value.ObjectNo, New Position(0, 0))
        End If
    End Function

    Private Shared Function GetCompileUnitDefinition(ByVal compileUnit As CompileUnit, ByVal offset As Int32) As ObjectPosition
        ' Nothing is returned when there is no token at offset or the token has no entity.
        Dim token As IToken = compileUnit.TokenAtOffset(offset)
        If token Is Nothing Then Return Nothing
        If token.Identity Is Nothing OrElse token.Identity.Entity Is Nothing Then Return Nothing
        Return token.Identity.Entity.ObjectPosition()
    End Function

    Private Shared Function GetEntityDefinition(ByVal snapshot As ITextSnapshot, ByVal offset As Int32) As ObjectPosition
        Dim cParseData As CALParseData = EditorFunctions.GetParseData(snapshot)
        Dim entity As IEntity = cParseData.Parser.GetIdentifierEntity(offset)
        If entity Is Nothing Then Return Nothing
        Return entity.ObjectPosition()
    End Function

    ''' <summary>
    ''' Inside a procedure the definition is looked up in its variables and code; anywhere else
    ''' it is the entity of the identifier the parser registered at the offset.
    ''' </summary>
    Private Shared Function GetNodeDefinition(ByVal node As IObjectNode, ByVal snapshot As ITextSnapshot, ByVal offset As Int32) As ObjectPosition
        Dim procedureNode As ObjectNodeProcedure = TryCast(node, ObjectNodeProcedure)
        If procedureNode IsNot Nothing AndAlso procedureNode.Procedure IsNot Nothing Then
            Return GetProcedureDefinition(procedureNode.Procedure, offset)
        End If
        Return GetEntityDefinition(snapshot, offset)
    End Function

End Class
