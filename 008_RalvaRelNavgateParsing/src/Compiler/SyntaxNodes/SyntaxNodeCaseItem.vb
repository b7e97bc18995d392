Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens


Namespace Compiler.SyntaxNodes
	''' <summary>
	''' Syntax node case item class
	''' </summary>
	Public NotInheritable Class SyntaxNodeCaseItem
		Inherits SyntaxNodeBase

		#Region " Member variables "

		Private Type_ As NodeType
		Private _Step As Integer

		#End Region

		#Region " Construction "

		''' <summary>
		''' Start a new syntax tree
		''' </summary>
		Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
			MyBase.New(compileUnit2, parentNode2)
			Me.Type = NodeType.CaseItem
			_Step = -1
		End Sub

		#End Region

		#Region " Public properties "

		''' <summary>
		''' Node type
		''' </summary>
		Public Overrides Property Type As NodeType
			Get
				Return Type_
			End Get
			Set(value As NodeType)
				Type_ = value
			End Set
		End Property

		#End Region

		#Region " Prepare this node "

		''' <summary>
		''' Prepare this node
		''' </summary>
		''' <remarks>Don't re-order this code!</remarks>
		Friend Overrides Sub Prepare(token As Tokens.IToken)

			'' Exit on return of next?
			If ExitPrepare(token) Then Exit Sub

			'' Increment
			_Step += 1

			'' Control
			Select Case _Step

				Case 0
					CreateNewNode(NodeType.List, token)

				Case 1
					'' Must be a colon (checked when added)

				Case 2
					CreateNewNode(NodeType.Statement, token)

			End Select

		End Sub

		#End Region

		#Region " Add node to the list "

		''' <summary>
		''' Add a token to this node
		''' </summary>
		Friend Overrides Sub AddToken(token As Tokens.IToken)
			AddTokenToCollection(token)

			'' Control
			If _Step = 1 Then

				'' Must be case statement...
				If Not token.Is_(TokenId.Colon) Then
					CompileUnit.AddMessage(token, "")

				End If

			End If

		End Sub

		#End Region

		#Region " Return token "

		''' <summary>
		''' Return token
		''' </summary>
		Friend Overrides Function ReturnToken(token As Tokens.IToken) As Boolean

			'' Return error flag
			Select Case token.Id
				Case TokenId.Colon

					'' It's ok to move on...
					Return (_Step = 0)

				Case TokenId.SemiColon
					Return True

			End Select

			'' Valid...
			Return False

		End Function

		#End Region

		#Region " Close "

		''' <summary>
		''' Close this node
		''' </summary>
		Friend Overrides Sub Close(token As Tokens.IToken)

			'' Check code
			Select Case _Step

				Case 0
					CompileUnit.AddMessage(token, "zGOMZLLVPQ" & ChrW(31) & "ZGOZ\KZ[" & ChrW(17))

				Case 1
					CompileUnit.AddMessage(token, "")

			End Select

		End Sub

		#End Region

	End Class
End Namespace
