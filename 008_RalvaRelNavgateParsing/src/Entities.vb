Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.References.Entities

Friend NotInheritable Class BasicEntity
    Inherits EntityBase

    Private tableNumber As Integer

End Class

Friend NotInheritable Class ElementEntity
    Inherits EntityBase

    Public Property ElementId() As Integer

    ''' <summary>
    ''' Members count as unknown only when the return value has the DotNet value type. No return
    ''' value, or any other type, reports them as known.
    ''' </summary>
    Friend Overrides ReadOnly Property MembersUnknown() As Boolean
        Get
            If IsNothing(ReturnValue) Then
                Return False
            End If
            If ReturnValue.ValueType = ValueType.DotNet Then
                Return True
            End If
            Return False
        End Get
    End Property

End Class

Friend NotInheritable Class DescribedEntity
    Inherits EntityBase

    ''' <summary>
    ''' Every instance gives the same fixed text, whatever its name or value.
    ''' </summary>
    Friend Overrides Function Description() As String
        Return "zIZQK"
    End Function

End Class
