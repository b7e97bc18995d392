' Opens the file named by Settings.ManualFileName with its associated application, and is enabled
' only when that setting holds a name. UnsafeExecute catches start failures itself and shows the
' message in a box, so a bad path reports text rather than beeping.
Imports Microsoft.VisualBasic.FileIO

Imports System.Windows.Input

Imports ActiproSoftware.Windows.Controls.SyntaxEditor

Imports RalvaRel.Navgate.Parsing

Namespace Commands
    Friend NotInheritable Class CommandManual : Implements ICommand

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            ' A null or empty name disables the command, so Execute is not reached through WPF
            ' command binding in that case.
            Return Not String.IsNullOrEmpty(Settings.ManualFileName)
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            If Parsing.Settings.ErrorHandling Then
                SafeExecute()
            Else
                UnsafeExecute()
            End If
        End Sub

        ''' <summary>
        ''' Shared because the command keeps no instance state.
        ''' </summary>
        Private Shared Sub SafeExecute()
            Try
                UnsafeExecute()
            Catch ex As Exception
                Beep()
                Return
            End Try
        End Sub

        Private Shared Sub UnsafeExecute()
            Try
                ' Process.Start on a file name hands it to the shell, so a document opens in
                ' whatever program its extension is associated with.
                Process.Start(Settings.ManualFileName)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Navgate")
            End Try
        End Sub
    End Class


End Namespace
