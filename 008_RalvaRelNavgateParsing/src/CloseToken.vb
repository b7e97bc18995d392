' Token kind whose Type starts as TokenType.Close; everything else comes from TokenBase.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Friend NotInheritable Class CloseToken
    Inherits TokenBase

    'Public Properties ------------------------------------------
    Friend Overrides Property Type As TokenType = TokenType.Close

End Class
