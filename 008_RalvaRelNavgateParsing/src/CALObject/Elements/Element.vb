' Concrete element that only passes its parent container to ElementBase.
Namespace CALObject.Elements
    Friend NotInheritable Class Element
        Inherits ElementBase

        Public Sub New(ByVal parent As IElementContainer)
            MyBase.New(parent)
        End Sub

    End Class
End Namespace
