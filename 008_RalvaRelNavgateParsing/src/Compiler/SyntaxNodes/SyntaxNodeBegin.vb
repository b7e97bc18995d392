Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens


Namespace Compiler.SyntaxNodes
	''' <summary>
	''' Syntax node begin class
	''' </summary>
	Public NotInheritable Class SyntaxNodeBegin
		Inherits SyntaxNodeBase

		#Region " Construction "

		''' <summary>
		''' Start a new syntax tree
		''' </summary>
		Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
			MyBase.New(compileUnit2, parentNode2)
			Me.Type = NodeType.Begin
		End Sub

		#End Region 

		#Region " Public properties "

		''' <summary>
		''' Node type
		''' </summary>
		Public Overrides Property Type As NodeType

		#End Region

		#Region " Prepare this node "

		''' <summary>
		''' Prepare this node
		''' </summary>
		Friend Overrides Sub Prepare(token As Tokens.IToken)

			'' Is this the right place to be?
			If Not token.Is_(TokenId.Begin) And
			 Not token.Is_(TokenId.End) Then

				'' Add a new collection
				CreateNewNode(NodeType.Statements, token)
				Exit Sub

			End If

		End Sub

		#End Region

		#Region " Add node to the list "

		''' <summary>
		''' Add a token to this node
		''' </summary>
		Friend Overrides Sub AddToken(token As Tokens.IToken)

			'' Add to the collection
			AddTokenToCollection(token)

		End Sub

		#End Region
		
		#Region " Has finished? "

		''' <summary>
		''' Has finished?
		''' </summary>
		Friend Overrides Sub Finish(token As Tokens.IToken)

			Select Case token.Id
				Case TokenId.End
					ActivateParent(token)
			End Select

		End Sub

		#End Region

		#Region " Return token "

		''' <summary>
		''' Return token
		''' </summary>
		Friend Overrides Function ReturnToken(token As Tokens.IToken) As Boolean
		
			'' Return error flag
			Return token.Id = TokenId.End

		End Function

		#End Region

		#Region " Close "

		''' <summary>
		''' Close this node
		''' </summary>
		Friend Overrides Sub Close(token As Tokens.IToken)

			'' Must be an END
			If token.Id <> TokenId.End Then
				CompileUnit.AddMessage(token, "")
			End If

		End Sub

		#End Region

	End Class
End Namespace
