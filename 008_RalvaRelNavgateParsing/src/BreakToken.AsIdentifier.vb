Partial Friend NotInheritable Class BreakToken

    'Public Methods --------------------------------------------
    ''' <summary>
    ''' The same text as an identifier token, for places where the word is not a break statement.
    ''' </summary>
    Friend Function AsIdentifier() As Compiler.Tokens.IToken
        Dim token As New IdentifierToken
        token.Text = Me.Text
        token.StartLocation = Me.StartLocation
        token.EndLocation = Me.EndLocation
        token.Id = Compiler.Tokens.TokenId.Identifier
        Return token
    End Function

End Class
