' Records one place for the navigation history: the document id, the snapshot the place was taken
' in, and the line, character and offset within that snapshot. The offset lets NewTextPosition
' follow the place through later edits, while SameAs compares only the recorded line and
' character.
Namespace Classes
    Public NotInheritable Class NavigationEntry
        Public Property DocumentId As Integer

        Public Property Snapshot As ActiproSoftware.Text.ITextSnapshot

        Private Property Offset As Integer
   
        Private Property Line As Integer

        Private Property Character As Integer

        Public WriteOnly Property TextPosition As ActiproSoftware.Text.TextPosition
            Set(value As ActiproSoftware.Text.TextPosition)
                ' Snapshot must be assigned before this setter runs, because the offset is
                ' computed from it; NavigationHistory.AddEntry keeps that order.
                Me.Offset = Me.Snapshot.PositionToOffset(value)
                Me.Line = value.Line
                Me.Character = value.Character
            End Set
        End Property

        Public Function SameAs(documentId2 As Integer, textPosition2 As ActiproSoftware.Text.TextPosition) As Boolean
            If Not Me.DocumentId = documentId2 Then
                Return False
            End If
            If Not textPosition2.Line = Me.Line Then
                Return False
            End If
            If Not textPosition2.Character = Me.Character Then
                Return False
            End If
            Return True
        End Function

        Public Function NewTextPosition(currentSnapshot As ActiproSoftware.Text.ITextSnapshot) As ActiproSoftware.Text.TextPosition
            Dim versionedOffset As Integer
            'Translate the offset of the location in the stored snapshot to its offset in 
            '  the current snapshot
            Dim textSnapshotOffset As New ActiproSoftware.Text.TextSnapshotOffset(Me.Snapshot, Me.Offset)
            ' Normal tracking moves the offset along with text inserted or deleted before it, so a
            ' place captured at offset 120 lands at 130 after ten characters are typed earlier in
            ' the document.
            versionedOffset = textSnapshotOffset.TranslateTo(currentSnapshot, ActiproSoftware.Text.TextOffsetTrackingMode.Normal).Offset
            Return currentSnapshot.OffsetToPosition(versionedOffset)
        End Function

#Region "Overrides"

        Public Overrides Function ToString() As String
            Return String.Format("{0}, Line: {1}, Character: {2}", Me.DocumentId, Me.Line, Me.Character)
        End Function

#End Region

    End Class
End Namespace
