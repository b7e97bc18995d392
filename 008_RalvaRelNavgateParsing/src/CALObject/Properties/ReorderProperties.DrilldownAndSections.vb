Namespace CALObject.Properties
Partial Public NotInheritable Class ReorderProperties

    ''' <summary>
    ''' Where the definition of the container does not allow the bcZ property but allows cYP in its
    ''' place (the definitions built by Specifications.CreateExtendedContainer), a bcZ property is
    ''' changed into cYP.
    ''' </summary>
    Private Shared Sub ChangeDrilldownProperty(ByVal c As IPropertyContainer)
        Dim definition As PropertyContainerDefinition = c(False)
        If c.Properties Is Nothing OrElse definition Is Nothing Then
            Exit Sub
        End If
        If definition.Properties.Contains(PropertyType.bcZ) OrElse Not definition.Properties.Contains(PropertyType.cYP) Then
            Exit Sub
        End If
        For Each prop As IProperty In c.Properties
            If prop.PropertyId = PropertyType.bcZ Then
                prop.PropertyId = PropertyType.cYP
            End If
        Next
    End Sub

    ''' <summary>   Reorders the properties of every element of the section.   </summary>
    Private Shared Sub ReorderSectionProperties(ByVal s As Sections.ISection)
        If s.Elements Is Nothing Then
            Exit Sub
        End If
        For Each element As Elements.IElement In s.Elements
            ReorderElement(element)
        Next
    End Sub

End Class
End Namespace
