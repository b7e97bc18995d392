Namespace Compiler.Tokens
    Partial Public MustInherit Class TokenBase

        'Public Methods --------------------------------------------
        Friend Function Is_(ByVal id2 As TokenId) As Boolean Implements IToken.Is_
            ' True only when this token's Id equals id2; the token's type and text are not
            ' compared.
            Return Me.Id = id2
        End Function

    End Class
End Namespace
