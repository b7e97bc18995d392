Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' An expression; its value is carried by NodeToken.Identity.ReturnValue.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeExpression
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Expression
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            Throw New NotImplementedException("[P3]")
        End Sub

        'Methods ----------------------------------------------------
        ''' <summary>
        ''' Checks the expression's value against the expected value and reports a type mismatch.
        ''' </summary>
        Friend Sub TestValue(value2 As CALObject.Value)
            Throw New NotImplementedException("[P3]")
        End Sub

    End Class
End Namespace
