Partial Friend NotInheritable Class PageNoProperty

    ''' <summary>   The page number given by the value; 0 when none.   </summary>
    Friend Property PageNo() As Integer
        Get
            Return pageNumber
        End Get
        Set(ByVal value As Integer)
            pageNumber = value
        End Set
    End Property

End Class
