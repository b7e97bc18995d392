Imports ActiproSoftware.Text.Lexing

Friend NotInheritable Class LexicalScopeStateNode
    Implements ILexicalScopeStateNode

    Private lexicalScope As ILexicalScope
    Private lexicalState As ILexicalState
    Private parentNode As ILexicalScopeStateNode

End Class
