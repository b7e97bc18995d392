Imports RalvaRel.Navgate.Parsing.References.Entities
Partial Friend NotInheritable Class FieldEntry

    ''' <summary>
    ''' The field element read, so that the field's entity still gives its number.
    ''' </summary>
    Public Property Field As RalvaRel.Navgate.Parsing.CALObject.Elements.ElementField

    ''' <summary>
    ''' The field as a member of the table numbered context.
    ''' </summary>
    Public Function ToEntity(context As Int32) As IEntity
        Dim entity As New FieldEntity
        With entity
            .Name = Name
            .Field = Field
            .EntityType = EntityType.Field
            .ReturnValue = Value
            .ObjectType = RalvaRel.Navgate.Parsing.CALObject.ObjectType.Table
            .ObjectNo = context
        End With
        Return entity
    End Function

End Class
