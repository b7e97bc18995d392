Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' One statement. Its first token tells its kind: a compound or control statement gets the node
    ''' of that kind, a name starts an assignment or a call. As an Assignment (an entry of a statement
    ''' list) it keeps the semicolon that ends it; as a Statement (the body of IF, WHILE, FOR, WITH
    ''' or a case entry) it hands END, UNTIL and ELSE back to the node it belongs to.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeStatement
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        Private mState As StatementState
        Private mPassOver As Boolean

        Private Enum StatementState
            Fresh
            Started
            Target
            Value
            Complete
        End Enum

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Statement
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type = TokenType.Empty Then Return
            If mState = StatementState.Fresh Then
                PrepareFirst(token)
                Return
            End If
            If token.Id = TokenId.SemiColon Then Return
            If EndsStatement(token) Then
                CloseAndPrepare(token)
                Return
            End If
            Select Case mState
                Case StatementState.Target
                    If IsAssignment(token) Then mState = StatementState.Value : Return
                Case StatementState.Value
                    mState = StatementState.Complete
                    CreateNewNode(NodeType.Expression, token)
                    Return
            End Select
            ' Anything else after a whole statement means a missing semicolon; the rest of the
            ' statement is passed over.
            If Not mPassOver Then CompileUnit.AddMessage(token, ErrorLang.ExpectedSemiColon)
            mPassOver = True
        End Sub

        ''' <summary>
        ''' The first token of the statement.
        ''' </summary>
        Private Sub PrepareFirst(ByVal token As Tokens.IToken)
            If EndsStatement(token) AndAlso token.Id <> TokenId.SemiColon Then
                Dim list As ISyntaxNode = ParentNode
                If list.Type = NodeType.Statements AndAlso list.ParentNode IsNot Nothing AndAlso list.ParentNode.ReturnToken(token) Then
                    ' The list is over: this empty entry is dropped and the list is closed.
                    list.ChildNodes.Remove(Me)
                    list.Tokens.Remove(NodeToken)
                    DirectCast(list, SyntaxNodeBase).CloseAndPrepare(token)
                    Return
                End If
                If Type = NodeType.Statement Then
                    CloseAndPrepare(token)
                    Return
                End If
            End If
            mState = StatementState.Started
            Select Case token.Id
                Case TokenId.SemiColon
                Case TokenId.Begin : CreateNewNode(NodeType.Begin, token)
                Case TokenId.If : CreateNewNode(NodeType.If, token)
                Case TokenId.Case : CreateNewNode(NodeType.Case, token)
                Case TokenId.While : CreateNewNode(NodeType.While, token)
                Case TokenId.Repeat : CreateNewNode(NodeType.Repeat, token)
                Case TokenId.For : CreateNewNode(NodeType.For, token)
                Case TokenId.ForEach : CreateNewNode(NodeType.ForEach, token)
                Case TokenId.With : CreateNewNode(NodeType.With, token)
                Case TokenId.Break : CreateNewNode(NodeType.Break, token)
                Case TokenId.Exit : CreateNewNode(NodeType.Exit, token)
                Case TokenId.Identifier
                    mState = StatementState.Target
                    CreateNewNode(NodeType.Variable, token)
                Case Else
                    CompileUnit.AddMessage(token, String.Format(ErrorLang.UnexpectedToken, token.Text))
                    mPassOver = True
            End Select
        End Sub

        ''' <summary>
        ''' Takes back the words that end the statement and, after its target, the assignment.
        ''' </summary>
        Friend Overrides Function ReturnToken(ByVal token As Tokens.IToken) As Boolean
            If EndsStatement(token) Then Return True
            Return mState = StatementState.Target AndAlso IsAssignment(token)
        End Function

        Private Shared Function IsAssignment(ByVal token As Compiler.Tokens.IToken) As Boolean
            Return token.Type = TokenType.Assignment
        End Function

    End Class
End Namespace
