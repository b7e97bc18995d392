Imports ActiproSoftware.Text
Imports ActiproSoftware.Windows.Controls.SyntaxEditor

''' <summary>
''' Completes a paste: the pasted lines after the first are moved, keeping their relative indent,
''' to the smart indent of the procedure at the paste point (see IndentProvider).
''' </summary>
Public NotInheritable Class CALPasteComplete

    Private ReadOnly _e As PasteDragDropEventArgs
    Private ReadOnly _snapshot As ITextSnapshot

    ''' <summary>
    ''' snapshot is the snapshot that the parse data belongs to; the paste offset is mapped into it.
    ''' </summary>
    Public Sub New(ByVal e As PasteDragDropEventArgs, ByVal snapshot As ITextSnapshot)
        _e = e
        _snapshot = snapshot
    End Sub

    Public Sub Execute()
        If _e.View Is Nothing OrElse _snapshot Is Nothing OrElse String.IsNullOrEmpty(_e.Text) Then
            Return
        End If
        Dim lines As String() = Split(_e.Text, vbLf)
        If lines.Length < 2 Then
            Return
        End If

        Dim pasteOffset As Integer = CALFunctions.NewOffset(_e.View.CurrentSnapshot, _snapshot, _e.View.Selection.StartOffset)
        If GetProcedure.ProcedureAt(_snapshot, pasteOffset) Is Nothing Then Return
        Dim indent As Integer = IndentProvider.GetIndentAmount(New TextSnapshotOffset(_snapshot, pasteOffset), 0)

        ' The smallest indent of the following non-empty lines is the block's own indent.
        Dim blockIndent As Integer = Integer.MaxValue
        For index As Integer = 1 To lines.Length - 1
            If Not String.IsNullOrWhiteSpace(lines(index)) Then
                blockIndent = Math.Min(blockIndent, Len(lines(index)) - Len(LTrim(lines(index))))
            End If
        Next
        If blockIndent = Integer.MaxValue Then
            Return
        End If

        For index As Integer = 1 To lines.Length - 1
            If Not String.IsNullOrWhiteSpace(lines(index)) Then
                lines(index) = Space(indent) & lines(index).Substring(blockIndent)
            End If
        Next
        _e.Text = Join(lines, vbLf)
    End Sub

End Class
