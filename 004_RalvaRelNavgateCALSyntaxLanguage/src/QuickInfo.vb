Imports ActiproSoftware.Text
Imports System.Security
Imports System.Text
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.References.Entities

Partial Public NotInheritable Class QuickInfo
    Public Shared Function GetQuickInfo(snapshot As ITextSnapshot, offset As Integer) As String

        If Parsing.Settings.ErrorHandling = True Then
            Return GetQuickInfo_(snapshot, offset)
        Else
            Return GetQuickInfoCore(snapshot, offset)
        End If

    End Function

    Private Shared Function GetQuickInfo_(e As ITextSnapshot, o As Integer) As String


        Try


            Return GetQuickInfoCore(e, o)

        Catch ex As Exception
            ErrorDisplay.Display(ex)
        End Try

        Return Nothing


    End Function

    Private Shared Function GetQuickInfoCore(e As ITextSnapshot, o As Integer) As String

        Dim _parseData As Actipro.CALParseData = EditorFunctions.GetParseData(e)
        Dim _offset As Integer = _parseData.OldOffset(e, o)

        If _parseData.Parser.ObjectTree Is Nothing Then
            Return Nothing
        End If

        Dim _current As IObjectNode = _parseData.Parser.ObjectTree.FindDescendantNode(_offset)

        If _current IsNot Nothing Then

            Return GetQuickInfo(_current, e, _offset)

        End If

        Return Nothing

    End Function

    Private Shared Function GetQuickInfo(e As CALObject.Procedure, o As Integer) As String

        Dim _unit As CompileUnit = e.CompileUnit

        If _unit IsNot Nothing Then

            Return GetQuickInfo(_unit, o)

        End If

        Return Nothing

    End Function

    Private Shared Function GetQuickInfo(e As CompileUnit, o As Integer) As String

        Dim _token As IToken = e.TokenAtOffset(o)

        If _token IsNot Nothing Then
            Dim i As Identity = _token.Identity

            If i IsNot Nothing Then
                Dim _entity As IEntity = i.Entity

                If _entity IsNot Nothing Then
                    Return GetQuickInfo(_entity)
                End If
            End If

        End If

        Return Nothing

    End Function

    Private Shared Function GetQuickInfo(e As IEntity) As String

        Dim builder As New StringBuilder()
        builder.Append("")
        builder.Append(SecurityElement.Escape(CommonImageProvider.EntityImage(e).ToString()))
        builder.Append("")
        builder.Append("<Bold>" + SecurityElement.Escape(e.Name) + "</Bold>")
        builder.Append(SecurityElement.Escape(ParseFunctions.EscapeName(e.Description())))
        builder.Append(e.ParameterDescription())
        builder.Append(e.ReturnValueDescription())

        If e.ExtraQuickInfo(Nothing) IsNot Nothing Then
            builder.Append("<br> " + e.ExtraQuickInfo(Nothing))
        End If

        Return builder.ToString()

    End Function


    Private Shared Function GetQuickInfoFromParser(e As ITextSnapshot, o As Integer) As String

        Dim _parser As Parser = EditorFunctions.GetParser(e)

        If _parser Is Nothing Then
            Return Nothing
        End If

        Dim _entity As IEntity = _parser.GetIdentifierEntity(o)

        If _entity IsNot Nothing Then

            Return GetQuickInfo(_entity)

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Inside a procedure the entity comes from its code; elsewhere, or where the code holds
    ''' none, from the identifiers the parser registered.
    ''' </summary>
    Private Shared Function GetQuickInfo(n As IObjectNode, e As ITextSnapshot, o As Integer) As String

        Dim procedureNode As ObjectNodeProcedure = TryCast(n, ObjectNodeProcedure)

        If procedureNode IsNot Nothing AndAlso procedureNode.Procedure IsNot Nothing Then
            Dim text As String = GetQuickInfo(procedureNode.Procedure, o)
            If text IsNot Nothing Then
                Return text
            End If
        End If

        Return GetQuickInfoFromParser(e, o)

    End Function

End Class
