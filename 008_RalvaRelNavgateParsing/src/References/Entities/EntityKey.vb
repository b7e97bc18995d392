Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject

Namespace References.Entities

    ''' <summary>
    ''' A table key: the fields it is made of, in key order.
    ''' </summary>
    Public NotInheritable Class EntityKey
        Inherits EntityBase

        Private mFields As New Collection(Of Field)

        Public Property Fields As Collection(Of Field)
            Get
                Return mFields
            End Get
            Set(value As Collection(Of Field))
                mFields = value
            End Set
        End Property

    End Class

End Namespace
