Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' Messages reported by the syntax nodes.
    ''' </summary>
    Friend NotInheritable Class ErrorLang

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property ExpectedDoFound() As String
            Get
                Return "Expected DO, found another token."
            End Get
        End Property

        Friend Shared ReadOnly Property ExpectedToIteratorFoundOther() As String
            Get
                Return "Expected TO or DOWNTO, found another token."
            End Get
        End Property

        Friend Shared ReadOnly Property ExpectedTo() As String
            Get
                Return "Expected TO."
            End Get
        End Property

        Friend Shared ReadOnly Property ExpectedDo() As String
            Get
                Return "Expected DO."
            End Get
        End Property

    End Class
End Namespace
