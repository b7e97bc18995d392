' Tree node for a single property. Assigning Property copies the start and end offsets of its
' source range onto the node and takes the node name from the property type found by PropertyId.
' Parsing parses the property only when it belongs to the parser's container, then always runs the
' base parse.
Namespace ObjectTree
''' <summary>
''' A object node property can be a property on an object, section or element
''' </summary>
Public NotInheritable Class ObjectNodeProperty
    Inherits ObjectNodeBase

    Private _property As CALObject.Properties.IProperty
    Public Overrides ReadOnly Property ObjectNodeType() As RalvaRel.Navgate.Parsing.ObjectTree.ObjectNodeType
        Get
            Return ObjectTree.ObjectNodeType.Property
        End Get
    End Property

    Public Property [Property]() As RalvaRel.Navgate.Parsing.CALObject.Properties.IProperty
        Get
            Return Me._property
        End Get
        Set(ByVal value As RalvaRel.Navgate.Parsing.CALObject.Properties.IProperty)
            Me._property = value

            ' A missing location leaves that offset at its earlier value, and value itself must
            ' not be Nothing because its Range is read.
            If Not IsNothing(value.Range.StartLocation) Then
                Me.StartOffset = value.Range.StartLocation.Offset
            End If

            If Not IsNothing(value.Range.EndLocation) Then
                Me.EndOffset = value.Range.EndLocation.Offset
            End If

            Name = CALObject.Properties.PropertyType.GetById(value.PropertyId).Name
        End Set
    End Property


    Friend Overrides Sub Parse(ByVal parser As RalvaRel.Navgate.Parsing.Parsing.Parser)
        If Not IsNothing(Me._property) Then
            If Me._property.PropertyInContainer(parser) Then Me._property.Parse(parser)
        End If

        MyBase.Parse(parser)
    End Sub

End Class
End Namespace
