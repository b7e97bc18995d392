''' <summary>   The data item of the element, as the C/AL reader sets it.   </summary>
Partial Friend NotInheritable Class TableElement

    ''' <summary>   The number of the data item's table.   </summary>
    Friend Property TableNo As Integer

    ''' <summary>   The indentation level of the data item.   </summary>
    Friend Property Indent As Integer

End Class
