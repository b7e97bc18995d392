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
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            Throw New NotImplementedException("[P3]")
        End Sub

        Friend Overrides Sub Close(ByVal token As Tokens.IToken)
            Throw New NotImplementedException("[P3]")
        End Sub

    End Class
End Namespace
