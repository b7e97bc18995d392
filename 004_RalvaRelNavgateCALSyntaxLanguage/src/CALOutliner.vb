Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining.Implementation
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports ActiproSoftware.Text

''' <summary>
''' Outliner
''' </summary>
Friend NotInheritable Class Outliner
    Implements IOutliner

End Class

Friend NotInheritable Class ObjectOutliningDefinition
    Inherits OutliningNodeDefinition

    Public Sub New(ByVal key As String)
        MyBase.New(key)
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
            If Not IsNothing(value.Node) Then
                For Each node In value.Node.Children
                    Me.AddObjectNode(node)

                    If value.Node.Children.Count <= 2 Then
                        For Each childNode In value.Node.Children
                            Me.AddChildNode(childNode)
                        Next
                    End If
                Next
            End If
        End Set
    End Property

#End Region

End Class

#End Region
