' Finds the identity of the identifier under an editor offset and collects every token that refers
' to the same entity as FindReferenceItem rows. The lookup uses the same ErrorHandling switch as
' quick info: either exceptions are caught and displayed, or the core path is called directly. The
' core path converts the offset, then resolves the identity through the procedure's compile unit
' when the offset lies inside that procedure's code range. Otherwise it uses the parser's
' identifier tokens. AddReferencesToWhereUsedList then takes that identity and appends each
' matching token from the parser's identification tokens to the caller's collection.
Imports ActiproSoftware.Text
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.References.Entities

Partial Public NotInheritable Class ShowFindReferences

    Public Shared Function GetWhereUsedIdentification(snapshot As ITextSnapshot, offset As Integer) As Identity

        If Parsing.Settings.ErrorHandling = True Then
            Return GetWhereUsedIdentificationSafe(snapshot, offset)
        Else
            Return GetWhereUsedIdentificationCore(snapshot, offset)
        End If

    End Function

    Private Shared Function GetWhereUsedIdentificationSafe(snapshot As ITextSnapshot, offset As Integer) As Identity

        Try


            Return GetWhereUsedIdentificationCore(snapshot, offset)

        Catch ex As Exception
            ErrorDisplay.Display(ex)
        End Try

        Return Nothing

    End Function

    Private Shared Function GetWhereUsedIdentificationCore(snapshot As ITextSnapshot, offset As Integer) As Identity

        Dim _parser As Parser = EditorFunctions.GetParser(snapshot)

        If _parser Is Nothing Then
            Return Nothing
        End If
        ' The parser is checked before the offset is converted; the converted offset is then used
        ' by every lookup that follows, including the parser fallbacks.
        offset = EditorFunctions.GetParseData(snapshot).OldOffset(snapshot, offset)

        ' Without an object tree the parser's identifier tokens are still searched, so an identity
        ' can be found even before a tree exists.
        If _parser.ObjectTree Is Nothing Then
            Return GetWhereUsedIdentificationFromParser(snapshot, offset)
        End If

        Dim _current As IObjectNode = _parser.ObjectTree.FindDescendantNode(offset)

        If _current IsNot Nothing Then

            Return GetWhereUsedIdentification(_current, snapshot, offset)

        Else

            Return GetWhereUsedIdentificationFromParser(snapshot, offset)

        End If

    End Function


    Private Shared Function GetWhereUsedIdentification(procedure As CALObject.Procedure, snapshot As ITextSnapshot, offset As Integer) As Identity

        Dim _unit As CompileUnit = procedure.CompileUnit

        ' Both bounds are inclusive: with a code range from 100 to 180, offset 180 uses the
        ' compile unit and offset 181 uses the parser.
        If _unit IsNot Nothing AndAlso ((offset >= procedure.CodeRange.StartLocation.Offset) And (offset <= procedure.CodeRange.EndLocation.Offset)) Then

            ' When the offset is in range but no token is found in the unit, the result is Nothing
            ' with no parser fallback.
            Return GetWhereUsedIdentification(_unit, offset)
        Else
            Return GetWhereUsedIdentificationFromParser(snapshot, offset)
        End If

    End Function

    Private Shared Function GetWhereUsedIdentification(compileUnit As CompileUnit, offset As Integer) As Identity

        Dim _token As IToken = compileUnit.TokenAtOffset(offset)

        If _token IsNot Nothing Then
            ' The token's Identity may itself be Nothing, and that value is returned unchanged.
            Return _token.Identity
        End If

        Return Nothing

    End Function

    Private Shared Function GetWhereUsedIdentificationFromParser(snapshot As ITextSnapshot, offset As Integer) As Identity

        Dim _parser As Parser = EditorFunctions.GetParser(snapshot)

        If _parser IsNot Nothing Then

            Dim _token As IToken = _parser.GetIdentifierToken(offset)

            If _token IsNot Nothing Then
                Return _token.Identity
            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Inside a procedure the identity comes from its code; anywhere else from the identifiers
    ''' the parser registered.
    ''' </summary>
    Private Shared Function GetWhereUsedIdentification(node As IObjectNode, snapshot As ITextSnapshot, offset As Integer) As Identity

        Dim procedureNode As ObjectNodeProcedure = TryCast(node, ObjectNodeProcedure)

        If procedureNode IsNot Nothing AndAlso procedureNode.Procedure IsNot Nothing Then
            Return GetWhereUsedIdentification(procedureNode.Procedure, snapshot, offset)
        End If

        Return GetWhereUsedIdentificationFromParser(snapshot, offset)

    End Function

    ''' <summary>
    ''' Items are appended to the given collection; nothing is cleared or checked for duplicates.
    ''' Matching compares entities by reference with Is, so tokens whose identities differ but share
    ''' one entity all match. The identity's Entity is read for each token that has an identity.
    ''' </summary>
    Public Shared Sub AddReferencesToWhereUsedList(snapshot As ITextSnapshot, identification As Identity, ByRef whereUsedList As Collection(Of FindReferenceItem))

        Dim _parser As Parser = EditorFunctions.GetParser(snapshot)


        If _parser Is Nothing Then
            Return
        End If

        For Each token As IToken In _parser.IdentificationTokens

            If token.Identity IsNot Nothing AndAlso token.Identity.Entity Is identification.Entity Then
                whereUsedList.Add(New FindReferenceItem(snapshot.Lines(token.StartLine).Text.Trim(), _parser.ObjAtOffset(token.StartOffset), token.StartLine + 1, token.StartCharacter + 1, _parser.DocumentId, snapshot))
            End If
        Next
    End Sub

End Class

Partial Public NotInheritable Class FindReferenceItem

    ''' <summary>
    ''' One row of a find-references result: the code line, the object at the token, the one-based
    ''' display position, the document id and the snapshot it was taken from.
    ''' </summary>
    Public Property Code As String
    Public Property Obj As CALObject.Obj
    Private Property Line As Integer
    Public Property DisplayLine As Integer
    Public Property DisplayCharacter As Integer
    Public Property DocumentId As Integer
    Private Property Snapshot As ITextSnapshot

    Public Sub New(code As String, obj As CALObject.Obj, displayLine As Integer, displayCharacter As Integer, documentId As Integer, snapshot As ITextSnapshot)
        Me.Code = code
        Me.Obj = obj
        ' Line restores the zero-based index from the one-based display line, for example 5
        ' becomes 4, which matches the snapshot.Lines indexing used when the row was built.
        Me.Line = displayLine - 1
        Me.DisplayLine = displayLine
        Me.DisplayCharacter = displayCharacter
        Me.DocumentId = documentId
        Me.Snapshot = snapshot
    End Sub

End Class
