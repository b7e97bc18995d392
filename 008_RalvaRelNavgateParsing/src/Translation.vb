Friend NotInheritable Class Translation

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The value given to a literal token: a plain value whose kind the token's id tells.
    ''' </summary>
    Friend Shared ReadOnly Property LiteralValue As CALObject.Value
        Get
            Return New CALObject.Value(CALObject.ValueType.Value)
        End Get
    End Property

End Class
