Partial Friend NotInheritable Class PageReferenceProperty

    ''' <summary>   The page number, when the value gives one.   </summary>
    Friend Property PageNo() As Integer
        Get
            Return pageNumber
        End Get
        Set(ByVal value As Integer)
            pageNumber = value
        End Set
    End Property

    ''' <summary>   True when the page is given by number, False when by name (Text).   </summary>
    Friend Property GivenByNumber() As Boolean
        Get
            Return resolvedByNumber
        End Get
        Set(ByVal value As Boolean)
            resolvedByNumber = value
        End Set
    End Property

End Class
