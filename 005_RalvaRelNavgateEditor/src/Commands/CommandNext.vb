' Moves the caret forward to the next bookmark in the document, wrapping to the first one past the
' end. UnsafeExecute searches the document's bookmark indicators from the line holding the
' selection's end, using options built by Options. It then places the caret at the bookmark's
' start, translated to the view's current snapshot. When no bookmark exists, nothing moves. The
' error-handling switch in Execute matches the other commands.
Imports Microsoft.VisualBasic.FileIO

Imports System.Windows.Input

Imports ActiproSoftware.Text.Tagging
Imports ActiproSoftware.Text.Tagging.Implementation
Imports ActiproSoftware.Windows.Controls.SyntaxEditor

Imports RalvaRel.Navgate.Parsing

Namespace Commands

    Friend NotInheritable Class CommandNext : Implements ICommand

        ''' <summary>
        ''' The editor whose document and caret the command acts on. It is set once in the
        ''' constructor.
        ''' </summary>
        Private Property CALEditorControl As CALEditor

        Public Sub New(ByVal calEditor2 As CALEditor)
            CALEditorControl = calEditor2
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
            ' The search starts from the line of the selection's end, not its start. With a
            ' multi-line selection, the search therefore begins at its last line.
            Dim aTagVersonRange As TagVersionRange(Of BookmarkIndicatorTag) = _
                    CALEditorControl.CALSyntaxEditor.Document.IndicatorManager.Bookmarks.FindNext( _
                        CALEditorControl.CALSyntaxEditor.ActiveView.Selection.EndSnapshotOffset.Line, Options())

            ' Nothing means no bookmark was found, and the caret stays where it is.
            If aTagVersonRange IsNot Nothing Then
                ' Translating the stored version range to the current snapshot keeps the offset
                ' correct if the text has been edited since the bookmark was set.
                CALEditorControl.CALSyntaxEditor.Caret.Offset = _
                        aTagVersonRange.VersionRange.Translate(CALEditorControl.CALSyntaxEditor.ActiveView.CurrentSnapshot).StartOffset
            End If
        End Sub

        ''' <summary>
        ''' Fresh options are built on each call. SearchUp False searches toward the end of the
        ''' document, and CanWrap lets the search continue from the top after the last bookmark.
        ''' </summary>
        Private Shared Function Options() As TagSearchOptions(Of BookmarkIndicatorTag)
            Dim aTagSearchOptions As New TagSearchOptions(Of BookmarkIndicatorTag)
            aTagSearchOptions.CanWrap = True
            aTagSearchOptions.SearchUp = False
            Return aTagSearchOptions
        End Function


    End Class

End Namespace
