Imports RalvaRel.Navgate.Parsing.References.Entities

''' <summary>
''' Snapshot of a referenced object. Its public members are in Members; ObjectType and ObjectNo
''' name the object.
''' </summary>
Friend NotInheritable Class ObjectEntity
    Inherits EntityBase

    ''' <summary>
    ''' The start of the object.
    ''' </summary>
    Friend Overrides Function ObjectPosition() As Navigate.ObjectPosition
        Return New Navigate.ObjectPosition(ObjectType, ObjectNo, New Navigate.Position(0, 0))
    End Function

End Class
