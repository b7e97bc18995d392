' Lets a dialog edit a table view's sorting fields, order type and filters. The constructor copies
' them out of a PropertyView, and PropertyView() writes the edited values back into a PropertyView
' supplied by the caller.
Namespace Dialogs.Classes
    Public NotInheritable Class DialogTableView
        Public Sub New()
            Fields = New DialogFields
            Filters = New DialogFilters
        End Sub
        Public Sub New(ByVal propertyView As Parsing.CALObject.Properties.PropertyView)
            Fields = New DialogFields
            Filters = New DialogFilters
            Fields = New DialogFields(propertyView.SortingFields)
            OrderType = propertyView.OrderType
            Filters = New DialogFilters(propertyView.Filters)
        End Sub
        ''' <summary>
        ''' Overwrites the three members on the instance that is passed in and returns that same
        ''' instance. Members not set here keep their values.
        ''' </summary>
        Public Function PropertyView(ByVal propertyView2 As Parsing.CALObject.Properties.PropertyView) As Parsing.CALObject.Properties.PropertyView

            propertyView2.SortingFields = Fields.ObjectFields
            propertyView2.OrderType = OrderType
            ' Only filters with a field name are written back (see ObjectFilters).
            propertyView2.Filters = Filters.ObjectFilters

            Return propertyView2
        End Function
        Public Property Fields() As DialogFields
        Public Property OrderType() As Parsing.CALObject.OrderType
        Public Property Filters() As DialogFilters
    End Class
End Namespace
