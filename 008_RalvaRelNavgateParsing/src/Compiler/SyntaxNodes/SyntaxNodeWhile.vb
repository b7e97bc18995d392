' Parses a while loop by counting the tokens it prepares. The counter starts at -1, so the first
' counted token is 0. Count 1 opens a Factor child for the condition, count 2 must be Do, and
' count 3 opens a Statement child for the body. A semicolon passed to Finish closes the loop.
' Close reports a missing Do if the count never got past 1.
Namespace Compiler.SyntaxNodes
    Public NotInheritable Class SyntaxNodeWhile
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        Private mTokenCount As Integer

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.While
            mTokenCount = -1
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If Not ExitPrepare(token) Then
                mTokenCount += 1
                Select Case mTokenCount
                    Case 1
                        CreateNewNode(NodeType.Factor, token)
                    Case 3
                        CreateNewNode(NodeType.Statement, token)
                End Select
            End If
        End Sub

        Friend Overrides Sub AddToken(ByVal token As Tokens.IToken)
            AddTokenToCollection(token)
            ' Only the token at count 2 is checked; anything but Do is reported as an error but is
            ' still kept in the collection.
            If mTokenCount = 2 Then
                Select Case token.Id
                    Case TokenId.Do
                    Case Else
                        CompileUnit.AddMessage(token, ErrorLang.ExpectedDoFound)
                End Select
            End If
        End Sub

        Friend Overrides Sub Finish(ByVal token As Tokens.IToken)
            Select Case token.Id
                Case TokenId.SemiColon : CloseAndFinish(token)
            End Select
        End Sub

        Friend Overrides Function ReturnToken(ByVal token As Tokens.IToken) As Boolean
            Select Case token.Id
                Case TokenId.Do
                    ' True only at count 1, after the condition child has been created and before
                    ' Do has been counted; a Do at any other point is not claimed.
                    Return (mTokenCount = 1)
                Case Else
                    Return False
            End Select
        End Function

        Friend Overrides Sub Close(ByVal token As Tokens.IToken)
            Select Case mTokenCount
                Case 0, 1
                    CompileUnit.AddMessage(token, ErrorLang.ExpectedDoFound)
            End Select
        End Sub

    End Class
End Namespace
