Imports ActiproSoftware.Text.Lexing

Friend NotInheritable Class LexicalScopeStateNode
    Implements ILexicalScopeStateNode

    Private lexicalScope As ILexicalScope
    Private lexicalState As ILexicalState
    Private parentNode As ILexicalScopeStateNode

    Public Sub New(ByVal lexicalScope2 As ILexicalScope, ByVal lexicalState2 As ILexicalState, ByVal parentNode2 As ILexicalScopeStateNode)
        Me.lexicalScope = lexicalScope2
        Me.lexicalState = lexicalState2
        Me.parentNode = parentNode2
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
