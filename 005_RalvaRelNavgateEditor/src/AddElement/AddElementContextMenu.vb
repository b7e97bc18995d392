' Builds a WPF context menu with one item per add-element entry, each showing the entry's header
' and bound to a command that pairs the entry with the given editor.
Imports RalvaRel.Navgate.Parsing.AddElement
Imports System.Windows.Controls

Namespace AddElement

    Public NotInheritable Class AddElementContextMenu
        Inherits ContextMenu

        Public Sub New(calEditor2 As CALEditor, addElementItems As IEnumerable(Of AddElementBase))
            ' Items keep the order of addElementItems, and an empty sequence yields a menu with no
            ' items.
            For Each addElementItem As AddElementBase In addElementItems
                Items.Add(New AddElementMenuItem(calEditor2, addElementItem))
            Next
        End Sub

    End Class

    Public NotInheritable Class AddElementMenuItem
        Inherits MenuItem

        Public Sub New(calEditor2 As CALEditor, addElementItem As AddElementBase)
            MyBase.New
            Header = addElementItem.Header
            Command = New Commands.CommandAddElement(calEditor2, addElementItem)
        End Sub

    End Class

End Namespace
