' Toggles Settings.ErrorHandling, the flag every command here reads in Execute to choose between
' beeping on exceptions and letting them propagate. It then tells the user the new state in a
' message box.
Imports Microsoft.VisualBasic.FileIO

Imports System.Windows.Input

Imports RalvaRel.Navgate.Parsing

Namespace Commands
    Friend NotInheritable Class CommandSetErrorHandling : Implements ICommand

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        ''' <summary>
        ''' The flag is read before UnsafeExecute flips it, so the toggle itself runs under the old
        ''' mode.
        ''' </summary>
        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            If Parsing.Settings.ErrorHandling Then
                SafeExecute()
            Else
                UnsafeExecute()
            End If
        End Sub

        Private Shared Sub SafeExecute()
            Try
                UnsafeExecute()
            Catch ex As Exception
                Beep()
                Return
            End Try
        End Sub

        Private Shared Sub UnsafeExecute()
            ' The new state applies to every command's next execution, since each reads the flag
            ' on each call.
            Settings.ErrorHandling = Not Settings.ErrorHandling
            If Settings.ErrorHandling Then
                MsgBox("Error handling enabled.", MsgBoxStyle.OkOnly, "Navgate")
            Else
                MsgBox("Error handling disabled.", MsgBoxStyle.OkOnly, "Navgate")
            End If
        End Sub

    End Class


End Namespace
