Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.ObjectTree

''' <summary>
''' Builds the object tree.
''' </summary>
Friend NotInheritable Class EmptyMarker

    Private Sub New()

    End Sub

    ''' <summary>
    ''' The tree of the objects with their offsets: object, property, section, element, procedure,
    ''' variable and range nodes.
    ''' </summary>
    Friend Shared Function ala(objs As Collection(Of Obj)) As ObjectNodeObjects
        Throw New NotImplementedException("[P3]")
    End Function

End Class
