' A text property type that adds nothing to what PropertyBase provides.
Namespace CALObject.Properties
    Public NotInheritable Class PropertyText
        Inherits PropertyBase

    End Class
End Namespace
