Namespace Compiler.SyntaxNodes

    ''' <summary>
    ''' The main node of a procedure body, or of a single line replayed for code assistance.
    ''' </summary>
    Public NotInheritable Class SyntaxNodeMainProcedure
        Inherits SyntaxNodeBase

        'Public Properties ------------------------------------------
        Public Overrides Property Type As NodeType

        'Construtors ------------------------------------------------
        ''' <summary>
        ''' A main node for a replayed line; the caller makes it current.
        ''' </summary>
        Public Sub New(compileUnit2 As CompileUnit)
            MyBase.New(compileUnit2, Nothing)
            Type = NodeType.MainProcedure
        End Sub

        ''' <summary>
        ''' The main node of a procedure, anchored at the start offset; it becomes the current node.
        ''' </summary>
        Public Sub New(compileUnit2 As CompileUnit, startOffset2 As Integer)
            Me.New(compileUnit2)
            StartOffset = startOffset2
            CompileUnit.CurrentNode = Me
        End Sub

        'Overrides --------------------------------------------------
        ''' <summary>
        ''' The first token opens the body.
        ''' </summary>
        Friend Overrides Sub Prepare(ByVal token As Tokens.IToken)
            If ChildNodes.Count = 0 Then CreateNewNode(NodeType.Procedure, token)
        End Sub

    End Class
End Namespace
