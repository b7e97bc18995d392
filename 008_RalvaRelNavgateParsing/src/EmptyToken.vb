' Token kind whose Type starts as TokenType.Empty; everything else comes from TokenBase.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Friend NotInheritable Class EmptyToken
    Inherits TokenBase

    'Public Properties ------------------------------------------
    Friend Overrides Property Type As TokenType = TokenType.Empty

End Class
