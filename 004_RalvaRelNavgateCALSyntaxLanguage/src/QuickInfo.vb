' Builds the quick-info text for the entity under an editor offset. The public entry point picks,
' from the ErrorHandling setting, either a wrapper that catches exceptions and shows them through
' ErrorDisplay, or the core path called directly. The core path finds the object-tree node at the
' converted offset. For a procedure node it resolves the token in the procedure's compile unit to
' its identity's entity. Otherwise, or when that yields nothing, it asks the parser for an
' identifier entity. The entity is then formatted as marked-up text, and Nothing is returned
' whenever a step finds nothing.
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

        ' With ErrorHandling off, exceptions from the lookup reach the caller; with it on, they
        ' are displayed and the caller gets Nothing.
        If Parsing.Settings.ErrorHandling = True Then
            Return GetQuickInfoSafe(snapshot, offset)
        Else
            Return GetQuickInfoCore(snapshot, offset)
        End If

    End Function

    Private Shared Function GetQuickInfoSafe(snapshot As ITextSnapshot, offset As Integer) As String


        Try


            Return GetQuickInfoCore(snapshot, offset)

        Catch ex As Exception
            ErrorDisplay.Display(ex)
        End Try

        ' Reached only after an exception was caught and displayed.
        Return Nothing


    End Function

    Private Shared Function GetQuickInfoCore(snapshot As ITextSnapshot, offset As Integer) As String

        Dim _parseData As Actipro.CALParseData = EditorFunctions.GetParseData(snapshot)
        ' The caller's offset is converted by the parse data's OldOffset, and only the converted
        ' value is used for the tree, token and parser lookups below.
        Dim parsedOffset As Integer = _parseData.OldOffset(snapshot, offset)

        ' A missing object tree ends the lookup here with Nothing; the find-references path falls
        ' back to the parser in this case instead.
        If _parseData.Parser.ObjectTree Is Nothing Then
            Return Nothing
        End If

        Dim _current As IObjectNode = _parseData.Parser.ObjectTree.FindDescendantNode(parsedOffset)

        If _current IsNot Nothing Then

            Return GetQuickInfo(_current, snapshot, parsedOffset)

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' No code-range check is made here, so any offset is handed to the compile unit; a Nothing
    ''' result lets the caller try the parser.
    ''' </summary>
    Private Shared Function GetQuickInfo(procedure As CALObject.Procedure, offset As Integer) As String

        Dim _unit As CompileUnit = procedure.CompileUnit

        If _unit IsNot Nothing Then

            Return GetQuickInfo(_unit, offset)

        End If

        Return Nothing

    End Function

    Private Shared Function GetQuickInfo(compileUnit As CompileUnit, offset As Integer) As String

        ' Resolves token, then identity, then entity; a Nothing at any of the three levels gives
        ' Nothing.
        Dim _token As IToken = compileUnit.TokenAtOffset(offset)

        If _token IsNot Nothing Then
            Dim identity As Identity = _token.Identity

            If identity IsNot Nothing Then
                Dim _entity As IEntity = identity.Entity

                If _entity IsNot Nothing Then
                    Return GetQuickInfo(_entity)
                End If
            End If

        End If

        Return Nothing

    End Function

    Private Shared Function GetQuickInfo(entity As IEntity) As String

        Dim builder As New StringBuilder()
        builder.Append("")
        ' The image text, name and description pass through SecurityElement.Escape, which turns
        ' characters such as < and & into XML entities so they show as text. The Bold tags,
        ' parameter, return-value and extra text are appended as they are, so any markup they hold
        ' is kept.
        builder.Append(SecurityElement.Escape(CommonImageProvider.EntityImage(entity).ToString()))
        builder.Append("")
        builder.Append("<Bold>" + SecurityElement.Escape(entity.Name) + "</Bold>")
        ' The description goes through ParseFunctions.EscapeName first, then through the XML
        ' escape.
        builder.Append(SecurityElement.Escape(ParseFunctions.EscapeName(entity.Description())))
        builder.Append(entity.ParameterDescription())
        builder.Append(entity.ReturnValueDescription())

        ' The extra text is added after a line break only when ExtraQuickInfo returns something.
        If entity.ExtraQuickInfo(Nothing) IsNot Nothing Then
            builder.Append("<br> " + entity.ExtraQuickInfo(Nothing))
        End If

        Return builder.ToString()

    End Function


    Private Shared Function GetQuickInfoFromParser(snapshot As ITextSnapshot, offset As Integer) As String

        Dim _parser As Parser = EditorFunctions.GetParser(snapshot)

        If _parser Is Nothing Then
            Return Nothing
        End If

        Dim _entity As IEntity = _parser.GetIdentifierEntity(offset)

        If _entity IsNot Nothing Then

            Return GetQuickInfo(_entity)

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Inside a procedure the entity comes from its code; elsewhere, or where the code holds
    ''' none, from the identifiers the parser registered.
    ''' </summary>
    Private Shared Function GetQuickInfo(node As IObjectNode, snapshot As ITextSnapshot, offset As Integer) As String

        ' TryCast gives Nothing for nodes that are not procedures, and those take the parser path
        ' at the end.
        Dim procedureNode As ObjectNodeProcedure = TryCast(node, ObjectNodeProcedure)

        If procedureNode IsNot Nothing AndAlso procedureNode.Procedure IsNot Nothing Then
            Dim text As String = GetQuickInfo(procedureNode.Procedure, offset)
            If text IsNot Nothing Then
                Return text
            End If
        End If

        Return GetQuickInfoFromParser(snapshot, offset)

    End Function

End Class
