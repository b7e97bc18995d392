Imports RalvaRel.Navgate.Parsing.CALObject.Properties

''' <summary>
''' Picks the XML wrapper of a property.
''' </summary>
Friend NotInheritable Class PropertyWrapperFactory

    Private Sub New()

    End Sub

    ''' <summary>
    ''' The wrapper for the value kind of the property (a PropertyWrapper).
    ''' </summary>
    Friend Shared Function Create(propertyId As Integer, prop As IProperty) As IXmlPersistable
        If TypeOf prop Is PropertyYesNo Then
            Return New YesNoPropertyView(prop)
        End If
        Return New PropertyWrapper(prop)
    End Function

End Class
