' Static helpers that read and fill an IPropertyContainer's property collection by numeric
' property id. Properties are added in two ways. InsertProperty takes a grid value, rebuilds the
' text from it, and places the property in the container definition's order. AddProperty takes
' text, parses it into a value, and appends it. Both create the collection while it is still
' Nothing.
Imports System.Collections.ObjectModel

Namespace CALObject.Properties
Public NotInheritable Class PropertyFunctions
#Region "| PUBLIC METHODS |"

    ''' <summary>
    ''' True when the container's definition lists the id, whether or not the container holds such a
    ''' property now.
    ''' </summary>
    Public Shared Function PropertyInContainerDefinition(propertyContainer As IPropertyContainer, propertyId As Integer) As Boolean
        Return propertyContainer.PropertyContainerDefinition(False).Properties.Contains(propertyId)
    End Function

    ''' <summary>   The type of the value the property grid edits: Boolean for yes/no properties, else String.   </summary>
    Public Shared Function PropertyGridValueType(propertyId As Integer) As Type
        If PropertyType.GetById(propertyId).PropertyValueType = PropertyValueType.YesNo Then
            Return GetType(Boolean)
        End If
        Return GetType(String)
    End Function

    ''' <summary>
    ''' True when the container currently holds a property of this id.
    ''' </summary>
    Public Shared Function PropertyInContainer(propertyContainer As IPropertyContainer, propertyId As Integer) As Boolean
        Return Not (propertyContainer.GetPropertyByPropertyType(propertyId) Is Nothing)
    End Function

    Public Shared Sub InsertProperty(propertyContainer As IPropertyContainer, propertyId As Integer, propertyValue As Object)

        Dim nextProperty As IProperty = Nothing

        Dim prop = PropertyType.CreateNew(propertyContainer, propertyId)
        ' The value is set first and the text is rebuilt from it, so Text matches the grid value
        ' before the property is placed.
        prop.PropertyGridValue = propertyValue
        prop.RebuildText()

        ' This is an exact type test, so types derived from PropertyProcedure get no Procedure
        ' here.
        If prop.GetType Is GetType(PropertyProcedure) Then
            DirectCast(prop, PropertyProcedure).Procedure = New Procedure(prop)
        End If

        Dim propertyIndex As Integer = propertyContainer.PropertyContainerDefinition(False).Properties.IndexOf(propertyId)

        If propertyContainer.Properties Is Nothing Then
            propertyContainer.Properties = New Collection(Of IProperty)
        End If

        Dim increaseIndex As Integer
        Dim idx As Integer

        ' The loop finds the first existing property that the definition orders after the new one.
        ' idx is 1-based, so increaseIndex stays 0 when there is none. Example: the definition
        ' order is 10, 20, 30 and the container holds 10 and 30. Inserting 20 gives propertyIndex
        ' 1. Property 30 has sortIndex 2 at idx 2, so 20 is inserted at position 1.
        For Each property_ In propertyContainer.Properties

            idx += 1

            Dim sortIndex As Integer = propertyContainer.PropertyContainerDefinition(False).Properties.IndexOf(property_.PropertyId)

            If sortIndex > propertyIndex Then
                nextProperty = property_
                increaseIndex = idx
                Exit For
            End If

        Next

        If increaseIndex > 0 Then
            ' The new property takes the range of the property it goes before.
            prop.Range = nextProperty.Range
            propertyContainer.Properties.Insert(increaseIndex - 1, prop)
        Else
            ' Used when no later property exists, including when the collection is empty.
            propertyContainer.Properties.Add(prop)
        End If

    End Sub

    Public Shared Sub AddProperty(propertyContainer As IPropertyContainer, propertyTypeString As String, propertyValue As String)
        AddProperty(propertyContainer, PropertyType.GetByKey(propertyTypeString).Id, propertyValue)
    End Sub

    ''' <summary>
    ''' Unlike InsertProperty, this sets and parses the text and appends without regard to
    ''' definition order.
    ''' </summary>
    Public Shared Sub AddProperty(propertyContainer As IPropertyContainer, propertyId As Integer, propertyValue As String)

        If propertyContainer.Properties Is Nothing Then
            propertyContainer.Properties = New Collection(Of IProperty)
        End If

        Dim prop = PropertyType.CreateNew(propertyContainer, propertyId)
        prop.Text = propertyValue
        prop.ParseText()
        propertyContainer.Properties.Add(prop)

    End Sub

    Public Shared Function PropertyYes(propertyContainer As IPropertyContainer,
                                       propertyId As Integer) As Boolean

        ' An absent property or an unset nullable value both give False.
        Dim prop = propertyContainer.GetPropertyByPropertyType(propertyId)

        If prop Is Nothing Then
            Return False
        End If

        Dim nullable = DirectCast(prop, PropertyYesNo).Value

        If nullable Is Nothing Then
            Return False
        End If

        Return nullable

    End Function

#End Region

End Class
End Namespace
