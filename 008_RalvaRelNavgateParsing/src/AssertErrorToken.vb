' Token kind whose Type starts as TokenType.AssertError; everything else comes from TokenBase.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Friend NotInheritable Class AssertErrorToken
    Inherits TokenBase

    'Public Properties ------------------------------------------
    Friend Overrides Property Type As TokenType = TokenType.AssertError

End Class
