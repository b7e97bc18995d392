Partial Friend NotInheritable Class XMLportElement

    ''' <summary>   The number of the element's own table, 0 when it has none.   </summary>
    Friend Property TableNo As Integer
        Get
            Return _tableId
        End Get
        Set(ByVal value As Integer)
            _tableId = value
        End Set
    End Property

    ''' <summary>   The kind of source of the element, as the C/AL reader sets it.   </summary>
    Friend Property SourceType As String

    ''' <summary>   The element's own table, or tableNo (the parent's) when it has none.   </summary>
    Private Function ResolveTableNo(ByVal tableNo As Integer) As Integer
        If _tableId <> 0 Then Return _tableId
        Return tableNo
    End Function

End Class
