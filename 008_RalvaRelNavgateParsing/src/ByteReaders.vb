''' <summary>   Shared settings of the byte readers.   </summary>
Friend NotInheritable Class ByteReaders

    Private Shared ReadOnly mEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

    ''' <summary>
    ''' The single-byte code page (Windows-1252) that PropReader uses, so that each character of a
    ''' property value is one byte and byte offsets are character offsets.
    ''' </summary>
    Friend Shared ReadOnly Property Encoding() As System.Text.Encoding
        Get
            Return mEncoding
        End Get
    End Property

End Class
