Imports RalvaRel.Navgate.Parsing.CALObject

Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' Expressions parted by commas (or joined by two periods) in parentheses: a Parenthesis (a
    ''' sub-expression) or a FunctionCall (the arguments, after the name of the function, which is
    ''' its first token); or in square brackets: a Dimension (indexes) or an In (the set after IN).
    ''' It ends with its closing bracket.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeParenthesis
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        Private mOpened As Boolean
        Private mExpectItem As Boolean = True

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Parenthesis
        End Sub

        Private ReadOnly Property Closer As TokenId
            Get
                Return If(Type = NodeType.Parenthesis OrElse Type = NodeType.FunctionCall, TokenId.CloseParenthesis, TokenId.CloseSquareBrace)
            End Get
        End Property

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type = TokenType.Empty Then Return
            If Not mOpened Then
                mOpened = True
            ElseIf token.Id = Closer Then
            ElseIf token.Id = TokenId.Comma OrElse token.Id = TokenId.DoubleDot Then
                mExpectItem = True
            ElseIf mExpectItem Then
                mExpectItem = False
                CreateNewNode(NodeType.Expression, token)
            Else
                ' The closing bracket is missing.
                CompileUnit.AddMessage(token, String.Format(ErrorLang.UnexpectedToken, token.Text))
                CloseAndPrepare(token)
            End If
        End Sub

        Friend Overrides Sub Finish(ByVal token As Tokens.IToken)
            If token.Id = Closer Then CloseAndFinish(token)
        End Sub

        ''' <summary>
        ''' A sub-expression in parentheses has the value of the expression in it.
        ''' </summary>
        Friend Overrides Sub Close(ByVal token As Tokens.IToken)
            If Type = NodeType.Parenthesis AndAlso ChildNodes.Count = 1 Then
                NodeToken.Identity.ReturnValue = ChildNodes(0).NodeToken.Identity.ReturnValue
            End If
        End Sub

    End Class
End Namespace
