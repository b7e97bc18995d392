' A fixed link in a chain of lexical scope and state pairs. The constructor stores the scope, the
' state and the parent, and the three properties only return them. Walking Parent upward ends at
' the node that was built with Nothing as its parent.
Imports ActiproSoftware.Text.Lexing

Friend NotInheritable Class LexicalScopeStateNode
    Implements ILexicalScopeStateNode

    Private lexicalScope As ILexicalScope
    Private lexicalState As ILexicalState
    Private parentNode As ILexicalScopeStateNode

    Public Sub New(ByVal lexicalScope As ILexicalScope, ByVal lexicalState As ILexicalState, ByVal parentNode As ILexicalScopeStateNode)
        Me.lexicalScope = lexicalScope
        Me.lexicalState = lexicalState
        Me.parentNode = parentNode
    End Sub

    Public ReadOnly Property Scope As ILexicalScope Implements ILexicalScopeStateNode.LexicalScope
        Get
            Return Me.lexicalScope
        End Get
    End Property

    Public ReadOnly Property State As ILexicalState Implements ILexicalScopeStateNode.LexicalState
        Get
            Return Me.lexicalState
        End Get
    End Property

    Public ReadOnly Property Parent As ILexicalScopeStateNode Implements ILexicalScopeStateNode.Parent
        Get
            Return Me.parentNode
        End Get
    End Property

End Class
