Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens


Namespace Compiler.SyntaxNodes


	''' <summary>
	''' Syntax note break class
	''' </summary>
	Public NotInheritable Class SyntaxNodeBreak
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
			Me.Type = NodeType.Break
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

			'' A second token is an error
			If _Step = 1 Then
				CompileUnit.AddMessage(token, "lFQK^G" & ChrW(31) & "ZMMPM" & ChrW(17))
			End If

		End Sub

		#End Region

		#Region " Close "

		''' <summary>
		''' Close this node
		''' </summary>
		Friend Overrides Sub Close(token As Tokens.IToken)

			'' This can only be used in a loop
			If Not Find_Loop(Me, 1) Then
				CompileUnit.AddMessage(Tokens(0), ChrW(24) & "}mz~t" & ChrW(31) & "LK^KZRZQK" & ChrW(31) & "\^Q" & ChrW(31) & "PQSF" & ChrW(31) & "^OOZ^M" & ChrW(31) & "VQLV[Z" & ChrW(31) & "VQ" & ChrW(31) & "^" & ChrW(31) & "SPPO" & ChrW(17))
			End If

		End Sub

		''' <summary>
		''' Find a loop
		''' </summary>
		Private Shared Function Find_Loop(parent As ISyntaxNode, count As Integer) As Boolean

			'' Must exist (up to a depth of 100)
			If parent.ParentNode IsNot Nothing And count <> 100 Then

				'' Is it a loop?
				Select Case parent.Type
					Case NodeType.Repeat,
					 NodeType.While,
					 NodeType.For,
					 NodeType.ForEach

						'' Yes
						Return True

				End Select

				'' Recursive find to top level
				Return Find_Loop(parent.ParentNode, count + 1)

			End If

			'' Not found
			Return False

		End Function

		#End Region

	End Class
End Namespace
