Namespace Parsing

    Public NotInheritable Class WithScope

        Public Property StartOffset As Integer
        ''' <summary>
        ''' The end offset might change depending on the text that is entered
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EndOffset As Integer
        Public Property Identity As Identification.Identity

        Public Overrides Function ToString() As String
            Return String.Format(ParseFunctions.FormatString, Identity.Entity.Name, StartOffset, EndOffset)
        End Function

    End Class

End Namespace
