' Holds a list of Filter objects for a property value: ParseText reads them from Text, RebuildText
' writes them back through Relation.WriteFilters, and Parse checks each against table numbers
' taken from the parent when it provides them.
Imports System.Collections.ObjectModel
Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Parsing

Friend NotInheritable Class PropertyFilters
    Inherits PropertyBase

    Public Sub New()
        Filters = New Collection(Of Filter)
    End Sub

    Public Property Filters As Collection(Of Filter)

    ''' <summary>
    ''' Filters are appended to the list the constructor created, without clearing it first; from
    ''' the second filter on, one separator character is skipped before the next one is read.
    ''' </summary>
    Friend Overrides Sub ParseText()
        Dim first As Boolean = True
        Dim reader As New PropReader(Text, ValueRange.StartLocation)
        Dim filter As Filter
        '
        Do Until reader.Eos
            If Not first Then
                reader.OffSet = reader.OffSet + 1
                reader.GotoFirstCharacter()
            End If
            filter = New Filter
            filter.ReadProperties(reader)
            Filters.Add(filter)
            first = False
        Loop
    End Sub

    Friend Overrides Sub RebuildText()
        Dim buf As StringBuilder = New StringBuilder
        Dim continued As Boolean
        '
        Relation.WriteFilters(buf, 0, Filters, continued)
        Text = buf.ToString
    End Sub

    Friend Overrides Sub Parse(parser As Parser)
        Dim filterTableNo As Integer
        Dim tableNo As Integer
        Dim provider As IRelationProvider = TryCast(Parent, IRelationProvider)
        '
        If provider IsNot Nothing Then
            tableNo = provider.RelatedTableNo()
            filterTableNo = provider.FilterTableNo()
        End If
        If tableNo = 0 Then
            tableNo = parser.ActiveParseObject.TableNo
        End If
        '
        For Each filter As Filter In Filters
            filter.Parse(parser, tableNo, filterTableNo)
        Next
    End Sub

End Class
