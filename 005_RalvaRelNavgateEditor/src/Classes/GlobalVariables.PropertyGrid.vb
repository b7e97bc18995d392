' Holds shared property-grid settings: whether the grid is combined, which items are shown, and
' the current item set, of which only PropertyGridItems has a side effect.
Imports RalvaRel.Navgate.Editor.Properties

Namespace Classes
    Partial Public NotInheritable Class GlobalVariables

        Public Shared Property PropertyGridCombined As Boolean
            Get
                Return _propertyGridCombined
            End Get
            Set(value As Boolean)
                _propertyGridCombined = value
            End Set
        End Property
        Private Shared _propertyGridCombined As Boolean

        Public Shared Property PropertyItemsShowType As PropertyItemsShowType
            Get
                Return _propertyItemsShowType
            End Get
            Set(value As PropertyItemsShowType)
                _propertyItemsShowType = value
            End Set
        End Property
        Private Shared _propertyItemsShowType As PropertyItemsShowType

        Public Shared Property PropertyGridItems As PropertyGridItems
            Get
                Return _propertyGridItems
            End Get
            Set(value As PropertyGridItems)
                ' The field is stored first, then the value is pushed into the dock site's grid
                ' control, so GlobalVariables.CALDockSite must already be assigned or the setter
                ' throws NullReferenceException.
                _propertyGridItems = value
                CALDockSite.PropertyGridControl.PropertyGridItems = value
            End Set
        End Property
        Private Shared _propertyGridItems As PropertyGridItems


    End Class


End Namespace
