' Token whose Type starts as TokenType.None; the overridden Type property lets friend code assign
' it a different kind later.
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Friend NotInheritable Class NoneToken
    Inherits TokenBase

    Private _Type As Tokens.TokenType = TokenType.None

    Friend Overrides Property Type() As TokenType
        Get
            Return Me._Type
        End Get
        Set(value As TokenType)
            Me._Type = value
        End Set
    End Property

End Class
