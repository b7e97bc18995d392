Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' Names glued together by operators or periods, as in a member access.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeGlued
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        ''' <summary>
        ''' The last name token of the chain.
        ''' </summary>
        Friend Property LastToken As Tokens.IToken

        ''' <summary>
        ''' The instance the chain starts from, if any.
        ''' </summary>
        Friend Property ParentInstance As Identification.Instance

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Glued
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            Throw New NotImplementedException("[P3]")
        End Sub

        'Methods ----------------------------------------------------
        ''' <summary>
        ''' Moves the trailing token of the parent node into this node and returns it.
        ''' </summary>
        Friend Function MoveTrailingToken() As Tokens.IToken
            Throw New NotImplementedException("[P3]")
        End Function

    End Class
End Namespace
