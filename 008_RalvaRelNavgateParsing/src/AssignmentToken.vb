' Token kind whose Type starts as TokenType.Assignment; everything else comes from TokenBase.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Friend NotInheritable Class AssignmentToken
    Inherits TokenBase

    'Public Properties ------------------------------------------
    Friend Overrides Property Type As TokenType = TokenType.Assignment

End Class
