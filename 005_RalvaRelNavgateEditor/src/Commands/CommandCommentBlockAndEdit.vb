Imports System.Windows.Input
Imports System.Text
Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Keeps the selected lines as a commented copy under the modification start tag and puts the
    ''' end tag after the lines themselves, which stay to be edited (Ctrl+E).
    ''' </summary>
    Friend NotInheritable Class CommandCommentBlockAndEdit : Implements ICommand

        ''' <summary>
        ''' The editor whose selection is copied and wrapped in modification tags.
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
            ' Computed once, because it bounds the copy loop and also places the end tag.
            Dim lastIndex As Integer = Tabber.LastLineIndex(range)
            ' For selected lines "a" and "b" the text becomes the start tag, "//a" and "//b", each
            ' followed by a line break, then the untouched "a" and "b", then the end tag.
            Dim commentedBlock As New StringBuilder()
            commentedBlock.AppendLine(Settings.ModificationStartTag)
            For index As Integer = range.StartLine.Index To lastIndex
                commentedBlock.AppendLine("//" & range.Snapshot.Lines(index).Text)
            Next
            Dim change As ITextChange = Tabber.NewLinesChange(range.Snapshot)
            ' Inserting at the start of the first selected line puts the tag and the commented
            ' copy above the original lines, which stay as they were for editing.
            change.InsertText(range.StartLine.StartOffset, commentedBlock.ToString())
            ' The vbCrLf before the end tag keeps it off the last selected line, and that line's
            ' own break now follows the tag.
            change.InsertText(range.Snapshot.Lines(lastIndex).EndOffset, vbCrLf & Settings.ModificationEndTag)
            ' Both insertions use offsets from the same snapshot and are applied together as one
            ' edit.
            change.Apply()
        End Sub

    End Class

End Namespace
