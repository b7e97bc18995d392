Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' IF condition THEN statement [ELSE statement].
    ''' </summary>
    Public NotInheritable Class SyntaxNodeIf
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        ''' <summary>
        ''' 0 IF, 1 condition, 2 THEN, 3 statement, 4 ELSE, 5 statement.
        ''' </summary>
        Private mStep As Integer = -1

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.If
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type = TokenType.Empty Then Return
            ' mStep moves forward once for each non-empty token that reaches this node. A child
            ' node hands a token back here when it cannot use it, and that token then fills the
            ' next slot.
            mStep += 1
            Select Case mStep
                Case 0
                Case 1
                    ' The condition opens an Expression child. The child stops at THEN, which
                    ' comes back here as step 2.
                    CreateNewNode(NodeType.Expression, token)
                Case 2
                    If token.Id = TokenId.Then Then Return
                    ' Without THEN the token starts the statement.
                    CompileUnit.AddMessage(token, ErrorLang.ExpectedThen)
                    ' Setting the step to 3 lets step 4 still take an ELSE after this statement.
                    mStep = 3
                    CreateNewNode(NodeType.Statement, token)
                Case 3, 5
                    CreateNewNode(NodeType.Statement, token)
                Case 4
                    ' At step 4 an ELSE is consumed and step 5 opens its statement. Any other
                    ' token ends the IF.
                    If token.Id <> TokenId.Else Then CloseAndPrepare(token)
                Case Else
                    CloseAndPrepare(token)
            End Select
        End Sub

        Friend Overrides Sub Close(ByVal token As Tokens.IToken)
            ' Closing before step 3 reports a missing THEN. This also happens after THEN when no
            ' statement follows.
            If mStep < 3 Then CompileUnit.AddMessage(token, ErrorLang.ExpectedThen)
        End Sub

    End Class
End Namespace
