' Restores the default window layout, then makes the property panel and the bottom panel visible
' and docked in the dock site given at construction. SetDefaultWindowsSettings runs first, and the
' panel changes follow it. Each panel is handled from the outer container down to the control
' inside, so every level of the chain ends up visible and docked.
Imports Microsoft.VisualBasic.FileIO

Imports System.Windows
Imports System.Windows.Input

Imports ActiproSoftware.Windows.Controls.SyntaxEditor
Imports ActiproSoftware.Windows.Themes

Imports RalvaRel.Navgate.Parsing

Namespace Commands
    Friend NotInheritable Class CommandResetWindows : Implements ICommand

        ''' <summary>
        ''' The dock site whose containers, tool windows and controls are reset. It is set once in
        ''' the constructor.
        ''' </summary>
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
            ' Defaults are applied before the panels are shown, so the visibility and docking
            ' below are the last word for these panels.
            Classes.WindowsSettings.SetDefaultWindowsSettings()

            'Show Property Container
            CALDockSite.PropertyContainer.Visibility = Visibility.Visible
            ' Visibility is set on every level, because a visible control inside a collapsed
            ' container would still not show.
            CALDockSite.PropertyContainer.Dock()
            CALDockSite.PropertyToolWindow.Visibility = Visibility.Visible
            CALDockSite.PropertyToolWindow.Dock()
            CALDockSite.PropertyGridControl.Visibility = Visibility.Visible

            'Show Bottom Container
            CALDockSite.BottomContainer.Visibility = Visibility.Visible
            ' The bottom panel holds the error list and gets the same treatment from the container
            ' down to the control.
            CALDockSite.BottomContainer.Dock()
            CALDockSite.BottomToolWindow.Visibility = Visibility.Visible
            CALDockSite.BottomToolWindow.Dock()
            CALDockSite.ErrorListControl.Visibility = Visibility.Visible

        End Sub

    End Class


End Namespace
