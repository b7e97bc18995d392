Imports Microsoft.VisualBasic.FileIO

Imports System.Windows.Input

Imports ActiproSoftware.Text.Tagging
Imports ActiproSoftware.Text.Tagging.Implementation
Imports ActiproSoftware.Windows.Controls.SyntaxEditor

Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Moves the caret to the previous bookmark above the selection's end line. It wraps to the
    ''' last bookmark from the top.
    ''' </summary>
    Friend NotInheritable Class CommandPrevious : Implements ICommand

        Private Property CALEditorControl As CALEditor

        Public Sub New(ByVal calEditor2 As CALEditor)
            CALEditorControl = calEditor2
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            ' When ErrorHandling is set, an exception only beeps. When it is clear, the exception
            ' propagates.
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
            ' Uses the same FindNext call as CommandNext. Only SearchUp in Options reverses the
            ' direction.
            Dim aTagVersonRange As TagVersionRange(Of BookmarkIndicatorTag) = _
                    CALEditorControl.CALSyntaxEditor.Document.IndicatorManager.Bookmarks.FindNext( _
                        CALEditorControl.CALSyntaxEditor.ActiveView.Selection.EndSnapshotOffset.Line, Options())

            ' Nothing is returned when there are no bookmarks, and the caret is left unchanged.
            If aTagVersonRange IsNot Nothing Then
                ' Translating to the current snapshot corrects the stored offset for text edited
                ' since the bookmark was placed.
                CALEditorControl.CALSyntaxEditor.Caret.Offset = _
                        aTagVersonRange.VersionRange.Translate(CALEditorControl.CALSyntaxEditor.ActiveView.CurrentSnapshot).StartOffset
            End If
        End Sub

        Private Shared Function Options() As TagSearchOptions(Of BookmarkIndicatorTag)
            Dim aTagSearchOptions As New TagSearchOptions(Of BookmarkIndicatorTag)
            ' SearchUp True walks toward the start, and CanWrap continues from the end past the
            ' first bookmark.
            aTagSearchOptions.CanWrap = True
            aTagSearchOptions.SearchUp = True
            Return aTagSearchOptions
        End Function


    End Class


End Namespace
