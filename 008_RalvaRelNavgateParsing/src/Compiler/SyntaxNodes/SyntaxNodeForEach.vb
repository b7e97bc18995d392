' ReSharper disable CheckNamespace
' ReSharper disable UnusedMember.Global
' ReSharper disable UnusedAutoPropertyAccessor.Global
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification

Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' Parses a For Each loop with the same advance-by-Prepare scheme as the For node. It has one
    ''' collection expression and the In keyword in place of an assignment and a limit.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeForEach

        Inherits SyntaxNodeBase

        'For each X in Y DO
        Public Overrides Property Type As NodeType = NodeType.ForEach
        ''' <summary>
        ''' Starts at -1 so the first Prepare that advances gives STT_FOR (0); each later one moves
        ''' to the next of the stages listed below.
        ''' </summary>
        Private _state As Integer = -1 ' used to record the state

        '   0 - 'For Each
        '   1 - 'For Each [Variable] 
        '   2 - 'For Each [Variable] In 
        '   3 - 'For Each [Variable] In [Vairable] 
        '   4 - 'For Each [Variable] In [Vairable]  Do
        '   5 - 'For Each [Variable] In [Vairable]  Do [Statement]

        Private Const STT_FOR = 0
        Private Const STT_FOR_EACH = 1
        Private Const STT_FOR_EACH_IN = 2
        Private Const STT_FOR_EACH_IN_OBJ = 3
        Private Const STT_FOR_EACH_IN_OBJ_DO = 4
        Private Const STT_FOR_EACH_STATEMENT = 5

        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
        End Sub

#Region " Methods "

        Friend Overrides Sub Prepare(token As IToken)

            If Not ExitPrepare(token) Then
                ' The node advances only when ExitPrepare returns False. At STT_FOR_EACH_IN_OBJ
                ' (3) the collection expression is created and kept in _limitValue.
                _state += 1

                Select Case _state

                    Case STT_FOR_EACH
                        CreateNewNode(NodeType.Variable, token)

                    Case STT_FOR_EACH_IN

                    Case STT_FOR_EACH_IN_OBJ
                        _limitValue = CreateNewNode(NodeType.Expression, token)

                    Case STT_FOR_EACH_IN_OBJ_DO

                    Case STT_FOR_EACH_STATEMENT
                        CreateNewNode(NodeType.Statement, token)

                    Case Else

                End Select
            End If

        End Sub

        Private _limitValue As SyntaxNodeExpression

        Friend Overrides Sub AddToken(token As IToken)

            ' The token is stored before the stage check, so a reported token is still kept.
            AddTokenToCollection(token)

            Select Case _state

                Case STT_FOR_EACH
                    ' At stage 1 the token is registered as the loop variable with the compile
                    ' unit.
                    Identifier.AssignLoopVariable(CompileUnit, token)

                Case STT_FOR_EACH_IN

                    ' Any token other than In is reported, but the stage is still counted as done.
                    If token.Id <> TokenId.In Then
                        CompileUnit.AddMessage(token, Nothing)
                    End If

                Case STT_FOR_EACH_IN_OBJ

                Case STT_FOR_EACH_IN_OBJ_DO
                    If token.Id <> TokenId.Do Then
                        CompileUnit.AddMessage(token, Nothing)
                    End If

                Case Else

            End Select

        End Sub

        Friend Overrides Function ReturnToken(token As IToken) As Boolean

            ' In ends the stage only at STT_FOR_EACH (1), and Do only at STT_FOR_EACH_IN_OBJ (3);
            ' every other case returns False.
            Select Case token.Id

                Case TokenId.Do
                    Return _state = STT_FOR_EACH_IN_OBJ

                Case TokenId.In
                    Return _state = STT_FOR_EACH

                Case Else
                    Return False
            End Select

        End Function

        Friend Overrides Sub Close(token As IToken)

            Select Case _state

                ' Closing at stage 0 means nothing followed For Each, and stages 1 to 3 mean the
                ' loop stopped before Do. Closing at Do (4), at the statement (5) or at -1 reports
                ' nothing.
                Case STT_FOR
                    CompileUnit.AddMessage(token, "i^MV^]SZ" & ChrW(31) & "ZGOZ\KZ[" & ChrW(17))

                Case STT_FOR_EACH, STT_FOR_EACH_IN, STT_FOR_EACH_IN_OBJ
                    CompileUnit.AddMessage(token, Nothing)

                Case Else

            End Select

        End Sub

#End Region

    End Class

End Namespace
