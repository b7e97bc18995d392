Imports System.Collections.ObjectModel

Namespace ObjectTree
    Partial Public MustInherit Class ObjectNodeBase

        ''' <summary>
        ''' Parses the children in order. Nodes that check their own content override this and call
        ''' it for their children.
        ''' </summary>
        Friend Overridable Sub Parse(parser As Parsing.Parser) Implements IObjectNode.Parse
            For Each child As IObjectNode In Children
                child.Parse(parser)
            Next
        End Sub

        ''' <summary>
        ''' Adds to nodes the innermost descendants with a property container whose range overlaps
        ''' startOffset to endOffset: a node only when none of its overlapping descendants was added,
        ''' as the caret takes the container of the innermost node.
        ''' </summary>
        Friend Sub CollectNodesInRange(startOffset As Integer, endOffset As Integer, nodes As Collection(Of ObjectNodeBase))
            For Each child As ObjectNodeBase In Children
                If child.StartOffset <= endOffset AndAlso child.EndOffset >= startOffset Then
                    Dim count As Integer = nodes.Count
                    child.CollectNodesInRange(startOffset, endOffset, nodes)
                    If nodes.Count = count AndAlso child.PropertyContainer IsNot Nothing Then nodes.Add(child)
                End If
            Next
        End Sub

    End Class
End Namespace
