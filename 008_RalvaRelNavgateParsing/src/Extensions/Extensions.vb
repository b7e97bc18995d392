Imports System.Runtime.CompilerServices

Namespace Extensions
''' <summary>   Character conversions of the C/AL byte readers.   </summary>
Friend Module Extensions

    ''' <summary>   The character with the given code.   </summary>
    <Extension>
    Friend Function AsChar(value As Integer) As String
        Return ChrW(value)
    End Function

    ''' <summary>   The character with the given code.   </summary>
    <Extension>
    Friend Function AsChar(value As Byte) As String
        Return ChrW(value)
    End Function

End Module
End Namespace
