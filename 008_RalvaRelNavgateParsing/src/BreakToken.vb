' Token kind whose Type starts as TokenType.Break; everything else comes from TokenBase.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Friend NotInheritable Class BreakToken
    Inherits TokenBase

    'Public Properties ------------------------------------------
    Friend Overrides Property Type As TokenType = TokenType.Break

End Class
