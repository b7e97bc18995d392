' Base for the object-manager tool-window entries. Each entry is pinned to a document snapshot and
' to an offset computed from a one-based line and character, so NewTextPosition can find the same
' spot after later edits. SetNewEditorDocument recomputes all of this against another document's
' current snapshot.
Namespace Classes
    Public Class ObjectManagerToolWindowEntryBase
        Implements IObjectManagerToolWindowEntry

#Region "Properties"

        Public Property DocumentId As Integer Implements IObjectManagerToolWindowEntry.DocumentId

        Public Property ObjectType As Integer Implements IObjectManagerToolWindowEntry.ObjectType

        Public Property ObjectNo As Integer Implements IObjectManagerToolWindowEntry.ObjectNo

        Public Property ObjectName As String

        Public Property DisplayLine As Integer Implements IObjectManagerToolWindowEntry.DisplayLine
        Public Property DisplayCharacter As Integer Implements IObjectManagerToolWindowEntry.DisplayCharacter

        Private Property Offset As Integer
 
        Public Property Comment As String Implements IObjectManagerToolWindowEntry.Comment

        Private Property Snapshot As ActiproSoftware.Text.ITextSnapshot

        Public Property CALDockSite As CALDockSite

#End Region

#Region "constructor"

        Protected Sub New(calDockSite2 As CALDockSite, calEditorDocument As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALEditorDocument, displayLine2 As Integer, displayCharacter2 As Integer)
            Me.CALDockSite = calDockSite2
            SetOffset(calEditorDocument, displayLine2, displayCharacter2)
        End Sub

#End Region

        ''' <summary>
        ''' Lines below 1 are raised to 1, and a line past the snapshot's line count makes Lines()
        ''' throw. Without a document nothing is read from a snapshot and Comment becomes empty; on
        ''' a new entry Snapshot then stays Nothing and Offset stays 0.
        ''' </summary>
        Private Sub SetOffset(calEditorDocument As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALEditorDocument, displayLine2 As Integer, displayCharacter2 As Integer)
            Dim lineText As String = ""

            If displayLine2 < 1 Then
                Me.DisplayLine = 1
            Else
                Me.DisplayLine = displayLine2
            End If

            If Not calEditorDocument Is Nothing Then
                lineText = calEditorDocument.CurrentSnapshot.Lines(Me.DisplayLine - 1).Text
                Me.Snapshot = calEditorDocument.CurrentSnapshot
                Me.DocumentId = calEditorDocument.GetHashCode
                Me.ObjectType = calEditorDocument.ObjectType
                Me.ObjectNo = calEditorDocument.ObjectNo
            End If
            ' A character of 1 or less means the first non-blank column: for four spaces followed
            ' by "x := 1;", the length 11 minus the trimmed length 7, plus 1, gives 5.
            If displayCharacter2 <= 1 Then
                Me.DisplayCharacter = Len(lineText) - Len(LTrim(lineText)) + 1
            Else
                Me.DisplayCharacter = displayCharacter2
            End If
            If Not Me.Snapshot Is Nothing Then
                ' TextPosition is zero-based, hence the 1 subtracted from each one-based display
                ' value.
                Me.Offset = Me.Snapshot.PositionToOffset(New ActiproSoftware.Text.TextPosition(Me.DisplayLine - 1, Me.DisplayCharacter - 1))
            End If
            Me.Comment = Trim(lineText)
        End Sub

        Public ReadOnly Property ObjectTypeName As String
            Get
                Return RalvaRel.Navgate.Parsing.CALObject.ObjectType.GetById(Me.ObjectType).Name
            End Get
        End Property

        Public Function NewTextPosition(currentSnapshot As ActiproSoftware.Text.ITextSnapshot) As ActiproSoftware.Text.TextPosition Implements IObjectManagerToolWindowEntry.NewTextPosition
            Dim versionedOffset As Integer
            'Translate the offset of the location in the stored snapshot to its offset in 
            '  the current snapshot
            Dim textSnapshotOffset As New ActiproSoftware.Text.TextSnapshotOffset(Me.Snapshot, Me.Offset)
            versionedOffset = textSnapshotOffset.TranslateTo(currentSnapshot, ActiproSoftware.Text.TextOffsetTrackingMode.Normal).Offset
            Return currentSnapshot.OffsetToPosition(versionedOffset)
        End Function

        ''' <summary>
        ''' Reuses the stored DisplayLine and DisplayCharacter, so the spot is taken by line and
        ''' column in the new document. Comment is replaced with that line's text, and when a
        ''' document is given, ObjectType and ObjectNo are also replaced, overriding what a derived
        ''' constructor set.
        ''' </summary>
        Public Sub SetNewEditorDocument(calEditorDocument As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALEditorDocument) Implements IObjectManagerToolWindowEntry.SetNewEditorDocument
            SetOffset(calEditorDocument, Me.DisplayLine, Me.DisplayCharacter)
        End Sub

    End Class
End Namespace
