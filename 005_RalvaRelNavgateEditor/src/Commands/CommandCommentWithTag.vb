Imports System.Windows.Input
Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Comments out the selected lines and marks each with the modification tag at its end
    ''' (Ctrl+D).
    ''' </summary>
    Friend NotInheritable Class CommandCommentWithTag : Implements ICommand

        ''' <summary>
        ''' The editor whose selected lines are commented and tagged.
        ''' </summary>
        Private ReadOnly _calEditor As CALEditor

        Public Sub New(ByVal calEditor2 As CALEditor)
            _calEditor = calEditor2
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            ' Settings.ErrorHandling chooses the path: when it is set, an exception only beeps;
            ' otherwise it reaches the caller.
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
            Dim range As TextSnapshotRange = _calEditor.Selection()
            Dim change As ITextChange = Tabber.NewLinesChange(range.Snapshot)
            For index As Integer = range.StartLine.Index To Tabber.LastLineIndex(range)
                ' Both offsets on a line come from the snapshot before any insertion, so "x := 1;"
                ' becomes "//x := 1;" with the tag right after the semicolon.
                change.InsertText(range.Snapshot.Lines(index).StartOffset, "//")
                ' EndOffset is where the line's text ends, so the tag goes in before that line's
                ' break.
                change.InsertText(range.Snapshot.Lines(index).EndOffset, Settings.ModificationTag)
            Next
            ' Every "//" and tag goes into the document in this single edit.
            change.Apply()
        End Sub

    End Class

End Namespace
