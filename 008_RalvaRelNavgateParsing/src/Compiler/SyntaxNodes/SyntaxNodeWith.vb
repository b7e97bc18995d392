' Parses a with block by counting prepared tokens from -1. Count 1 opens a Variable child for the
' record. Count 2 registers that variable in the active parse object's scope and expects Do. Count
' 3 opens the body Statement, and count 4 ends the block. The scope's end offset is set from the
' token that ends the block, either at count 4 or when Close runs.
Namespace Compiler.SyntaxNodes
    Public NotInheritable Class SyntaxNodeWith
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        Private mTokenCount As Integer
        ''' <summary>
        ''' Set at count 1 and read in AddToken at count 2, when its NodeToken is added to the
        ''' scope.
        ''' </summary>
        Private mVariable As SyntaxNodeVariable

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.With
            mTokenCount = -1
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If Not ExitPrepare(token) Then
                mTokenCount += 1
                Select Case mTokenCount
                    Case 1
                        mVariable = DirectCast(CreateNewNode(NodeType.Variable, token), SyntaxNodeVariable)
                    Case 3
                        CreateNewNode(NodeType.Statement, token)
                    Case 4
                        With CompileUnit.ActiveParseObject.Scope
                            .SetEndOffset(token.EndOffset)
                        End With
                        CloseAndPrepare(token)
                End Select
            End If
        End Sub

        Friend Overrides Sub AddToken(ByVal token As Tokens.IToken)
            AddTokenToCollection(token)
            Select Case mTokenCount
                Case 2
                    ' The variable is added to the scope before Do is checked, so it is registered
                    ' even when Do is missing.
                    CompileUnit.ActiveParseObject.Scope.AddVariable(CompileUnit, mVariable.NodeToken)
                    If token.Id <> TokenId.Do Then
                        CompileUnit.AddMessage(token, ErrorLang.ExpectedDoAfterRecord)
                    End If
            End Select
        End Sub

        Friend Overrides Function ReturnToken(ByVal token As Tokens.IToken) As Boolean
            Select Case token.Id
                Case TokenId.Do
                    Return (mTokenCount = 1)
                Case Else
                    Return False
            End Select
        End Function

        Friend Overrides Sub Close(ByVal token As Tokens.IToken)
            ' Count 0 means no record was seen and count 1 means no Do; later counts close without
            ' a message, but the scope end offset is always set.
            Select Case mTokenCount
                Case 0
                    CompileUnit.AddMessage(token, ErrorLang.ExpectedRecord)
                Case 1
                    CompileUnit.AddMessage(token, ErrorLang.ExpectedDo)
            End Select
            CompileUnit.ActiveParseObject.Scope.SetEndOffset(token.EndOffset)
        End Sub

    End Class
End Namespace
