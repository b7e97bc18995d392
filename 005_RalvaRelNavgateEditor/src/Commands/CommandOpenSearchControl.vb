' Asks the host to open its search control in the mode given to this instance. Before that, it
' copies any selected text into the shared GlobalVariables.EditorSearchOptions.FindText. Opening
' is done by whoever handles the event CALEditor raises.
Imports Microsoft.VisualBasic.FileIO

Imports System.Windows.Input

Imports ActiproSoftware.Windows.Controls.SyntaxEditor
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives

Imports RalvaRel.Navgate.Editor.Classes
Imports RalvaRel.Navgate.Parsing

Namespace Commands
    Friend NotInheritable Class CommandOpenSearchControl : Implements ICommand

        Private ReadOnly _calEditor As CALEditor
        ''' <summary>
        ''' The mode is fixed when the command is built, so each search mode needs its own instance.
        ''' </summary>
        Private ReadOnly _searchMode As EditorSearchMode

        Public Sub New(ByVal calEditor2 As CALEditor, _
                       ByVal searchMode2 As EditorSearchMode)

            _calEditor = calEditor2
            _searchMode = searchMode2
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
            ' With nothing selected, FindText keeps its previous value, so the control reopens
            ' with the last search term.
            If _calEditor.CALSyntaxEditor.ActiveView.SelectedText <> "" Then
                GlobalVariables.EditorSearchOptions.FindText = _calEditor.CALSyntaxEditor.ActiveView.SelectedText
            End If
            ' The editor itself is passed as the sender along with the mode.
            _calEditor.RaiseEventOpenSearchControl(_calEditor, _searchMode)

        End Sub
    End Class


End Namespace
