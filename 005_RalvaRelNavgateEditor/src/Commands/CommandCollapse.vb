Imports System.Windows.Input
Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Collapses every outlining node of the document (Ctrl+-).
    ''' </summary>
    Friend NotInheritable Class CommandCollapse : Implements ICommand

        ''' <summary>
        ''' The editor whose document is collapsed, fixed by the constructor for the life of the
        ''' command.
        ''' </summary>
        Private ReadOnly _calEditor As CALEditor

        Public Sub New(ByVal calEditor2 As CALEditor)
            _calEditor = calEditor2
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        ''' <summary>
        ''' Never raised here, because CanExecute always returns True.
        ''' </summary>
        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        ''' <summary>
        ''' Settings.ErrorHandling chooses the path: when it is set, any failure only beeps;
        ''' otherwise the exception reaches the caller.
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
            ' The document is read from the syntax editor at Execute time, so the collapse acts on
            ' whichever document the editor holds then.
            _calEditor.CALSyntaxEditor.Document.OutliningManager.CollapseToDefinitions()
        End Sub

    End Class

End Namespace
