Namespace Navigate

    Partial Public NotInheritable Class Location

        ''' <summary>
        ''' A location not yet set: line 0, character 0, offset 0. Each call gives a new instance,
        ''' so changing it changes no other location.
        ''' </summary>
        Public Shared ReadOnly Property Empty As Location
            Get
                Return New Location()
            End Get
        End Property

        ''' <summary>
        ''' Equal when offset, line and character are equal. Nothing counts as Empty.
        ''' </summary>
        Public Shared Operator =(location1 As Location, location2 As Location) As Boolean
            If location1 Is Nothing Then location1 = Empty
            If location2 Is Nothing Then location2 = Empty
            Return location1.Offset = location2.Offset AndAlso location1.Position = location2.Position
        End Operator

        Public Shared Operator <>(location1 As Location, location2 As Location) As Boolean
            Return Not (location1 = location2)
        End Operator

    End Class

End Namespace
