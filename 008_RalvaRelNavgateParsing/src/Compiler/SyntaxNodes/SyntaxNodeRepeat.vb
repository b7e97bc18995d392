Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' REPEAT statements UNTIL condition.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeRepeat
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        ''' <summary>
        ''' 0 REPEAT, 1 statements, 2 UNTIL, 3 condition.
        ''' </summary>
        Private mStep As Integer = -1

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Repeat
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type = TokenType.Empty Then Return
            mStep += 1
            Select Case mStep
                Case 0
                Case 1
                    ' UNTIL straight after REPEAT is an empty body. Setting the step to 2 makes
                    ' the next token open the condition at step 3.
                    If token.Id = TokenId.Until Then
                        mStep = 2
                    Else
                        ' The Statements child gives back UNTIL through ReturnToken. It arrives
                        ' here as step 2, which consumes it.
                        CreateNewNode(NodeType.Statements, token)
                    End If
                Case 3
                    CreateNewNode(NodeType.Expression, token)
                Case 2
                Case Else
                    ' The first token after the condition ends the REPEAT.
                    CloseAndPrepare(token)
            End Select
        End Sub

        ''' <summary>
        ''' Takes back the UNTIL that ends the statements.
        ''' </summary>
        Friend Overrides Function ReturnToken(ByVal token As Tokens.IToken) As Boolean
            ' Only during the statements step. An UNTIL inside the condition is not taken back.
            Return mStep = 1 AndAlso token.Id = TokenId.Until
        End Function

        Friend Overrides Sub Close(ByVal token As Tokens.IToken)
            ' Closing before the condition step reports a missing UNTIL. This also happens when
            ' UNTIL was seen but no condition followed.
            If mStep < 3 Then CompileUnit.AddMessage(token, ErrorLang.ExpectedUntil)
        End Sub

    End Class
End Namespace
