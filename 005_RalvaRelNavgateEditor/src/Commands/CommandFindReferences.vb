Imports System.Windows.Input
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Lists the places in the open documents that use the symbol at the caret (Alt+F2).
    ''' </summary>
    Friend NotInheritable Class CommandFindReferences : Implements ICommand

        ''' <summary>
        ''' The editor whose current snapshot and caret position give the symbol, and which raises
        ''' the event with the result.
        ''' </summary>
        Private ReadOnly _calEditor As CALEditor

        Public Sub New(ByVal calEditor2 As CALEditor)
            _calEditor = calEditor2
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        ''' <summary>
        ''' With Parsing.Settings.ErrorHandling set, a failure only beeps; otherwise the exception
        ''' leaves Execute.
        ''' </summary>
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
            ' The identity is looked up from the current snapshot at the caret offset; Nothing
            ' means nothing usable was found there.
            Dim identity As Identification.Identity = ShowFindReferences.GetWhereUsedIdentification(_calEditor.CALEditorDocument.CurrentSnapshot, _calEditor.CALSyntaxEditor.Caret.Offset)
            If identity IsNot Nothing Then
                ' The editor only raises an event, and showing the list of references is left to
                ' its handlers.
                _calEditor.RaiseEventOpenFindReferences(identity)
            End If
        End Sub

    End Class

End Namespace
