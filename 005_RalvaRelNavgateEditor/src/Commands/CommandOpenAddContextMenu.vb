' Shows a menu of elements that can be added at the caret, built from the parsed object tree of
' the current text. GetAddElementItems gets the parser for the current snapshot, takes the tree
' node returned for the caret offset, and lets that node fill a collection. It then stamps every
' item with the caret offset. UnsafeExecute opens an AddElementContextMenu centred over the editor
' only when that collection has items. Otherwise the command does nothing, and the user gets no
' beep or message.
Imports Microsoft.VisualBasic.FileIO

Imports System.Collections.ObjectModel
Imports System.Windows.Input

Imports ActiproSoftware.Text
Imports ActiproSoftware.Windows.Controls.Bars
Imports ActiproSoftware.Windows.Controls.SyntaxEditor

Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.AddElement
Imports RalvaRel.Navgate.Editor.AddElement
Imports RalvaRel.Navgate.CALSyntaxLanguage

Namespace Commands
    Friend NotInheritable Class CommandOpenAddContextMenu : Implements ICommand

        Private ReadOnly _calEditor As CALEditor

        Public Sub New(ByVal calEditor2 As CALEditor)
            _calEditor = calEditor2
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            If Parsing.Settings.ErrorHandling Then
                SafeExecute()
            Else
                UnsafeExecute()
            End If
        End Sub

        Private Sub SafeExecute()
            Try
                UnsafeExecute()
            Catch ex As Exception
                Beep()
                Return
            End Try
        End Sub

        Private Sub UnsafeExecute()
            ' The list is computed at call time, so it reflects the caret position and the parse
            ' result of the moment.
            Dim aAddElements As Collection(Of AddElementBase) = GetAddElementItems()

            ' Nothing comes back when there is no parser, no object tree or no node. A node that
            ' adds nothing gives an empty collection. Neither case opens a menu.
            If aAddElements IsNot Nothing AndAlso aAddElements.Count > 0 Then

                Dim aSnippetContextMenu As System.Windows.Controls.ContextMenu

                ' The menu receives the editor and the items together. What choosing an item does
                ' is decided by AddElementContextMenu.
                aSnippetContextMenu = New AddElementContextMenu(_calEditor, aAddElements)
                aSnippetContextMenu.PlacementTarget = _calEditor.CALSyntaxEditor
                ' Centre placement with zero offsets puts the menu over the middle of the editor,
                ' not at the mouse.
                aSnippetContextMenu.Placement = System.Windows.Controls.Primitives.PlacementMode.Center
                aSnippetContextMenu.HorizontalOffset = 0
                aSnippetContextMenu.VerticalOffset = 0
                ' Setting IsOpen shows the menu at once, without a right-click.
                aSnippetContextMenu.IsOpen = True

            End If
        End Sub

        ''' <summary>
        ''' Public so other code can ask for the same list. Callers must handle a Nothing result as
        ''' well as an empty one.
        ''' </summary>
        Public Function GetAddElementItems() As Collection(Of AddElementBase)
            Dim aRoot As IObjectNode = Nothing
            Dim aReturn As Collection(Of AddElementBase) = Nothing
            Dim aParser As Parser = _
                EditorFunctions.GetParser(_calEditor.CALSyntaxEditor.Document.CurrentSnapshot)

            If aParser Is Nothing Then
                Return Nothing
            End If

            If Not IsNothing(aParser.ObjectTree) Then

                ' The caret offset selects which tree node supplies the elements, so the list
                ' depends on where the caret sits in the text.
                aRoot = aParser.ObjectTree.FindDescendantNode(_calEditor.CALSyntaxEditor.Caret.Offset)
                If Not IsNothing(aRoot) Then
                    aReturn = New Collection(Of AddElementBase)
                    ' The node fills the collection itself. The collection is created first so an
                    ' empty result is distinguishable from no node.
                    aRoot.AddElements(aReturn)
                End If
            End If

            If aReturn IsNot Nothing Then
                ' Every item carries the offset where the menu was requested. Nothing moves the
                ' caret between these reads, so all items get the same value.
                For Each aItem As AddElementBase In aReturn
                    aItem.Offset = _calEditor.CALSyntaxEditor.Caret.Offset
                Next
            End If
            Return aReturn
        End Function
    End Class
End Namespace
