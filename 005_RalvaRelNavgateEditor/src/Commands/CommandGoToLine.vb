' Asks the user for a line number and moves the caret to the first non-space character of that
' line. The dialog opens showing the document's line count and the line the view is on. The editor
' position is saved before the jump. Execute reads Settings.ErrorHandling to choose between
' running the work under a catch-all that beeps and running it directly. UnsafeExecute also
' catches its own exceptions, so a failed jump beeps in either mode.
Imports Microsoft.VisualBasic.FileIO

Imports System.Windows.Input

Imports ActiproSoftware.Windows.Controls.SyntaxEditor

Imports RalvaRel.Navgate.Parsing

Namespace Commands
    Friend NotInheritable Class CommandGoToLine : Implements ICommand

        Private ReadOnly _calEditor As CALEditor

        Public Sub New(ByVal calEditor2 As CALEditor)
            _calEditor = calEditor2
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        ''' <summary>
        ''' The flag is read on every call, so a change to Settings.ErrorHandling applies from the
        ''' next execution on.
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
            Dim aLine As String
            Dim aLineNo As Integer
            Dim ex As Exception
            Dim aGoToLine As New GoToLine
            Try

                ' DisplayLine is one-based, so LineNo starts at the line shown in the editor
                ' rather than at zero.
                aGoToLine.NoOfLines = _
                        _calEditor.CALSyntaxEditor.Document.CurrentSnapshot.Lines.Count
                aGoToLine.LineNo = _
                        _calEditor.CALSyntaxEditor.ActiveView.CurrentViewLine.StartPosition.DisplayLine

                If aGoToLine.ShowDialog Then

                    ' The dialog works in one-based numbers and snapshot lines are zero-based. For
                    ' example, entering 10 reads Lines(9). Any exception from here on ends in the
                    ' Catch below, which only beeps.
                    aLineNo = aGoToLine.LineNo - 1
                    _calEditor.SavePosition()
                    aLine = _calEditor.CALSyntaxEditor.Document.CurrentSnapshot.Lines(aLineNo).Text

                    ' The column is the count of leading spaces. For "    x := 1;", Len gives 11
                    ' and Len(LTrim) gives 7, so the caret lands at column 4. LTrim strips spaces
                    ' only, so leading tabs still count as text.
                    _calEditor.GotoPosition(aLineNo, _
                        Len(aLine) - Len(LTrim(aLine)), True)
                End If

            Catch ex
                ' The exception is dropped and the user hears a beep. The position already saved
                ' is kept.
                Beep()
                Return
            End Try
        End Sub

    End Class


End Namespace
