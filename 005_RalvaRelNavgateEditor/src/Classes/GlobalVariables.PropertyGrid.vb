Imports RalvaRel.Navgate.Editor.Properties

Namespace Classes
    Partial Public NotInheritable Class GlobalVariables

        ''' <summary>
        ''' Only stored here; nothing reacts to a change.
        ''' </summary>
        Public Shared Property PropertyGridCombined As Boolean
            Get
                Return _propertyGridCombined2
            End Get
            Set(value As Boolean)
                _propertyGridCombined2 = value
            End Set
        End Property
        Private Shared _propertyGridCombined2 As Boolean

        Public Shared Property PropertyItemsShowType As PropertyItemsShowType
            Get
                Return _propertyGridShowType2
            End Get
            Set(value As PropertyItemsShowType)
                _propertyGridShowType2 = value
            End Set
        End Property
        Private Shared _propertyGridShowType2 As PropertyItemsShowType

        ''' <summary>
        ''' Setting this also pushes the items into the property grid. CALDockSite must therefore be
        ''' assigned before the first set.
        ''' </summary>
        Public Shared Property PropertyGridItems As PropertyGridItems
            Get
                Return _propertyGridItems2
            End Get
            Set(value As PropertyGridItems)
                _propertyGridItems2 = value
                CALDockSite.PropertyGridControl.PropertyGridItems = value
            End Set
        End Property
        Private Shared _propertyGridItems2 As PropertyGridItems


    End Class


End Namespace
