Partial Friend NotInheritable Class BasicEntity

    ''' <summary>
    ''' The table the entity stands for.
    ''' </summary>
    Friend Property TableNo As Integer
        Get
            Return arguments
        End Get
        Set(value As Integer)
            arguments = value
        End Set
    End Property

End Class
