Imports RalvaRel.Navgate.Parsing.References.Entities

''' <summary>
''' Snapshot of a referenced object. Its public members are in Members; ObjectType and ObjectNo
''' name the object.
''' </summary>
Friend NotInheritable Class ObjectEntity
    Inherits EntityBase

End Class
