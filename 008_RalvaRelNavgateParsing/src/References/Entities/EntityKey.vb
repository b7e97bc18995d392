Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject

Namespace References.Entities

    ''' <summary>
    ''' A table key: the fields it is made of, in key order.
    ''' </summary>
    Public NotInheritable Class EntityKey
        Inherits EntityBase

        Public Property Fields As New Collection(Of Field)

    End Class

End Namespace
