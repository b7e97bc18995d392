Namespace References.Entities

    ''' <summary>
    ''' A system function read from the specification. Its name, return value and parameters are
    ''' the members of EntityBase.
    ''' </summary>
    Public NotInheritable Class EntitySystemFunction
        Inherits EntityBase

    End Class

End Namespace
