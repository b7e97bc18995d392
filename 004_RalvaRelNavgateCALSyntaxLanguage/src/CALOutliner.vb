' Builds outlining regions from the parser's object tree, and rebuilds them whenever new parse
' data arrives. The outliner looks up the parser for the snapshot. The range source adds one node
' for each top-level object. It adds that object's direct children only when the tree has at most
' two top-level objects. Nodes lacking either offset are skipped. Both kinds of node use one
' definition class marked as implementation.
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining.Implementation
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports ActiproSoftware.Text

''' <summary>
''' Outliner
''' </summary>
Friend NotInheritable Class Outliner
    Implements IOutliner

    ''' <summary>The outline follows the object tree, so it is rebuilt when new parse data arrives.</summary>
    Public ReadOnly Property UpdateTrigger As AutomaticOutliningUpdateTrigger Implements IOutliner.UpdateTrigger
        Get
            Return AutomaticOutliningUpdateTrigger.ParseDataChanged
        End Get
    End Property

    Public Function GetOutliningSource(ByVal snapshot As ITextSnapshot) As IOutliningSource Implements IOutliner.GetOutliningSource
        Dim parser As RalvaRel.Navgate.Parsing.Parsing.Parser = EditorFunctions.GetParser(snapshot)
        Dim source As New ObjectTreeOutliningSource(snapshot)
        ' With no parser for the snapshot, the source is returned with no nodes.
        If parser IsNot Nothing Then
            source.Parser = parser
        End If
        Return source
    End Function

End Class

Friend NotInheritable Class ObjectOutliningDefinition
    Inherits OutliningNodeDefinition

    ''' <summary>Every node is collapsed when collapsing to definitions.</summary>
    Public Sub New(ByVal key As String)
        MyBase.New(key)
        Me.IsImplementation = True
    End Sub

End Class

#Region " Outlining Source "

Partial Friend NotInheritable Class ObjectTreeOutliningSource
    Inherits RangeOutliningSourceBase

    Sub New(snapshot As ITextSnapshot)
        MyBase.New(snapshot)
    End Sub

#Region " Parser "

    Public WriteOnly Property Parser() As RalvaRel.Navgate.Parsing.Parsing.Parser
        Set(value As RalvaRel.Navgate.Parsing.Parsing.Parser)
            ' Only reached with a parser that is not Nothing, because GetOutliningSource checks it
            ' first. Only the tree is tested here.
            If Not IsNothing(value.ObjectTree) Then
                For Each node In value.ObjectTree.Children
                    Me.AddObjectNode(node)

                    ' Children are folded only when there are one or two objects. One object gets
                    ' its parts outlined, while three objects give just three top-level nodes.
                    If value.ObjectTree.Children.Count <= 2 Then
                        For Each childNode In node.Children
                            Me.AddChildNode(childNode)
                        Next
                    End If
                Next
            End If
        End Set
    End Property

#End Region

#Region " Nodes "

    ''' <summary>
    ''' Shared definitions keyed by the name of the adding method, so each kind of node keeps one
    ''' fixed key.
    ''' </summary>
    Private Shared ReadOnly objectDefinition As New ObjectOutliningDefinition(NameOf(AddObjectNode))
    Private Shared ReadOnly childDefinition As New ObjectOutliningDefinition(NameOf(AddChildNode))

    ''' <summary>
    ''' An object of the text becomes one outlining node.
    ''' </summary>
    Private Sub AddObjectNode(ByVal node As IObjectNode)
        AddRangeNode(node, objectDefinition)
    End Sub

    ''' <summary>
    ''' A part of an object (procedure, section, property) becomes a node inside the object's node.
    ''' </summary>
    Private Sub AddChildNode(ByVal node As IObjectNode)
        AddRangeNode(node, childDefinition)
    End Sub

    Private Sub AddRangeNode(ByVal node As IObjectNode, ByVal definition As ObjectOutliningDefinition)
        ' A node lacking either offset is skipped. The offsets are taken as absolute positions in
        ' the snapshot.
        If node.StartOffset.HasValue AndAlso node.EndOffset.HasValue Then
            Me.AddNode(New TextRange(node.StartOffset.Value, node.EndOffset.Value), definition)
        End If
    End Sub

#End Region

End Class

#End Region
