Namespace Language
''' <summary>   Texts used to write C/AL.   </summary>
Friend NotInheritable Class NavText

    Private Sub New()
    End Sub

    ''' <summary>   Procedure header lines, up to the opening parenthesis of the parameters.   </summary>
    Friend NotInheritable Class Procedure

        Private Sub New()
        End Sub

        ''' <summary>   {0} event source, {1} its id with separator, {2} name, {3} id.   </summary>
        Friend Shared ReadOnly EventHeader As String = "zizqk" & ChrW(31) & "{0}{1}::{2}@{3}("

        ''' <summary>   {0} name, {1} id.   </summary>
        Friend Shared ReadOnly MethodHeaderNew As String = "{0}@{1}("

    End Class

End Class
End Namespace
