Imports RalvaRel.Navgate.Parsing.Identification

Namespace Compiler.SyntaxNodes
    Public NotInheritable Class SyntaxNodeVariable
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Private Properties -----------------------------------------
        Private Property ParentInstance As Instance

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Variable
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If Not ExitPrepare(token) Then
                Select Case token.Id
                    Case TokenId.Operators,
                         TokenId.Dot,
                         TokenId.Identifier
                        ' The glued child takes its LastToken from MoveTrailingToken and is handed
                        ' this node's ParentInstance.
                        With DirectCast(CreateNewNode(NodeType.Glued, token), SyntaxNodeGlued)
                            .LastToken = .MoveTrailingToken()
                            .ParentInstance = ParentInstance
                        End With

                    Case TokenId.OpenParenthesis
                        CreateParenthesisNode(token)

                    Case Else
                        ' If the parent declines the token, Prepare does nothing more with it and
                        ' this node stays open.
                        If ParentNode.ReturnToken(token) Then
                            CloseAndPrepare(token)
                        End If
                End Select
            End If
        End Sub

        Friend Overrides Sub AddToken(ByVal token As Tokens.IToken)
            If token.Id = TokenId.Identifier Then
                Identifier.Assign(CompileUnit, token)
            End If
            AddTokenToCollection(token)
        End Sub

    End Class
End Namespace
