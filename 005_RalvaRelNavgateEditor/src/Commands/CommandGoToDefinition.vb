Imports System.Windows.Input
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Moves to the definition of the symbol at the caret, in this document or in the object that
    ''' holds it (F12).
    ''' </summary>
    Friend NotInheritable Class CommandGoToDefinition : Implements ICommand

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
            Dim objectPosition As Navigate.ObjectPosition = GoToDefinition.GetDefinition(_calEditor.CALEditorDocument.CurrentSnapshot, _calEditor.CALSyntaxEditor.Caret.Offset)
            ' Without a definition the caret stays where it is.
            If objectPosition IsNot Nothing Then
                _calEditor.RaiseEventGoToObjectPosition(objectPosition, True)
            End If
        End Sub

    End Class

End Namespace
