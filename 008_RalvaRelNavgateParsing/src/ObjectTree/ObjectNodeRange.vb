' Tree node of type Range that carries a free-text description and a property container given by
' whoever builds it. Unlike the property and variable nodes, it keeps the container in its own
' field and sets no offsets or name of its own.
Namespace ObjectTree
''' <summary>
''' A object node line can be a property on an object, section or element
''' </summary>
Public NotInheritable Class ObjectNodeRange
    Inherits ObjectNodeBase


    Private _description As String
    Private _propertyContainer As CALObject.Properties.IPropertyContainer


    Public Overrides ReadOnly Property ObjectNodeType() As RalvaRel.Navgate.Parsing.ObjectTree.ObjectNodeType
        Get
            Return ObjectTree.ObjectNodeType.Range
        End Get
    End Property
    Public Property Description() As String
        Get
            Return Me._description
        End Get
        Set(ByVal value As String)
            Me._description = value
        End Set
    End Property
    Friend Overrides Property PropertyContainer() As CALObject.Properties.IPropertyContainer
        Get
            Return Me._propertyContainer
        End Get
        Set(ByVal value As CALObject.Properties.IPropertyContainer)
            Me._propertyContainer = value
        End Set
    End Property

End Class
End Namespace
