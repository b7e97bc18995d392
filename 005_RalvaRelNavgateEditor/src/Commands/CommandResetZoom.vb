' Sets the zoom level of the given dock site back to 1. Execute switches between beeping on
' failure and letting exceptions propagate, according to Settings.ErrorHandling.
Imports Microsoft.VisualBasic.FileIO

Imports System.Windows.Input

Imports ActiproSoftware.Windows.Controls.SyntaxEditor
Imports ActiproSoftware.Windows.Themes

Imports RalvaRel.Navgate.Parsing

Namespace Commands
    Friend NotInheritable Class CommandResetZoom : Implements ICommand

        Private Property CALDockSite As CALDockSite

        Public Sub New(ByVal calDockSite2 As CALDockSite)
            CALDockSite = calDockSite2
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
            ' The value 1 is the level this command restores, whatever the zoom is before the
            ' call.
            CALDockSite.SetZoomLevel(1)
        End Sub
    End Class


End Namespace
