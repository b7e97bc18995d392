' Adapts relation definitions for editing in a dialog. DialogRelations wraps each Relation of a
' PropertyRelation as a DialogRelation, and Relations() converts the rows back. Each row keeps its
' conditions and filters as DialogFilters. It also exposes them as text through ConditionsString
' and FiltersString, whose setters reparse the text into the filter lists. The table number is
' looked up from the table name for the row, but only the name is written back.
Imports System.Collections.ObjectModel
Namespace Dialogs.Classes
    Public NotInheritable Class DialogRelations
        Inherits ObservableCollection(Of DialogRelation)
        Public Sub New()
        End Sub
        Public Sub New(ByVal propertyRelation As Parsing.CALObject.Properties.PropertyRelation)
            ' Dereferences propertyRelation directly, so it must not be Nothing.
            For Each relation In propertyRelation.Relations()
                Add(New DialogRelation(relation))
            Next
        End Sub
        Public Function Relations() As Collection(Of Parsing.CALObject.Relation)
            Dim result As New Collection(Of Parsing.CALObject.Relation)
            For Each item As DialogRelation In Me.Items
                result.Add(item.Relation)
            Next
            Return result
        End Function
    End Class


    Public NotInheritable Class DialogRelation
        Public Sub New()
            Conditions = New DialogFilters
            Filters = New DialogFilters
        End Sub
        Public Sub New(ByVal relation As Parsing.CALObject.Relation)
            Conditions = New DialogFilters
            Filters = New DialogFilters
            Conditions = New DialogFilters(relation.Conditions)
            ' TableNo is resolved from the table name via ReferenceBox. Relation() does not write
            ' it back.
            TableNo = Parsing.References.ReferenceBox.GetObjectNo(Parsing.CALObject.ObjectType.Table, relation.TableName)
            TableName = relation.TableName
            FieldName = relation.FieldName
            Filters = New DialogFilters(relation.Filters)
        End Sub
        Public Function Relation() As Parsing.CALObject.Relation
            Dim result As New Parsing.CALObject.Relation
            ' ObjectFilters drops filters without a field name, so unnamed conditions and filters
            ' disappear here.
            result.Conditions = Conditions.ObjectFilters
            result.TableName = TableName
            result.FieldName = FieldName
            result.Filters = Filters.ObjectFilters
            Return result
        End Function
        Public Property Conditions As DialogFilters
        Public Property TableName As String
        Public Property TableNo As Integer
        Public Property FieldName As String
        Public Property Filters As DialogFilters
        Public Property ConditionsString As String
            Get
                ' Renders the conditions as FieldName=Type(Value) text, without the UpperLimit and
                ' FILTER flags.
                Return Conditions.ToString
            End Get
            Set(value As String)
                ' Setting the text replaces Conditions.Items through ParseText, so flags absent
                ' from the text are cleared on every edit made this way.
                Conditions.ParseText(value)
            End Set
        End Property
        Public Property FiltersString As String
            Get
                Return Filters.ToString
            End Get
            Set(value As String)
                ' Same text round trip as ConditionsString, applied to Filters.
                Filters.ParseText(value)
            End Set
        End Property
    End Class
End Namespace
