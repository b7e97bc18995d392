' Token kind whose Type starts as TokenType.Exit; the rest is TokenBase's.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Friend NotInheritable Class ExitToken
    Inherits TokenBase

    'Public Properties ------------------------------------------
    Friend Overrides Property Type As TokenType = TokenType.Exit

End Class
