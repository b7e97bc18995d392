Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' The main node of a single-line expression, such as a property value, that must give a value
    ''' of the expected type.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeMainExpression
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Privates ---------------------------------------------------
        ''' <summary>
        ''' The type the expression must give; checked when the node closes.
        ''' </summary>
        Private mValueType As CALObject.ValueType

        'Construtors ------------------------------------------------
        ''' <summary>
        ''' Anchored at the start offset; it becomes the current node.
        ''' </summary>
        Public Sub New(compileUnit2 As CompileUnit, valueType2 As CALObject.ValueType, startOffset2 As Integer)
            MyBase.New(compileUnit2, Nothing)
            Type = NodeType.MainExpression
            mValueType = valueType2
            StartOffset = startOffset2
            CompileUnit.CurrentNode = Me
        End Sub

        'Overrides --------------------------------------------------
        ''' <summary>
        ''' The first token that is not empty opens the expression.
        ''' </summary>
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If token.Type <> TokenType.Empty AndAlso ChildNodes.Count = 0 Then CreateNewNode(NodeType.Expression, token)
        End Sub

        Friend Overrides Sub Close(ByVal token As Tokens.IToken)
            If ChildNodes.Count > 0 Then DirectCast(ChildNodes(0), SyntaxNodeExpression).TestValue(New CALObject.Value(mValueType))
        End Sub

    End Class
End Namespace
