' Opens the SyntaxEditor print dialog for the editor it was built with. As in the other commands,
' Execute beeps on an exception when Settings.ErrorHandling is on, and lets the exception
' propagate when it is off.
Imports Microsoft.VisualBasic.FileIO

Imports System.Windows.Input

Imports ActiproSoftware.Windows.Controls.SyntaxEditor

Imports RalvaRel.Navgate.Parsing

Namespace Commands
    Friend NotInheritable Class CommandPrint : Implements ICommand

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

        ''' <summary>
        ''' The command adds no behaviour of its own beyond the dialog and the error-handling
        ''' switch.
        ''' </summary>
        Private Sub UnsafeExecute()
            _calEditor.CALSyntaxEditor.ShowPrintDialog()
        End Sub
    End Class
End Namespace
