''' <summary>
''' Resolves the number of the related table. If the element has a SourceExpression property, that
''' property is cast to ObjectProperty and ReferenceManager.ResolveTableNo resolves its object type
''' and number. CType throws if the property is another kind. Without that property, the parent's
''' answer is used when the parent is an IRelationProvider; otherwise the base implementation
''' decides.
''' </summary>
Friend NotInheritable Class RelatedTableElement
    Inherits RalvaRel.Navgate.Parsing.CALObject.Elements.ElementBase

    Public Sub New(ByVal parent2 As RalvaRel.Navgate.Parsing.CALObject.Elements.IElementContainer)
        MyBase.New(parent2)
    End Sub

    Public Overrides Function RelatedTableNo() As Integer
        Dim retval As RalvaRel.Navgate.Parsing.CALObject.Properties.IProperty = GetPropertyByPropertyType(RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyType.SourceExpression)
        If IsNothing(retval) Then
            Dim relationProvider As RalvaRel.Navgate.Parsing.CALObject.IRelationProvider = TryCast(Me.Parent, RalvaRel.Navgate.Parsing.CALObject.IRelationProvider)
            If relationProvider IsNot Nothing Then
                Return relationProvider.RelatedTableNo()
            End If
            Return MyBase.RelatedTableNo()
        End If
        Dim sourceExpressionObj As ObjectProperty = CType(retval, ObjectProperty)
        Return References.ReferenceManager.ResolveTableNo(sourceExpressionObj.ObjectType, sourceExpressionObj.ObjectNo)
    End Function
End Class
