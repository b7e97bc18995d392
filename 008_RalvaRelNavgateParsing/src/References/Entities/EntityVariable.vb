Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Namespace References.Entities

    ''' <summary>
    ''' A declared variable, parameter or return value as an entity.
    ''' </summary>
    Public NotInheritable Class EntityVariable
        Inherits EntityBase

        Private mVariable As Variable

        Public Property Variable As Variable
            Get
                Return mVariable
            End Get
            Set(value As Variable)
                mVariable = value
            End Set
        End Property

        ''' <summary>
        ''' The declaration of the variable in its object.
        ''' </summary>
        Friend Overrides Function ObjectPosition() As Navigate.ObjectPosition
            Return New Navigate.ObjectPosition(ObjectType, ObjectNo, Variable.Range.StartLocation)
        End Function

    End Class

End Namespace
