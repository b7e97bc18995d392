' Token kind whose Type starts as TokenType.Glue; the rest is TokenBase's.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Friend NotInheritable Class GlueToken
    Inherits TokenBase

    'Public Properties ------------------------------------------
    Friend Overrides Property Type As TokenType = TokenType.Glue

End Class
