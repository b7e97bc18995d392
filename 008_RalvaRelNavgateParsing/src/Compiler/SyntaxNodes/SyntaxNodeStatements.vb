Namespace Compiler.SyntaxNodes
    Public NotInheritable Class SyntaxNodeStatements
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Statements
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            '          May prepare one of the following
            '          Assignment	 := varible, paramList, statements
            '          Call	     := ( varible :parent, varible: or Factor
            '          CloseFor	 := ( Space, variable, Space ) statement 
            '          Factor	 := ( Space, Factor, paramList :parent, Space ) 
            '          For	     := ( For, Factor, Factor, Factor,  statement
            '          IF	     := If, Factor, statement
            '          While	     := ( While, Factor, statement
            '          Statement	     := statement

            CreateNewNode(NodeType.Assignment, token)
        End Sub

        Friend Overrides Sub Finish(ByVal token As Tokens.IToken)
            'Statements are never finished
        End Sub

    End Class
End Namespace
