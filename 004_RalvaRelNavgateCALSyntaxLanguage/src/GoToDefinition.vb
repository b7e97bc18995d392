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
    ''' With GateSwitch on, a failed lookup is logged and yields Nothing. With it off, exceptions
    ''' reach the caller.
    ''' </summary>
    Public Shared Function GetDefinition(ByVal snapshot As ITextSnapshot, ByVal offset As Int32) As ObjectPosition
        If GateSwitch.Enabled Then
            Return GetDefinitionSafe(snapshot, offset)
        End If
        Return FindDefinition(snapshot, offset)
    End Function
    ''' <summary>
    ''' Any exception is logged through LogLevels.Failure and reported as no definition.
    ''' </summary>
    Private Shared Function GetDefinitionSafe(ByVal e As ITextSnapshot, ByVal o As Int32) As ObjectPosition
        Try
            Return FindDefinition(e, o)
        Catch ex As Exception
            LogLevels.Failure()
            Return Nothing
        End Try
    End Function
    Private Shared Function FindDefinition(ByVal e As ITextSnapshot, ByVal o As Int32) As ObjectPosition
        Dim result As ObjectPosition = Nothing
        Dim cParseData As CALParseData = EditorFunctions.GetParseData(e)
        ' The node lookup below uses this offset from the parse data, not o itself.
        Dim oldOffset As Int32 = cParseData.OldOffset(e, o)
        If Not Equality.IsNull(ParserFactory.GetObjects(cParseData.Parser)) Then
            Dim next_obj As IObjectNode = ObjectNodeBuilder.GetNode(ParserFactory.GetObjects(cParseData.Parser), oldOffset)
            If Not Equality.IsNull(next_obj) Then
                result = GetNodeDefinition(next_obj, e, oldOffset)
            End If
        End If
        If result IsNot Nothing Then
            ' The position is recomputed against e only when the result has zero length or
            ' ContainsObj holds for its span. Otherwise Position stays as built.
            If CodeMessageAccessor.GetLength(result) = 0 OrElse cParseData.ContainsObj(CodeMessageAccessor.GetStart(result), CodeMessageAccessor.GetLength(result)) Then
                result.Position = CALFunctions.NewPosition(cParseData.Snapshot, e, result.Offset)
            End If
        End If
        Return result
    End Function

    Private Shared Function GetProcedureDefinition(ByVal e As Procedure, ByVal o As Int32) As ObjectPosition
        ' An offset before the procedure's start is resolved against its variables. The first
        ' variable whose range holds o, with both ends inclusive, wins. No match gives Nothing.
        If o < CodeMessageAccessor.GetOffset(LocationFactory.GetStart(ContainerRangeHelper.GetProcedureRange(e))) Then
            For Each var_item As Variable In VariableLocator.GetVariables(e)
                If Not CodeMessageAccessor.GetOffset(LocationFactory.GetStart(ContainerRangeHelper.GetVariableRange(var_item))) > o And CodeMessageAccessor.GetOffset(LocationFactory.GetEnd(ContainerRangeHelper.GetVariableRange(var_item))) >= o Then
                    Return GetVariableDefinition(var_item)
                End If
            Next
            Return Nothing
        End If
        If Equality.IsNull(CompileUnits.GetCompileUnit(e)) Then Return Nothing
        Return GetCompileUnitDefinition(CompileUnits.GetCompileUnit(e), o)
    End Function

    Private Shared Function GetVariableDefinition(ByVal e As Variable) As ObjectPosition
        ' Only value types 1 through 19 inclusive produce a position. Anything else gives Nothing.
        If Not (Not CInt(ValueTypeResolver.GetValueType(ValueFactory.GetValue(e))) < 1 And CInt(ValueTypeResolver.GetValueType(ValueFactory.GetValue(e))) < 20) Then
            Return Nothing
        Else
            Dim valueKind As Int32 = CInt(ValueTypeResolver.GetValueType(ValueFactory.GetValue(e)))
            Return New ObjectPosition(valueKind, CodeMessageAccessor.GetValueOffset(ValueFactory.GetValue(e)), New Range(0, 0))
        End If
    End Function

    Private Shared Function GetCompileUnitDefinition(ByVal e As CompileUnit, ByVal o As Int32) As ObjectPosition
        ' Nothing is returned when there is no token at o or the token has no entity.
        Dim token As IToken = TokenAt.GetToken(e, o)
        If Equality.IsNull(token) Then Return Nothing
        If Equality.IsNull(EntityIdentity.GetEntity(IdentityFactory.GetIdentity(token))) Then Return Nothing
        Return New ObjectPosition(EntityIdentity.GetEntity(IdentityFactory.GetIdentity(token)))
    End Function

    Private Shared Function GetEntityDefinition(ByVal e As ITextSnapshot, ByVal o As Int32) As ObjectPosition
        Dim cParseData As CALParseData = EditorFunctions.GetParseData(e)
        Dim t As IEntity = ParserFinder.FindEntity(cParseData.Parser, o)
        If Equality.IsNull(t) Then Return Nothing
        Return New ObjectPosition(t)
    End Function

End Class
