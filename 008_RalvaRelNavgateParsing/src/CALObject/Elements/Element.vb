Namespace CALObject.Elements
    Friend NotInheritable Class Element
        Inherits ElementBase

        Public Sub New(ByVal parent2 As IElementContainer)
            MyBase.New(parent2)
        End Sub

    End Class
End Namespace
