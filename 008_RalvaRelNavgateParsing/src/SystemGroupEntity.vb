Imports RalvaRel.Navgate.Parsing.References.Entities

''' <summary>
''' A group of system functions from the specification. ObjectType holds the object type the
''' group belongs to, 0 for none.
''' </summary>
Friend NotInheritable Class SystemGroupEntity
    Inherits EntityBase

End Class
