Partial Friend NotInheritable Class TableReferenceProperty

    ''' <summary>   The table number given by the value; 0 when none.   </summary>
    Friend Property TableNo() As Integer
        Get
            Return _TableNo
        End Get
        Set(ByVal value As Integer)
            _TableNo = value
        End Set
    End Property

End Class
