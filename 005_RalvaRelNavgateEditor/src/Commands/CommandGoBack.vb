Imports System.Windows.Input
Imports RalvaRel.Navgate.Editor.Classes
Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Goes back to the previous position of the jump history, in whichever document it lies
    ''' (Ctrl+,).
    ''' </summary>
    Friend NotInheritable Class CommandGoBack : Implements ICommand

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return NavigationHistory.CanGoBack()
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        ''' <summary>
        ''' NavigationHistory calls this whenever its entries or its position change.
        ''' </summary>
        Public Sub Refresh()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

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
            ' The entry's document is activated and its position translated to the current text.
            If NavigationHistory.CanGoBack() Then
                GlobalVariables.CALDockSite.GoToNavigationEntry(NavigationHistory.PreviousEntry())
            End If
        End Sub

    End Class

End Namespace
