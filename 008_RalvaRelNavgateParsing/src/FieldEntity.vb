Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.References.Entities

''' <summary>
''' A table field as a member of its table.
''' </summary>
Friend NotInheritable Class FieldEntity
    Inherits EntityBase

    ''' <summary>
    ''' The field element the entity was made from.
    ''' </summary>
    Friend Property Field As ElementField

    ''' <summary>
    ''' The option strings of an option field.
    ''' </summary>
    Friend Property Options As Collection(Of String)

    ''' <summary>
    ''' The field's number (0 for a field cached without its element).
    ''' </summary>
    Friend Overrides ReadOnly Property Id As Integer
        Get
            Return If(Field Is Nothing, 0, Field.Id)
        End Get
    End Property

    ''' <summary>
    ''' The field in its table.
    ''' </summary>
    Friend Overrides Function ObjectPosition() As Navigate.ObjectPosition
        Return New Navigate.ObjectPosition(ObjectType, ObjectNo, Field.Range.StartLocation)
    End Function

End Class
