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

        If Debugger.Test = True Then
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

        If GetNode(Of ObjectNodeObjects)(_parseData.Parser) Is Nothing Then
            Return Nothing
        End If

        Dim _current As IObjectNode = GetNode(Of ObjectNodeObjects)(_parseData.Parser).GetNodeAt(_offset)

        If _current IsNot Nothing Then

            Return GetQuickInfo(_current, e, _offset)

        End If

        Return Nothing

    End Function

    Private Shared Function GetQuickInfo(e As CALObject.Procedure, o As Integer) As String

        Dim _unit As CompileUnit = e.GetCompileUnit(Of CompileUnit)()

        If _unit IsNot Nothing Then

            Return GetQuickInfo(_unit, o)

        End If

        Return Nothing

    End Function

    Private Shared Function GetQuickInfo(e As CompileUnit, o As Integer) As String

        Dim _token As IToken = e.GetNonEmptyToken(o)

        If _token IsNot Nothing Then
            Dim i As Identity = _token.GetIdentification()

            If i IsNot Nothing Then
                Dim _entity As IEntity = i.GetReference(Of IEntity)()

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
        builder.Append(SecurityElement.Escape(CALFunctions.EscapeName(e.Entity)))
        builder.Append(e.Text)
        builder.Append(e.TypeText)

        If e.GetDescription(Nothing) IsNot Nothing Then
            builder.Append("<br> " + e.GetDescription(Nothing))
        End If

        Return builder.ToString()

    End Function


    Private Shared Function GetQuickInfoFromParser(e As ITextSnapshot, o As Integer) As String

        Dim _parser As Parser = EditorFunctions.GetParser(e)

        If _parser Is Nothing Then
            Return Nothing
        End If

        Dim _entity As IEntity = _parser.FindEntity(o)

        If _entity IsNot Nothing Then

            Return GetQuickInfo(_entity)

        End If

        Return Nothing

    End Function


End Class
