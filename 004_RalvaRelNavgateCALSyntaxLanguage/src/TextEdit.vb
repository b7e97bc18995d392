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
