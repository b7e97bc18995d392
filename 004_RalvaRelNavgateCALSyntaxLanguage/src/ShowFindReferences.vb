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

        If Debugger.Test = True Then
            Return GetWhereUsedIdentification_(snapshot, offset)
        Else
            Return GetWhereUsedIdentificationCore(snapshot, offset)
        End If

    End Function

    Private Shared Function GetWhereUsedIdentification_(e As ITextSnapshot, o As Integer) As Identity

        Try


            Return GetWhereUsedIdentificationCore(e, o)

        Catch ex As Exception
            ErrorDisplay.Display(ex)
        End Try

        Return Nothing

    End Function

    Private Shared Function GetWhereUsedIdentificationCore(e As ITextSnapshot, o As Integer) As Identity

        Dim _parser As Parser = EditorFunctions.GetParser(e)

        If _parser Is Nothing Then
            Return Nothing
        End If

        If GetNode(Of ObjectNodeObjects)(_parser) Is Nothing Then
            Return _StoreWhereUsed(e, o)
        End If

        Dim _current As IObjectNode = GetNode(Of ObjectNodeObjects)(_parser).GetNodeAt(o)

        If _current IsNot Nothing Then

            Return GetWhereUsedIdentification(_current, e, o)

        Else

            Return _StoreWhereUsed(e, o)

        End If

    End Function


    Private Shared Function GetWhereUsedIdentification(e As CALObject.Procedure, o As ITextSnapshot, s As Integer) As Identity

        Dim _unit As CompileUnit = e.GetCompileUnit(Of CompileUnit)()

        If _unit IsNot Nothing AndAlso ((s >= e.GetMagicRange().Begin.Offset) And (s <= e.GetMagicRange().[End].Offset)) Then

            Return GetWhereUsedIdentification(_unit, s)
        Else
            Return _StoreWhereUsed(o, s)
        End If

    End Function

    Private Shared Function GetWhereUsedIdentification(e As CompileUnit, o As Integer) As Identity

        Dim _token As IToken = e.GetNonEmptyToken(o)

        If _token IsNot Nothing Then
            Return _token.GetIdentification()
        End If

        Return Nothing

    End Function

    Private Shared Function _StoreWhereUsed(e As ITextSnapshot, o As Integer) As Identity

        Dim _parser As Parser = EditorFunctions.GetParser(e)

        If _parser IsNot Nothing Then

            Dim _token As IToken = _parser.GetNonEmptyToken(o)

            If _token IsNot Nothing Then
                Return _token.GetIdentification()
            End If

        End If

        Return Nothing

    End Function

    Public Shared Sub AddReferencesToWhereUsedList(snapshot As ITextSnapshot, identification As Identity, ByRef whereUsedList As Collection(Of FindReferenceItem))

        Dim _parser As Parser = EditorFunctions.GetParser(snapshot)


        If _parser Is Nothing Then
            Return
        End If

        For Each _teken As IToken In _parser.GetAllContentTokens()

            If _teken.GetIdentification().GetReference(Of IEntity)() Is identification.GetReference(Of IEntity)() Then
                whereUsedList.Add(New FindReferenceItem(snapshot.Lines(_teken.GetLine()).Text.Trim(), _parser.GetObj(_teken.GetOffset()), _teken.GetLine() + 1, _teken.GetCharacter() + 1, _parser.DocumentId, snapshot))
            End If
        Next
    End Sub

End Class

Partial Public NotInheritable Class FindReferenceItem

    Public Property Code As String
    Public Property Obj As CALObject.Obj
    Private Property Line As Integer
    Public Property DisplayLine As Integer
    Public Property DisplayCharacter As Integer
    Public Property DocumentId As Integer
    Private Property Snapshot As ITextSnapshot

End Class
