' A link property whose text holds a list of filters, kept in Filters. ParseText reads them from
' Text and RebuildText writes them back, so Filters and Text are two forms of the same data. Parse
' checks each filter against the related table and the filter table. For a property inside an
' XMLport element, a table named by a sibling element may supply the filter table.
Imports System.Collections.ObjectModel
Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.Parsing

Namespace CALObject.Properties

Public NotInheritable Class PropertyLink
    Inherits PropertyBase
    Implements IRelationProvider

#Region " Constructors / Destructors "

    Public Sub New()
        ' Filters starts empty so ParseText can append without a null check.
        Filters = New Collection(Of Filter)
    End Sub

#End Region

#Region " METHODS "

    Public Function RelatedTableNo() As Integer Implements IRelationProvider.RelatedTableNo

        Return ParentRelatedTableNo()

    End Function


    Public Property Filters As Collection(Of Filter)

    Friend Overrides Sub ParseText()

        Dim linkFilter As Filter

        Dim firstFilter = True

        ' The reader starts at the value's start location, so the positions it records match the
        ' source.
        Dim reader = New PropReader(Text, ValueRange.StartLocation)

        Do While Not reader.Eos

            ' One character is stepped over between filters before the next filter is read.
            If Not firstFilter Then

                reader.OffSet += 1
                reader.GotoFirstCharacter()

            End If

            linkFilter = New Filter
            linkFilter.ReadProperties(reader)

            Filters.Add(linkFilter)

            firstFilter = False

        Loop

    End Sub

    Friend Overrides Sub RebuildText()

        Dim filtersWritten As Boolean

        Dim builder As New StringBuilder
        ' Text is rebuilt from Filters alone, and the written flag is not read.
        Relation.WriteFilters(builder, 0, Filters, filtersWritten)
        Text = builder.ToString

    End Sub

    Friend Overrides Sub Parse(ByVal parser As Parser)

        Dim tableNo = RelatedTableNo()

        ' With no related table the filters cannot be checked. A message covering the value
        ' through the end of the property is recorded, and the filters are skipped.
        If tableNo = 0 Then
            parser.CodeMessages.Add(ValueRange.StartLocation.Position, Range.EndLocation.Position,
                                    StaticInitializer.awo("sVQT" & ChrW(&H1F) & "\^QQPK" & ChrW(&H1F) & "]Z" & ChrW(&H1F) & "R^[Z" & ChrW(&H11)),
                                    parser.ActiveParseObject.Obj)
            Return
        End If

        Dim filterTableNumber = FilterTableNo()

        For Each linkFilter In Filters
            linkFilter.Parse(parser, tableNo, filterTableNumber)
        Next

    End Sub

    Public Function FilterTableNo() As Integer Implements IRelationProvider.FilterTableNo

        Dim propTable = Parent.GetPropertyByPropertyType(PropertyType.bcX)

        ' This branch applies only when the parent holds the bcX property and is itself an XMLport
        ' element. Each sibling element is cast to XMLportElement.
        If Not (propTable Is Nothing) AndAlso Parent.GetType Is GetType(XMLportElement) Then

            Dim elmt = DirectCast(Parent, IElement)

            For Each element In elmt.Parent.Elements

                Dim tableNoElmt = DirectCast(element, XMLportElement)

                ' Table names are compared case-insensitively with that property's text, and the
                ' first match supplies the table number.
                If String.Compare(tableNoElmt.TableName, propTable.Text, True) = 0 Then
                    Return tableNoElmt.TableNo
                End If

            Next

        End If

        ' Reached when no sibling matched or the conditions above did not hold.
        Return ParentFilterTableNo()

    End Function

#End Region

End Class
End Namespace
