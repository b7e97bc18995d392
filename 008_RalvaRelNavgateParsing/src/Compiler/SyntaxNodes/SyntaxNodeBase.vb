Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' Base of every syntax node. A node collects the tokens fed to it by the compile unit and
    ''' creates child nodes; the compile unit always feeds the node held in CurrentNode. A child
    ''' stands in its parent's tokens by its NodeToken.
    ''' </summary>
    Public MustInherit Class SyntaxNodeBase
        Implements ISyntaxNode

#Region " Member variables "

        Private ReadOnly mCompileUnit As CompileUnit
        Private mParentNode As ISyntaxNode
        Private ReadOnly mTokens As New ObjectModel.Collection(Of Compiler.Tokens.IToken)
        Private ReadOnly mChildNodes As New ObjectModel.Collection(Of ISyntaxNode)
        Private mStartOffset As Integer
        Private mEndOffset As Integer
        Private ReadOnly mNodeToken As Compiler.Tokens.TokenNode

#End Region

#Region " Construction "

        ''' <summary>
        ''' Start a new syntax node below the given parent (Nothing for a main node).
        ''' </summary>
        Protected Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            mCompileUnit = compileUnit2
            mParentNode = parentNode2
            mNodeToken = New Compiler.Tokens.TokenNode
            mNodeToken.Node = Me
            mNodeToken.ParentNode = Me
            mNodeToken.Id = Compiler.Tokens.TokenId.Node
        End Sub

#End Region

#Region " Public properties "

        ''' <summary>
        ''' Node type
        ''' </summary>
        Public MustOverride Property Type As NodeType Implements ISyntaxNode.Type

        Friend ReadOnly Property CompileUnit As CompileUnit
            Get
                Return mCompileUnit
            End Get
        End Property

        Friend Property ParentNode As ISyntaxNode Implements ISyntaxNode.ParentNode
            Get
                Return mParentNode
            End Get
            Set(value As ISyntaxNode)
                mParentNode = value
            End Set
        End Property

        Friend ReadOnly Property Tokens As ObjectModel.Collection(Of Compiler.Tokens.IToken) Implements ISyntaxNode.Tokens
            Get
                Return mTokens
            End Get
        End Property

        Friend ReadOnly Property ChildNodes As ObjectModel.Collection(Of ISyntaxNode) Implements ISyntaxNode.ChildNodes
            Get
                Return mChildNodes
            End Get
        End Property

        Friend Property StartOffset As Integer Implements ISyntaxNode.StartOffset
            Get
                Return mStartOffset
            End Get
            Set(value As Integer)
                mStartOffset = value
            End Set
        End Property

        ''' <summary>
        ''' 0 while the node is still open.
        ''' </summary>
        Friend Property EndOffset As Integer Implements ISyntaxNode.EndOffset
            Get
                Return mEndOffset
            End Get
            Set(value As Integer)
                mEndOffset = value
            End Set
        End Property

        Friend ReadOnly Property NodeToken As Compiler.Tokens.TokenNode Implements ISyntaxNode.NodeToken
            Get
                Return mNodeToken
            End Get
        End Property

#End Region

#Region " Node hooks "

        ''' <summary>
        ''' Default: hand the token back to the parent when the parent asks for it.
        ''' </summary>
        Friend Overridable Sub Prepare(token As Compiler.Tokens.IToken) Implements ISyntaxNode.Prepare
            ExitPrepare(token)
        End Sub

        Friend Overridable Sub AddToken(token As Compiler.Tokens.IToken) Implements ISyntaxNode.AddToken
            AddTokenToCollection(token)
        End Sub

        ''' <summary>
        ''' Default: a semicolon ends the node and goes on to the parent's Finish, up to the first
        ''' node that keeps it (a statement list).
        ''' </summary>
        Friend Overridable Sub Finish(token As Compiler.Tokens.IToken) Implements ISyntaxNode.Finish
            If token.Id = Compiler.Tokens.TokenId.SemiColon Then CloseAndFinish(token)
        End Sub

        Friend Overridable Sub Close(token As Compiler.Tokens.IToken) Implements ISyntaxNode.Close
        End Sub

        ''' <summary>
        ''' True when this node takes the token back from the child that is current.
        ''' </summary>
        Friend Overridable Function ReturnToken(token As Compiler.Tokens.IToken) As Boolean Implements ISyntaxNode.ReturnToken
            Return False
        End Function

#End Region

#Region " Navigation "

        ''' <summary>
        ''' The deepest node whose range holds the offset (StartOffset &lt;= offset &lt; EndOffset; an open
        ''' node reaches to the end).
        ''' </summary>
        Friend Function NodeAtOffset(offset As Integer) As ISyntaxNode Implements ISyntaxNode.NodeAtOffset
            For Each childNode In ChildNodes
                If HoldsOffset(childNode, offset) Then
                    Return childNode.NodeAtOffset(offset)
                End If
            Next
            Return Me
        End Function

        ''' <summary>
        ''' The token whose text holds the offset, searching the child nodes first; a NoneToken when
        ''' there is none.
        ''' </summary>
        Friend Function TokenAtOffset(offset As Integer) As Compiler.Tokens.IToken Implements ISyntaxNode.TokenAtOffset
            For Each childNode In ChildNodes
                If HoldsOffset(childNode, offset) Then
                    Dim found = childNode.TokenAtOffset(offset)
                    If found.Id <> Compiler.Tokens.TokenId.None Then Return found
                End If
            Next
            For Each token In Tokens
                If token.Type = Compiler.Tokens.TokenType.Node Then Continue For
                If token.StartOffset <= offset AndAlso offset < token.EndOffset Then
                    Return token
                End If
            Next
            Return New NoneToken
        End Function

        Friend Function FullTree(indent As Integer) As String Implements ISyntaxNode.FullTree
            Dim sb As New System.Text.StringBuilder
            sb.Append(New String(" "c, indent))
            sb.Append(String.Format("{0} [{1}..{2}]", Type, StartOffset, EndOffset))
            sb.AppendLine()
            For Each childNode In ChildNodes
                sb.Append(childNode.FullTree(indent + 2))
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' The nearest node of the given type that starts at or before the offset: the deepest node
        ''' below this one that holds the offset, or one of its parents.
        ''' </summary>
        Friend Function GetNodeBeforeOffset(nodeType2 As NodeType, offset As Integer) As ISyntaxNode Implements ISyntaxNode.GetNodeBeforeOffset
            Dim node As ISyntaxNode = NodeAtOffset(offset)
            While node IsNot Nothing
                If node.Type = nodeType2 AndAlso node.StartOffset <= offset Then
                    Return node
                End If
                node = node.ParentNode
            End While
            Return Nothing
        End Function

        Private Shared Function HoldsOffset(node As ISyntaxNode, offset As Integer) As Boolean
            If node.StartOffset > offset Then Return False
            Return node.EndOffset = 0 OrElse offset < node.EndOffset
        End Function

#End Region

#Region " Protected helpers "

        ''' <summary>
        ''' Creates a child node of the given type, adds its NodeToken to this node, makes it the
        ''' current node and prepares it with the token that opened it.
        ''' </summary>
        Protected Function CreateNewNode(type2 As NodeType, token As Compiler.Tokens.IToken) As SyntaxNodeBase
            Dim node As SyntaxNodeBase
            Select Case type2
                Case NodeType.Begin
                    node = New SyntaxNodeBegin(CompileUnit, Me)
                Case NodeType.Break
                    node = New SyntaxNodeBreak(CompileUnit, Me)
                Case NodeType.Case
                    node = New SyntaxNodeCase(CompileUnit, Me)
                Case NodeType.CaseItem
                    node = New SyntaxNodeCaseItem(CompileUnit, Me)
                Case NodeType.Expression, NodeType.Factor
                    node = New SyntaxNodeExpression(CompileUnit, Me)
                Case NodeType.For
                    node = New SyntaxNodeFor(CompileUnit, Me)
                Case NodeType.ForEach
                    node = New SyntaxNodeForEach(CompileUnit, Me)
                Case NodeType.Glued, NodeType.Switch
                    node = New SyntaxNodeGlued(CompileUnit, Me)
                Case NodeType.If
                    node = New SyntaxNodeIf(CompileUnit, Me)
                Case NodeType.List
                    node = New SyntaxNodeList(CompileUnit, Me)
                Case NodeType.Parenthesis, NodeType.FunctionCall, NodeType.Dimension, NodeType.In
                    node = New SyntaxNodeParenthesis(CompileUnit, Me)
                Case NodeType.Procedure
                    node = New SyntaxNodeProcedure(CompileUnit, Me)
                Case NodeType.Repeat
                    node = New SyntaxNodeRepeat(CompileUnit, Me)
                Case NodeType.Statement, NodeType.Assignment
                    node = New SyntaxNodeStatement(CompileUnit, Me)
                Case NodeType.Statements
                    node = New SyntaxNodeStatements(CompileUnit, Me)
                Case NodeType.Variable, NodeType.Exit
                    node = New SyntaxNodeVariable(CompileUnit, Me)
                Case NodeType.While
                    node = New SyntaxNodeWhile(CompileUnit, Me)
                Case NodeType.With
                    node = New SyntaxNodeWith(CompileUnit, Me)
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(type2))
            End Select
            node.Type = type2
            node.StartOffset = token.StartOffset
            ChildNodes.Add(node)
            AddToken(node.NodeToken)
            CompileUnit.CurrentNode = node
            node.Prepare(token)
            Return node
        End Function

        ''' <summary>
        ''' Opens parentheses. After a name in a variable they hold the arguments of a call: a
        ''' FunctionCall, whose first token becomes the name (moved from this node).
        ''' </summary>
        Protected Function CreateParenthesisNode(token As Compiler.Tokens.IToken) As SyntaxNodeBase
            Dim name As Compiler.Tokens.IToken = Nothing
            If Type = NodeType.Variable Then name = Tokens.LastOrDefault(Function(item) item.Type <> Compiler.Tokens.TokenType.Empty)
            If name Is Nothing OrElse Not TypeOf name Is Compiler.Tokens.TokenNode OrElse Not TypeOf DirectCast(name, Compiler.Tokens.TokenNode).Node Is SyntaxNodeGlued Then
                Return CreateNewNode(NodeType.Parenthesis, token)
            End If
            Tokens.Remove(name)
            Dim node = CreateNewNode(NodeType.FunctionCall, token)
            node.Tokens.Insert(0, name)
            Return node
        End Function

        ''' <summary>
        ''' True when the node must not count the token: an empty token (whitespace, comment, new
        ''' line) is passed over, and a token that the parent takes back, while this node does not
        ''' take it from its own child, is handed back (this node is closed and the parent is
        ''' prepared with it).
        ''' </summary>
        Protected Function ExitPrepare(token As Compiler.Tokens.IToken) As Boolean
            If token.Type = Compiler.Tokens.TokenType.Empty Then Return True
            If ReturnToken(token) Then Return False
            If ParentNode IsNot Nothing AndAlso ParentNode.ReturnToken(token) Then
                CloseAndPrepare(token)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Closes this node before the token (the token is not part of it) and prepares the parent
        ''' with it.
        ''' </summary>
        Protected Friend Sub CloseAndPrepare(token As Compiler.Tokens.IToken)
            EndOffset = token.StartOffset
            Close(token)
            If ParentNode Is Nothing Then Return
            CompileUnit.CurrentNode = ParentNode
            ParentNode.Prepare(token)
        End Sub

        ''' <summary>
        ''' Closes this node after the token (the token is its last one) and lets the parent finish
        ''' on it.
        ''' </summary>
        Protected Sub CloseAndFinish(token As Compiler.Tokens.IToken)
            EndOffset = token.EndOffset
            Close(token)
            If ParentNode Is Nothing Then Return
            CompileUnit.CurrentNode = ParentNode
            ParentNode.Finish(token)
        End Sub

        ''' <summary>
        ''' Ends this node with the token, without closing it, and makes the parent current.
        ''' </summary>
        Protected Sub ActivateParent(token As Compiler.Tokens.IToken)
            EndOffset = token.EndOffset
            If ParentNode Is Nothing Then Return
            CompileUnit.CurrentNode = ParentNode
        End Sub

        Protected Sub AddTokenToCollection(token As Compiler.Tokens.IToken)
            Tokens.Add(token)
        End Sub

        ''' <summary>
        ''' True for the words that end a statement: a semicolon, END, UNTIL or ELSE.
        ''' </summary>
        Protected Shared Function EndsStatement(token As Compiler.Tokens.IToken) As Boolean
            Select Case token.Id
                Case Compiler.Tokens.TokenId.SemiColon, Compiler.Tokens.TokenId.End, Compiler.Tokens.TokenId.Until, Compiler.Tokens.TokenId.Else
                    Return True
            End Select
            Return False
        End Function

#End Region

    End Class

End Namespace
