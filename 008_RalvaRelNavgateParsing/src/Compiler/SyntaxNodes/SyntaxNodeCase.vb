Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens


Namespace Compiler.SyntaxNodes


	''' <summary>
	''' Syntax note case class
	''' </summary>
	Public NotInheritable Class SyntaxNodeCase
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
			Me.Type = NodeType.Case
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
		Friend Overrides Sub Prepare(token As Tokens.IToken)

			'' Exit on return of next?
			If ExitPrepare(token) Then Exit Sub

			'' Increment
			_Step += 1

			'' Control
			Select Case _Step
				Case 1
					CreateNewNode(NodeType.Expression, token)

				Case 2
					'' Must be of (checked when added)

				Case 3
					CreateNewNode(NodeType.CaseItem, token)

				Case 4
					Select Case token.Id
						Case TokenId.Else
							'' Else statements follow

						Case TokenId.End
							_Step = 6

						Case Else

							'' Next
							_Step = 3
							CreateNewNode(NodeType.CaseItem, token)

					End Select

				Case 5
					CreateNewNode(NodeType.Statements, token)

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
			If _Step = 2 Then

				'' Must be of
				If Not token.Is_(TokenId.Of) Then
					CompileUnit.AddMessage(token, "")

				End If

			End If

		End Sub

		#End Region

		#Region " Has finished? "

		''' <summary>
		''' Has finished?
		''' </summary>
		Friend Overrides Sub Finish(token As Tokens.IToken)

			Select Case token.Id
				Case TokenId.Else

					'' (Need to move to else)
					_Step = 4

				Case TokenId.End
					If _Step = 4 Or _Step = 6 Then

						'' Close off syntax
						ActivateParent(token)

					End If

			End Select

		End Sub

		#End Region

		#Region " Return token "

		''' <summary>
		''' Return token
		''' </summary>
		Friend Overrides Function ReturnToken(token As Tokens.IToken) As Boolean

			'' Return error flag
			Select Case token.Id
				Case TokenId.Of

					'' It's ok to move on...
					Return _Step = 1

				Case TokenId.End
					Return _Step = 2 Or _Step = 3 Or _Step = 4 Or _Step = 5

				Case TokenId.Else
					Return _Step = 2 Or _Step = 3

				Case TokenId.SemiColon
					Return _Step = 4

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

				Case Else

					'' Must be an END
					If Tokens(Tokens.Count - 1).Id <> TokenId.End Then
						CompileUnit.AddMessage(token, "")

					End If

			End Select

		End Sub

		#End Region

	End Class
End Namespace
