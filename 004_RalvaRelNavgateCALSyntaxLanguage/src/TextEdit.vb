Friend NotInheritable Class TextEdit
    Private fromPos As Integer
    Private newText As String
    Private oldLength As Integer

    Private toPos As Integer
    Private newLength As Integer
    Private oldText As String

    Public Sub New(ByVal fromPos2 As Integer, ByVal newText2 As String)
        fromPos = fromPos2
        newText = newText2
    End Sub
    Public Sub New(ByVal fromPos2 As Integer, ByVal oldLength2 As Integer)
        fromPos = fromPos2
        oldLength = oldLength2
    End Sub

    Public Sub New(ByVal fromPos2 As Integer, ByVal oldLength2 As Integer, ByVal newText2 As String)
        fromPos = fromPos2
        oldLength = oldLength2
        newText = newText2
    End Sub

    ''' <summary>The document offset the edit starts at; the queued edits are sorted by it.</summary>
    Public ReadOnly Property StartOffset As Integer
        Get
            Return fromPos
        End Get
    End Property

    ''' <summary>
    ''' Adds the edit to the change: an insertion, a deletion or a replacement, matching the
    ''' constructor it was made with. fromPos is already an offset in the current snapshot.
    ''' </summary>
    Public Sub AddToTextChange(ByVal containerSnapshot As ActiproSoftware.Text.ITextSnapshot, ByVal currentSnapshot As ActiproSoftware.Text.ITextSnapshot, ByVal change As ActiproSoftware.Text.ITextChange)
        If oldLength = 0 Then
            change.InsertText(fromPos, newText)
        ElseIf newText Is Nothing Then
            change.DeleteText(fromPos, oldLength)
        Else
            change.ReplaceText(fromPos, oldLength, newText)
        End If
    End Sub

    Public Overrides Function ToString() As String
        If oldLength = 0 Then
            Return String.Format("", fromPos, newText)
        End If
        If newText Is Nothing Then
            Return String.Format("", fromPos, oldLength)
        End If
        Return String.Format("", fromPos, oldLength, newText)
    End Function
End Class
