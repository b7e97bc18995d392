Imports RalvaRel.Navgate.Parsing.CALObject

Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' A list in parentheses (a Parenthesis: arguments or a sub-expression) or in square brackets
    ''' (a Dimension: indexes; an In: the set after IN). It ends with its closing bracket.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeParenthesis
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        Private mOpened As Boolean
        Private mList As SyntaxNodeList

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Parenthesis
        End Sub

        Private ReadOnly Property Closer As TokenId
            Get
                Return If(Type = NodeType.Parenthesis, TokenId.CloseParenthesis, TokenId.CloseSquareBrace)
            End Get
        End Property

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type = TokenType.Empty Then Return
            If Not mOpened Then
                mOpened = True
            ElseIf token.Id = Closer Then
                Return
            ElseIf mList Is Nothing Then
                mList = DirectCast(CreateNewNode(NodeType.List, token), SyntaxNodeList)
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
            If mList IsNot Nothing AndAlso mList.ChildNodes.Count = 1 AndAlso Type = NodeType.Parenthesis Then
                NodeToken.Identity.ReturnValue = mList.ChildNodes(0).NodeToken.Identity.ReturnValue
            End If
        End Sub

    End Class
End Namespace
