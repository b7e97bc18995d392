Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' Expressions parted by commas, or ranges joined by two periods, as in the values of a case
    ''' entry. It ends at the first token that starts no expression where a separator is due.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeList
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        Private mExpectItem As Boolean = True

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.List
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type = TokenType.Empty Then Return
            If token.Id = TokenId.Comma OrElse token.Id = TokenId.DoubleDot Then
                mExpectItem = True
            ElseIf mExpectItem Then
                mExpectItem = False
                CreateNewNode(NodeType.Expression, token)
            Else
                CloseAndPrepare(token)
            End If
        End Sub

    End Class
End Namespace
