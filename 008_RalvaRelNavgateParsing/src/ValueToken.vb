Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification

''' <summary>
''' Token of kind TokenType.Value that keeps its own text; setting Text also sets the inherited
''' Identity's ReturnValue to Translation.LiteralValue.
''' </summary>
Friend NotInheritable Class ValueToken
    Inherits TokenBase

    Private _Type As Tokens.TokenType = TokenType.Value

    Public Overrides Property Text As String
        Get
            Return Me._Text
        End Get
        Set(value As String)
            Me._Text = value
            ' This runs on every assignment, so the identity is marked as a literal even when the
            ' same text is set again.
            MyBase.Identity.ReturnValue = Translation.LiteralValue
        End Set
    End Property

    Private _Text As String

    Friend Overrides Property Type() As TokenType
        Get
            Return Me._Type
        End Get
        Set(value As TokenType)
            Me._Type = value
        End Set
    End Property

End Class
