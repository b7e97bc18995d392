Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' The body of a procedure: the statements between its BEGIN and END. Code assistance replays
    ''' a line from the first token of this node.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeProcedure
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Procedure
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type = TokenType.Empty Then Return
            CreateNewNode(NodeType.Statements, token)
        End Sub

    End Class
End Namespace
