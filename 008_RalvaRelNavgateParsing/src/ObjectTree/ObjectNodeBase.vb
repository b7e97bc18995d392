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
        ''' Adds every descendant whose range overlaps startOffset to endOffset to nodes, parents
        ''' before their children.
        ''' </summary>
        Friend Sub akz(startOffset As Integer, endOffset As Integer, nodes As Collection(Of ObjectNodeBase))
            For Each child As ObjectNodeBase In Children
                If child.StartOffset <= endOffset AndAlso child.EndOffset >= startOffset Then
                    nodes.Add(child)
                    child.akz(startOffset, endOffset, nodes)
                End If
            Next
        End Sub

    End Class
End Namespace
