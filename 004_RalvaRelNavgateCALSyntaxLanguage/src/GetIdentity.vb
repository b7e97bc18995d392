' Finds the identity of the symbol at a document offset. IdentityAt translates the offset through
' the parse data and finds the object-tree node there. For a procedure node it looks up the token
' in the procedure's compile unit. For a property node it first checks the property's value range.
' Otherwise, or when that lookup finds nothing, the parser's identifier token at the offset
' decides. Settings.ErrorHandling chooses whether exceptions are caught and displayed or passed to
' the caller.
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Implementation
Imports ActiproSoftware.Text.Parsing
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Parsing

''' <summary>
''' Returns a identity for an offset in a document
''' </summary>
Partial Public NotInheritable Class GetIdentity

    Public Shared Function IdentityAt(snapshot As ITextSnapshot, offset As Integer) As Identity
        ' With error handling on, exceptions from the lookup are shown through ErrorDisplay and
        ' the result is Nothing. With it off, they reach the caller.
        If Parsing.Settings.ErrorHandling Then
            Return IdentityAtSafe(snapshot, offset)
        End If

        Return IdentityAtCore(snapshot, offset)
    End Function

    ''' <summary>
    ''' Lets assume that out parsing will only throw up non-framework errors.
    ''' We still don't want them to break things. 
    ''' </summary>
    Private Shared Function IdentityAtSafe(snapshot As ITextSnapshot, offset As Integer) As Identity
        Try
            Return IdentityAtCore(snapshot, offset)
        Catch ex As Exception
            ErrorDisplay.Display(ex)
        End Try
        ' Reached only after an exception has been displayed.
        Return Nothing
    End Function

    Private Shared Function IdentityAtCore(snapshot As ITextSnapshot, offset As Integer) As Identity
        Dim ParseInfo = EditorFunctions.GetParseData(snapshot)

        If Not ParseInfo Is Nothing Then
            ' All tree and token lookups below use ParsedOffset from OldOffset, not the caller's
            ' offset.
            Dim ParsedOffset As Integer = ParseInfo.OldOffset(snapshot, offset)
            ' Without an object tree there is nothing to search, so there is no identity.
            If ParseInfo.Parser.ObjectTree Is Nothing Then
                Return Nothing
            End If

            'variables,properties, controls, objects
            'First try and get an object
            Dim CurrentObjectNode As IObjectNode = ParseInfo.Parser.ObjectTree.FindDescendantNode(ParsedOffset)
            If Not CurrentObjectNode Is Nothing Then

                Return GetVariablesFieldsControlsObjects(CurrentObjectNode, snapshot, ParsedOffset)
            End If
            Return Nothing
        End If
        Return Nothing
    End Function

    Private Shared Function GetVariablesFieldsControlsObjects(CurrentObjectNode As IObjectNode, snapshot As ITextSnapshot, offset As Integer) As Identity
        Dim identity As Identity = Nothing
        ' GetType Is compares exact types, so a subclass of ObjectNodeProcedure or
        ' ObjectNodeProperty would skip both branches and go straight to GetVariable.
        If CurrentObjectNode.GetType Is GetType(ObjectNodeProcedure) Then
            Dim prc = DirectCast(CurrentObjectNode, ObjectNodeProcedure)
            If Not prc.Procedure Is Nothing Then
                identity = GetProcedure(prc.Procedure, offset)
            End If
        End If

        If CurrentObjectNode.GetType Is GetType(ObjectNodeProperty) Then
            Dim prop = DirectCast(CurrentObjectNode, ObjectNodeProperty)
            If Not prop.Property Is Nothing Then
                identity = GetProperty(prop.Property, snapshot, offset)
            End If
        End If

        ' This fallback runs for any other node type, or when the procedure or property lookup
        ' returned Nothing.
        If identity Is Nothing Then
            identity = GetVariable(snapshot, offset)
        End If
        Return identity
    End Function

    Private Shared Function GetProcedure(ByVal p As Procedure, ByVal offset As Integer) As Identity
        If Not p.CompileUnit Is Nothing Then
            ' A procedure without a compile unit yields Nothing here, which still lets the caller
            ' fall back to GetVariable.
            Return GetVarablesInProc(p.CompileUnit, offset)
        End If

        Return Nothing
    End Function

    Private Shared Function GetVarablesInProc(ByVal codeUnit As CompileUnit, ByVal offset As Integer) As Identity
        Dim t As IToken = codeUnit.TokenAtOffset(offset)
        If t Is Nothing Then
            Return Nothing
        End If
        If t.Identity Is Nothing Then
            Return Nothing
        End If
        ' A token counts only when its identity is bound to an entity. Otherwise the result is
        ' Nothing and the caller falls back to GetVariable.
        If t.Identity.Entity Is Nothing Then
            Return Nothing
        End If

        Return t.Identity
    End Function

    Private Shared Function GetVariable(ByVal snapshot As ITextSnapshot, ByVal offset As Integer) As Identity
        ' The parser is read again from the snapshot through EditorFunctions, not taken from the
        ' object node.
        Dim p As Parser = EditorFunctions.GetParser(snapshot)
        If p Is Nothing Then
            Return Nothing
        End If

        ' Unlike GetVarablesInProc, an identity without an entity is returned here as it is.
        Dim t As IToken = p.GetIdentifierToken(offset)
        If t Is Nothing Then
            Return Nothing
        End If
        If t.Identity Is Nothing Then
            Return Nothing
        End If

        Return t.Identity
    End Function

    ''' <summary>
    ''' Inside the value of a property holding code, the identity is the one of the identifier
    ''' the parser registered at the offset.
    ''' </summary>
    Private Shared Function GetProperty(ByVal p As CALObject.Properties.IProperty, ByVal snapshot As ITextSnapshot, ByVal offset As Integer) As Identity
        ' The result is Nothing when the property has no value range or the offset lies outside
        ' it. GetVariablesFieldsControlsObjects then still tries GetVariable at the same offset.
        If p.ValueRange Is Nothing OrElse Not p.ValueRange.OffsetInRange(offset) Then
            Return Nothing
        End If

        Return GetVariable(snapshot, offset)
    End Function

End Class
