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
    Private Shared Function GetDefinitionSafe(ByVal e As ITextSnapshot, ByVal o As Int32) As ObjectPosition
        Try
            Return FindDefinition(e, o)
        Catch ex As Exception
            ErrorDisplay.Display(ex)
            Return Nothing
        End Try
    End Function
    Private Shared Function FindDefinition(ByVal e As ITextSnapshot, ByVal o As Int32) As ObjectPosition
        Dim result As ObjectPosition = Nothing
        Dim cParseData As CALParseData = EditorFunctions.GetParseData(e)
        ' Before the first parse there is no definition to give.
        If cParseData Is Nothing Then Return Nothing
        ' The node lookup below uses this offset from the parse data, not o itself.
        Dim oldOffset As Int32 = cParseData.OldOffset(e, o)
        If cParseData.Parser.ObjectTree IsNot Nothing Then
            Dim next_obj As IObjectNode = cParseData.Parser.ObjectTree.FindDescendantNode(oldOffset)
            If next_obj IsNot Nothing Then
                result = GetNodeDefinition(next_obj, e, oldOffset)
            End If
        End If
        If result IsNot Nothing Then
            ' The position is recomputed against e only when the result names no object or
            ' ContainsObj holds for its object. Otherwise Position stays as built.
            If result.ObjectNo = 0 OrElse cParseData.ContainsObj(result.ObjectType, result.ObjectNo) Then
                result.Position = CALFunctions.NewPosition(cParseData.Snapshot, e, result.Position)
            End If
        End If
        Return result
    End Function

    Private Shared Function GetProcedureDefinition(ByVal e As Procedure, ByVal o As Int32) As ObjectPosition
        ' An offset before the procedure's start is resolved against its variables. The first
        ' variable whose range holds o, with both ends inclusive, wins. No match gives Nothing.
        If o < e.CodeRange.StartLocation.Offset Then
            For Each var_item As Variable In e.Variables
                If Not var_item.Range.StartLocation.Offset > o And var_item.Range.EndLocation.Offset >= o Then
                    Return GetVariableDefinition(var_item)
                End If
            Next
            Return Nothing
        End If
        If e.CompileUnit Is Nothing Then Return Nothing
        Return GetCompileUnitDefinition(e.CompileUnit, o)
    End Function

    Private Shared Function GetVariableDefinition(ByVal e As Variable) As ObjectPosition
        ' Only value types 1 through 19 inclusive produce a position. Anything else gives Nothing.
        If Not (Not CInt(e.Value.ValueType) < 1 And CInt(e.Value.ValueType) < 20) Then
            Return Nothing
        Else
            Dim valueKind As Int32 = CInt(e.Value.ValueType)
            Return New ObjectPosition(valueKind, e.Value.ObjectNo, New Position(0, 0))
        End If
    End Function

    Private Shared Function GetCompileUnitDefinition(ByVal e As CompileUnit, ByVal o As Int32) As ObjectPosition
        ' Nothing is returned when there is no token at o or the token has no entity.
        Dim token As IToken = e.TokenAtOffset(o)
        If token Is Nothing Then Return Nothing
        If token.Identity Is Nothing OrElse token.Identity.Entity Is Nothing Then Return Nothing
        Return token.Identity.Entity.ObjectPosition()
    End Function

    Private Shared Function GetEntityDefinition(ByVal e As ITextSnapshot, ByVal o As Int32) As ObjectPosition
        Dim cParseData As CALParseData = EditorFunctions.GetParseData(e)
        Dim t As IEntity = cParseData.Parser.GetIdentifierEntity(o)
        If t Is Nothing Then Return Nothing
        Return t.ObjectPosition()
    End Function

    ''' <summary>
    ''' Inside a procedure the definition is looked up in its variables and code; anywhere else
    ''' it is the entity of the identifier the parser registered at the offset.
    ''' </summary>
    Private Shared Function GetNodeDefinition(ByVal n As IObjectNode, ByVal e As ITextSnapshot, ByVal o As Int32) As ObjectPosition
        Dim procedureNode As ObjectNodeProcedure = TryCast(n, ObjectNodeProcedure)
        If procedureNode IsNot Nothing AndAlso procedureNode.Procedure IsNot Nothing Then
            Return GetProcedureDefinition(procedureNode.Procedure, o)
        End If
        Return GetEntityDefinition(e, o)
    End Function

End Class
