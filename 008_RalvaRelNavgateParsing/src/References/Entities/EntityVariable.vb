Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Namespace References.Entities

    ''' <summary>
    ''' A declared variable, parameter or return value as an entity.
    ''' </summary>
    Public NotInheritable Class EntityVariable
        Inherits EntityBase

        Public Property Variable As Variable

        ''' <summary>
        ''' The declaration of the variable in its object.
        ''' </summary>
        Friend Overrides Function ObjectPosition() As Navigate.ObjectPosition
            Return New Navigate.ObjectPosition(ObjectType, ObjectNo, Variable.Range.StartLocation)
        End Function

    End Class

End Namespace
