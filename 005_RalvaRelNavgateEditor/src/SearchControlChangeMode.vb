' Wraps one search mode in a WPF command. Executing it switches the given search panel to that
' mode and then asks the panel to resize its search tool window. CanExecute always returns true,
' so bound controls stay enabled.
Imports System.Windows.Input
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives

Friend Class SearchControlChangeMode
  Implements ICommand

  Private Property SearchControl As SearchPanel
  Private Property SearchMode As EditorSearchMode

  Public Sub New(searchControl2 As SearchPanel, ByVal searchMode2 As EditorSearchMode)
    SearchControl = searchControl2
    SearchMode = searchMode2
  End Sub

  Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
    Return True
  End Function

  ''' <summary>
  ''' Not raised in this class, since CanExecute never changes.
  ''' </summary>
  Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

  Public Sub Execute(parameter As Object) Implements ICommand.Execute

    SearchControl.SearchMode = SearchMode

    SearchControl.TriggerResizeSearchToolWindow()

  End Sub

End Class
