Imports RalvaRel.Navgate.Parsing.References.Entities
Partial Friend NotInheritable Class TableNode

    ''' <summary>
    ''' The number of the table the node describes.
    ''' </summary>
    Public Property TableNo As Int32

    ''' <summary>
    ''' The keys of the table, kept with it when ReferenceBox clears its cache.
    ''' </summary>
    Public Property Keys As RalvaRel.Navgate.Parsing.References.KeyCollection

    ''' <summary>
    ''' The node as a table entity.
    ''' </summary>
    Public Function ToEntity() As IEntity
        Dim entity As New ObjectEntity
        With entity
            .Name = Name
            .EntityType = EntityType.[Object]
            .ObjectType = RalvaRel.Navgate.Parsing.CALObject.ObjectType.Table
            .ObjectNo = TableNo
        End With
        Return entity
    End Function

End Class
