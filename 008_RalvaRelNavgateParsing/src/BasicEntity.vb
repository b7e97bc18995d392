Partial Friend NotInheritable Class BasicEntity

    ''' <summary>
    ''' The table the entity stands for.
    ''' </summary>
    Friend Property TableNo As Integer
        Get
            Return tableNumber
        End Get
        Set(value As Integer)
            tableNumber = value
        End Set
    End Property

    ''' <summary>
    ''' The procedure the entity stands for, when it is one of the object's procedures.
    ''' </summary>
    Friend Property Procedure As CALObject.Procedure

    ''' <summary>
    ''' The header of the procedure in its object.
    ''' </summary>
    Friend Overrides Function ObjectPosition() As Navigate.ObjectPosition
        If Procedure Is Nothing Then Return Nothing
        Return New Navigate.ObjectPosition(ObjectType, ObjectNo, Procedure.Range.StartLocation)
    End Function

End Class
