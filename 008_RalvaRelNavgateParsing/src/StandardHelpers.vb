Friend NotInheritable Class StandardHelpers

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True for an identifier token.
    ''' </summary>
    Friend Shared Function IsIdentifier(ByVal token As Compiler.Tokens.IToken) As Boolean
        Return token.Type = Compiler.Tokens.TokenType.Identifier
    End Function

End Class
