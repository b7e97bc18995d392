Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' One name of a designator. Opened by a name, it is the head of the chain and is looked up in
    ''' scope; opened by a period or a double colon, it holds the part before (LastToken), the glue
    ''' and the member name. While it waits for the member it is a Switch node, where a BREAK is a
    ''' member name and not a statement. Its identity becomes the identity of the designator.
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

        ''' <summary>
        ''' The glue token (period or double colon) that opened the node, if any.
        ''' </summary>
        Friend Property GlueToken As Tokens.IToken

        'Privates ---------------------------------------------------
        Private mNamed As Boolean

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Glued
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type = TokenType.Empty Then Return
            If Not mNamed Then
                If token.Id = TokenId.Identifier Then Return
                If token.Type = TokenType.Glue AndAlso Tokens.Count = 0 Then
                    GlueToken = token
                    Type = NodeType.Switch
                    Return
                End If
            End If
            CloseAndPrepare(token)
        End Sub

        Friend Overrides Sub AddToken(ByVal token As Tokens.IToken)
            AddTokenToCollection(token)
            If token.Id <> TokenId.Identifier Then Return
            mNamed = True
            Type = NodeType.Glued
            Identification.Identifier.Assign(CompileUnit, token)
            NodeToken.Identity = token.Identity
            ParentNode.NodeToken.Identity = token.Identity
        End Sub

        'Methods ----------------------------------------------------
        ''' <summary>
        ''' Moves the trailing token of the parent node, the part before the glue, into this node
        ''' and returns it. A head node moves nothing.
        ''' </summary>
        Friend Function MoveTrailingToken() As Tokens.IToken
            If GlueToken Is Nothing Then Return Nothing
            Dim index As Integer = ParentNode.Tokens.IndexOf(NodeToken) - 1
            Do While index >= 0 AndAlso ParentNode.Tokens(index).Type = TokenType.Empty
                index -= 1
            Loop
            If index < 0 Then Return Nothing
            Dim trailing As Tokens.IToken = ParentNode.Tokens(index)
            ParentNode.Tokens.RemoveAt(index)
            Tokens.Insert(0, trailing)
            Return trailing
        End Function

    End Class
End Namespace
