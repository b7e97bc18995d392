' Holds one relation: optional conditions, a table name with an optional field name, and optional
' filters. It writes the relation back as text and checks it against known tables. WriteCode
' writes the conditions, then the table and field, then the filters into one StringBuilder. It
' passes the current column along so that wrapped conditions and filters are indented under it,
' and newStartPos carries the column of a wrapped line back to the caller. Parse resolves the
' table first, because the field and the filters are looked up against that table's number.
Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports System.Collections.ObjectModel

Namespace CALObject
Public NotInheritable Class Relation
    ''' <summary>
    ''' Conditions are parsed against the active data item's table, and filters against this
    ''' relation's own table (see Parse).
    ''' </summary>
    Private _Conditions As Collection(Of Filter)
    Private _TableName As String
    Private _FieldName As String
    Private _Filters As Collection(Of Filter)
    ''' <summary>
    ''' Give the source positions for the identification tokens that Parse creates for the table
    ''' name and the field name.
    ''' </summary>
    Friend Property SourceRange As _
        New Range
    Friend Property TargetRange As _
        New Range

    Public Property Conditions As Collection(Of Filter)
        Get
            Return Me._Conditions
        End Get
        Set
            Me._Conditions = Value
        End Set
    End Property

    Public Property TableName As String
        Get
            Return Me._TableName
        End Get
        Set
            Me._TableName = Value
        End Set
    End Property

    Public Property FieldName As String
        Get
            Return Me._FieldName
        End Get
        Set
            Me._FieldName = Value
        End Set
    End Property

    Public Property Filters As Collection(Of Filter)
        Get
            Return Me._Filters
        End Get
        Set
            Me._Filters = Value
        End Set
    End Property

    Friend Sub WriteCode(
            calCode As StringBuilder,
            startPos As Integer,
            ByRef newStartPos As Integer)
        ' Each part returns the width it adds to the current line, and startPos adds it up before
        ' the next part is written.
        startPos += BuildConditions(
            calCode,
            startPos,
            newStartPos)
        ' startPos only moves to newStartPos when newStartPos is non-zero and further right.
        If Not newStartPos = 0 And newStartPos > startPos Then
            startPos = newStartPos
        End If
        startPos += BuildTableAndField(calCode)
        RebuildText(
            calCode,
            startPos,
            Me.Filters,
            newStartPos)
    End Sub

    ''' <summary>
    ''' Returns the width of the last written line, not the total. length is reset to 4 for every
    ''' condition, which matches the four-character opening marker on the first line and the four
    ''' spaces of indent on wrapped lines. Example: two conditions that write 7 and 5 characters
    ''' return 4 + 5 plus the count for the closing marker. A Nothing or empty Conditions list
    ''' writes nothing and returns 0.
    ''' </summary>
    Private Function BuildConditions(
        builder As StringBuilder, startPos As Integer, ByRef _
        newStartPos As Integer) As Integer
        Dim first As Boolean = True
        Dim length As Integer = 0
        If Me.Conditions Is Nothing Then
            Return 0
        End If
        If Me.Conditions.Count = 0 Then
            Return 0
        End If
        builder.Append("vy" & ChrW(31) & ChrW(23))
        For Each condition As Filter In Me.Conditions
            length = 4
            If Not first Then
                ParseFunctions.AppendSb(builder, ChrW(19))
                builder.AppendLine()
                ' Wrapped conditions line up four columns past startPos, and newStartPos reports
                ' that column.
                builder.Append(Space(startPos + 4))
                length = 4
                newStartPos = startPos + 4
            End If
            length += condition.RebuildText(builder)
            first = False
        Next
        length += ParseFunctions.AppendSb(builder, ChrW(22) & ChrW(31))
        Return length
    End Function

    Private Function BuildTableAndField(
        builder As StringBuilder) As Integer
        Dim length As Integer
        length += ParseFunctions.AppendSb(builder, ParseFunctions.Escape(TableName, ChrW(31), ChrW(17)))
        ' In Visual Basic a Nothing FieldName also compares equal to "", so the separator and the
        ' field part are left out in both cases.
        If FieldName <> "" Then
            length += ParseFunctions.AppendSb(builder, ChrW(17) & ParseFunctions.Escape(FieldName, ChrW(31)))
        End If
        Return length
    End Function

    Friend Shared Sub RebuildText(
        calCode As StringBuilder,
        startPos As Integer,
        filterItems As _
            IEnumerable(Of Filter),
        ByRef newStartPos As Integer)
        ' wrapped starts False and WriteFilters only ever sets it to True, so newStartPos changes
        ' only when at least two filters were written.
        Dim wrapped As Boolean

        If filterItems Is Nothing Then Return
        If filterItems.Count() = 0 Then Return

        calCode.Append("")

        ' Filters after the first are indented eight columns past startPos.
        WriteFilters(
            calCode,
            startPos + 8,
            filterItems,
            wrapped)

        calCode.Append(ChrW(22))
        If wrapped Then newStartPos = startPos + 8
    End Sub

    Friend Shared Sub WriteFilters(
        builder As StringBuilder, indent As Integer,
        filterList As IEnumerable(Of Filter), ByRef wrapped _
        As Boolean)
        Dim first As Boolean = True
        For Each item As Filter In filterList
            ' Each filter after the first is preceded by the separator, a line break and the
            ' indent, while the first one continues the current line.
            If Not first Then
                builder.AppendLine(ChrW(19))
                builder.Append(Space(indent))
                wrapped = True
            End If
            item.RebuildText(builder)
            first = False
        Next
    End Sub

    Friend Sub Parse(parser As Parser)
        ' Conditions are parsed even when TableName is Nothing, with the active data item's table
        ' number and 0.
        If Conditions IsNot Nothing Then
            For Each condition As Filter In Conditions
                condition.Parse(parser,
                                parser.ActiveParseObject.DataItemTableNo,
                                0)
            Next
        End If
        If TableName Is Nothing Then Return

        Dim token As IToken =
            PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, SourceRange, TableName)
        ' When the lookup fails, the error is added and parsing stops, so the field and the
        ' filters of this relation go unchecked.
        If Not Identifier.ResolveTableReference(token) Then
            parser.AddError(token, "" & TableName)
            Return
        End If
        ' tableNo is read before the name check and is the table that FindFieldByName and the
        ' filters resolve against.
        Dim tableNo As Integer = token.Identity.Entity.ObjectNo
        If Not Identifier.IsTableName(token.Text) Then
            parser.AddError(token, "" & TableName)
            Return
        End If

        If FieldName IsNot Nothing Then
            token =
                PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, TargetRange, FieldName)
            If Not Identifier.FindFieldByName(tableNo, token) Then
                parser.AddError(token, "" & FieldName)
                Return
            End If
        End If

        If Filters IsNot Nothing Then
            For Each item As Filter In Filters
                ' Filters get this relation's table first and the data item's table second,
                ' whereas conditions got the data item's table first and 0.
                item.Parse(parser, tableNo,
                           parser.ActiveParseObject.DataItemTableNo)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns a fixed prefix followed by the table name; a Nothing TableName adds nothing to the
    ''' prefix.
    ''' </summary>
    Public Overrides Function ToString() As _
        String
        Return "D" & ChrW(15) & "B" & TableName
    End Function
End Class
End Namespace
