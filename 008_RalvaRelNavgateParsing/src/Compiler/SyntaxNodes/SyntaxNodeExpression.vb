Imports RalvaRel.Navgate.Parsing.CALObject

Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' An expression (or the Factor of a condition): operands joined by operators. It ends at the
    ''' first token that cannot go on, which goes back to the parent. Its value is carried by
    ''' NodeToken.Identity.ReturnValue once it is closed.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeExpression
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        Private mHasOperand As Boolean
        ''' <summary>
        ''' The first non-empty token must be an operand. After each operand this flag turns False,
        ''' and each binary operator turns it True again.
        ''' </summary>
        Private mExpectOperand As Boolean = True
        ''' <summary>
        ''' Holds the operator that came before the coming operand. Only its IN value is read: it
        ''' makes a following square bracket an In set instead of a Dimension.
        ''' </summary>
        Private mLastOperator As TokenId

        'Construtors ------------------------------------------------
        Public Sub New(compileUnit2 As CompileUnit, parentNode2 As ISyntaxNode)
            MyBase.New(compileUnit2, parentNode2)
            Type = NodeType.Expression
        End Sub

        'Overrides --------------------------------------------------
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type = TokenType.Empty Then Return
            ' Unary NOT, minus and plus are passed over while an operand is due, so in "- - x" the
            ' node still waits for x.
            If mExpectOperand Then
                Select Case token.Id
                    Case TokenId.Not, TokenId.Subtraction, TokenId.Addition
                        Return
                    Case TokenId.Identifier
                        TakeOperand()
                        CreateNewNode(NodeType.Variable, token)
                        Return
                    Case TokenId.OpenParenthesis
                        TakeOperand()
                        CreateParenthesisNode(token)
                        Return
                    Case TokenId.OpenSquareBrace
                        TakeOperand()
                        ' In "x IN [1, 2]" the bracket follows IN and opens an In node. A bracket
                        ' at the start or after any other operator opens a Dimension.
                        CreateNewNode(If(mLastOperator = TokenId.In, NodeType.In, NodeType.Dimension), token)
                        Return
                End Select
                ' A literal value is a complete operand in itself and needs no child node.
                If token.Type = TokenType.Value Then
                    TakeOperand()
                    Return
                End If
                ' An operator with nothing after it.
                If mHasOperand Then CompileUnit.AddMessage(token, String.Format(ErrorLang.UnexpectedToken, token.Text))
            ElseIf token.Type = TokenType.Operator AndAlso token.Id <> TokenId.Not Then
                ' An operator after an operand makes the node wait for the next operand. NOT is
                ' left out here, so "a NOT b" ends the expression before NOT.
                mExpectOperand = True
                mLastOperator = token.Id
                Return
            End If
            ' Any other token ends the expression and is passed on through CloseAndPrepare. This
            ' covers THEN, a second operand straight after one, and a token that is not an operand
            ' when one is due.
            CloseAndPrepare(token)
        End Sub

        ''' <summary>
        ''' mHasOperand only decides whether an operator with nothing after it gets reported.
        ''' mExpectOperand makes an operator the next thing due.
        ''' </summary>
        Private Sub TakeOperand()
            mHasOperand = True
            mExpectOperand = False
        End Sub

        ''' <summary>
        ''' Takes back from an operand every token that does not continue a name.
        ''' </summary>
        Friend Overrides Function ReturnToken(ByVal token As Tokens.IToken) As Boolean
            Select Case token.Id
                ' Returning False leaves these tokens to the operand, so "a.b(1)" or "a[2]" stays
                ' one operand and is not cut at the period or the bracket.
                Case TokenId.Identifier, TokenId.Dot, TokenId.DoubleColon, TokenId.OpenParenthesis, TokenId.OpenSquareBrace
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Works out the value from the operands and operators, left to right.
        ''' </summary>
        Friend Overrides Sub Close(ByVal token As Tokens.IToken)
            ' There is no precedence here. "2 + 3 * 4" is combined as (2 + 3) * 4.
            Dim result As Value = Nothing
            Dim pending As TokenId = TokenId.None
            For Each item In Tokens
                If item.Type = TokenType.Empty Then Continue For
                If item.Type = TokenType.Operator Then
                    ' Only the last operator before an operand counts, because each operator token
                    ' overwrites the earlier one.
                    pending = item.Id
                    Continue For
                End If
                Dim operand As Value = item.Identity.ReturnValue
                If result Is Nothing Then
                    ' The first operand starts the result. If NOT comes right before it, the
                    ' result is a Boolean value.
                    result = If(pending = TokenId.Not, New Value(ValueType.Boolean), operand)
                Else
                    result = Combine(result, pending, operand)
                End If
                ' Resets the operator after each operand. Two operands with nothing between them
                ' then reach Combine with None and give Unknown.
                pending = TokenId.None
            Next
            ' An expression with no operands gets an Unknown value, so ReturnValue is never
            ' Nothing after Close.
            NodeToken.Identity.ReturnValue = If(result, New Value(ValueType.Unknown))
        End Sub

        Private Shared Function Combine(left As Value, operator2 As TokenId, right As Value) As Value
            Select Case operator2
                ' Comparison, IN and the logical operators give a Boolean value without looking at
                ' their operands.
                Case TokenId.Compare, TokenId.In, TokenId.And, TokenId.Or, TokenId.Xor
                    Return New Value(ValueType.Boolean)
            End Select
            If left Is Nothing OrElse right Is Nothing Then Return New Value(ValueType.Unknown)
            Select Case operator2
                Case TokenId.Addition : Return left + right
                Case TokenId.Subtraction : Return left - right
                Case TokenId.Multiplication : Return left * right
                Case TokenId.Division : Return left / right
                ' Div and Mod always give an Integer value, whatever their operands are.
                Case TokenId.Div, TokenId.Mod : Return New Value(ValueType.Integer)
            End Select
            ' Any other operator gives Unknown. This includes None.
            Return New Value(ValueType.Unknown)
        End Function

        'Methods ----------------------------------------------------
        ''' <summary>
        ''' Checks the expression's value against the expected value and reports a type mismatch.
        ''' </summary>
        Friend Sub TestValue(value2 As Value)
            ' This value is set in Close. Before the node has closed it may be Nothing, and then
            ' nothing is checked.
            Dim result As Value = NodeToken.Identity.ReturnValue
            If result Is Nothing Then Return
            Select Case result.ValueType
                ' These value types are too vague to compare, so no mismatch is reported for them.
                Case ValueType.None, ValueType.Unknown, ValueType.Value, ValueType.Error, ValueType.Undefined
                    Return
            End Select
            If Not result.CanConvertTo(value2) Then
                CompileUnit.AddMessage(NodeToken, String.Format(ErrorLang.IncompatibleType, result.TypeString(), value2.TypeString()))
            End If
        End Sub

    End Class
End Namespace
