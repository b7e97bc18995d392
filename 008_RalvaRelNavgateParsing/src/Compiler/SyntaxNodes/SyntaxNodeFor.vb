' ReSharper disable CheckNamespace
' ReSharper disable UnusedMember.Global
' ReSharper disable UnusedAutoPropertyAccessor.Global

Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification

Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' Parses a For loop as a step-by-step state machine. Each Prepare call moves to the next stage
    ''' and creates that stage's child node. AddToken checks the keyword tokens of the current
    ''' stage, ReturnToken tells whether a keyword ends the current stage, and Close reports an
    ''' incomplete loop or type-checks the bounds.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeFor
        Inherits SyntaxNodeBase

        'For X = Y         , the state at Assignment
        'For X = Y To Z    , the state at Assignment 
        'For X = Y DownTo Z, the state at DownTo

        Public Overrides Property Type As NodeType = NodeType.For
        ''' <summary>
        ''' Starts at -1 so that the first Prepare that advances lands on STT_FOR (0); every later
        ''' one moves forward exactly one stage.
        ''' </summary>
        Private _state As Integer = -1 ' used to record the state

        ''' <summary>
        ''' The stage values must stay consecutive and in source order, because Prepare only ever
        ''' adds one to _state and never jumps.
        ''' </summary>
        Private Const STT_FOR = 0
        Private Const STT_FOR_VARIABLE = 1
        Private Const STT_FOR_ASSIGN = 2
        Private Const STT_FOR_ASSIGN_VALUE = 3
        Private Const STT_FOR_TO = 4
        Private Const STT_FOR_TO_VALUE = 5
        Private Const STT_FOR_DO = 6
        Private Const STT_FOR_STATEMENT = 7

        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
        End Sub

#Region " Methods "

        Friend Overrides Sub Prepare(token As IToken)

            If Not ExitPrepare(token) Then
                ' The node advances only when ExitPrepare returns False. For example, going from
                ' STT_FOR_ASSIGN (2) to STT_FOR_ASSIGN_VALUE (3) creates the start expression
                ' node.
                _state += 1

                Select Case _state

                    Case STT_FOR_VARIABLE
                        CreateNewNode(NodeType.Variable, token)

                    ' Keyword stages create no child node; the keyword itself is checked in
                    ' AddToken.
                    Case STT_FOR_ASSIGN

                    Case STT_FOR_ASSIGN_VALUE
                        _value = CreateNewNode(NodeType.Expression, token)

                    Case STT_FOR_TO

                    Case STT_FOR_TO_VALUE
                        _limitVal = CreateNewNode(NodeType.Expression, token)

                    Case STT_FOR_DO

                    Case STT_FOR_STATEMENT
                        CreateNewNode(NodeType.Statement, token)

                    Case Else

                End Select
            End If

        End Sub

        ''' <summary>
        ''' Both are kept so Close can type-check the start and limit; each stays Nothing if parsing
        ''' never reached its stage.
        ''' </summary>
        Private _value As SyntaxNodeExpression
        Private _limitVal As SyntaxNodeExpression

        Friend Overrides Sub AddToken(token As IToken)

            ' The token is stored before the stage check, so it is kept even when the check below
            ' reports it.
            AddTokenToCollection(token)

            Select Case _state

                Case STT_FOR_VARIABLE
                    ' At stage 1 the token is registered as the loop variable with the compile
                    ' unit.
                    Identifier.AssignLoopVariable(CompileUnit, token)

                Case STT_FOR_ASSIGN
                    If token.Id = TokenId.Assignment Then
                        'OK variable is done
                    Else
                        CompileUnit.AddMessage(token, Nothing)
                    End If

                Case STT_FOR_ASSIGN_VALUE

                Case STT_FOR_TO
                    ' Either direction keyword is accepted here; anything else is reported, but
                    ' the stage still counts as done.
                    If token.Id <> TokenId.To And Not token.Id = TokenId.DownTo Then
                        CompileUnit.AddMessage(token, Nothing)
                    End If

                Case STT_FOR_TO_VALUE

                Case STT_FOR_DO
                    If token.Id <> TokenId.Do Then
                        CompileUnit.AddMessage(token, Nothing)
                    End If

                Case Else

            End Select

        End Sub

        Friend Overrides Function ReturnToken(token As IToken) As Boolean

            ' Returns True only for the keyword that should follow the current stage, e.g. To or
            ' DownTo while at STT_FOR_ASSIGN_VALUE (3). The same keyword at any other stage gives
            ' False.
            Select Case token.Id
                Case TokenId.Assignment
                    Return _state = STT_FOR_VARIABLE
                Case TokenId.To, TokenId.DownTo
                    Return _state = STT_FOR_ASSIGN_VALUE
                Case TokenId.Do
                    Return _state = STT_FOR_TO_VALUE
                Case Else
                    Return False
            End Select

        End Function

        Friend Overrides Sub Close(token As IToken)

            ' Stages 0 to 5 mean the loop ended before Do, so a message is reported. The Else
            ' branch covers Do (6), the statement stage (7) and also -1, where both expressions
            ' are Nothing.
            Select Case _state

                Case STT_FOR
                    CompileUnit.AddMessage(token, "i^MV^]SZ" & ChrW(31) & "ZGOZ\KZ[" & ChrW(17))

                Case STT_FOR_VARIABLE
                    CompileUnit.AddMessage(token, Nothing)

                Case STT_FOR_ASSIGN
                    CompileUnit.AddMessage(token, "zGOMZLLVPQ" & ChrW(31) & "ZGOZ\KZ[" & ChrW(17))

                Case STT_FOR_ASSIGN_VALUE
                    CompileUnit.AddMessage(token, Nothing)

                Case STT_FOR_TO, STT_FOR_TO_VALUE
                    CompileUnit.AddMessage(token, Nothing)

                Case Else
                    ' A Boolean start paired with an Undefined limit skips the integer checks
                    ' entirely.
                    If _value IsNot Nothing AndAlso _limitVal IsNot Nothing AndAlso _value.NodeToken.Identity.ReturnValue.ValueType = ValueType.Boolean AndAlso _limitVal.NodeToken.Identity.ReturnValue.ValueType = ValueType.Undefined Then
                        Return
                    End If

                    If _value IsNot Nothing Then
                        ' Each bound is tested against Integer on its own, so a bound that was
                        ' never created is simply skipped.
                        _value.TestValue(New Value(ValueType.Integer))
                    End If
                    If _limitVal IsNot Nothing Then
                        _limitVal.TestValue(New Value(ValueType.Integer))
                    End If

            End Select

        End Sub

#End Region

    End Class

End Namespace
