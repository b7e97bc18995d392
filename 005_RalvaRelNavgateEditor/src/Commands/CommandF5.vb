Imports System.Windows.Input
Imports RalvaRel.Navgate.Editor.Events
Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Hands F5 on to the client that hosts the editor, as a bubbled key stroke.
    ''' </summary>
    Friend NotInheritable Class CommandF5 : Implements ICommand

        ''' <summary>
        ''' The editor that is passed on as the origin of the bubbled key stroke.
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
        ''' propagates out of Execute.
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
            Dim args As New BubbleKeyStrokeEventArgs()
            ' The key travels as its enum name, the string "F5", so a receiver compares text
            ' rather than a Key value.
            args.Key = Key.F5.ToString()
            ' The command does nothing with F5 itself; what happens next is up to the handlers of
            ' DockEvents.
            DockEvents.TriggerBubbleKeyStroke(_calEditor, args)
        End Sub

    End Class

End Namespace
