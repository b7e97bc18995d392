' Turns edits made to CAL property containers into text edits on an Actipro document and applies
' them as one change. Each public operation first maps the container's range from the container
' snapshot into the current snapshot and takes the current text of that range. It then regenerates
' the container's CAL text, compares the two, and queues one insert, delete or replace edit for
' the differing span. ApplyTextChanges sorts the queued edits by start offset and commits them in
' one Actipro text change. Batch methods queue edits for several containers before one apply, so
' every edit is measured against the same unchanged current snapshot.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Navigate

Public NotInheritable Class DocumentUpdater
    ''' <summary>
    ''' Pending edits, each positioned by its start offset in the current snapshot's LF text.
    ''' </summary>
    Private ReadOnly _textChanges As New System.Collections.ObjectModel.Collection(Of TextEdit)
    ''' <summary>
    ''' Old and new text of the range being edited, both with LF line breaks so their offsets match.
    ''' </summary>
    Private _currentContainerText As String
    Private _newContainerText As String
    ''' <summary>
    ''' Results of SetDifferenceRange: where the two texts first differ and how many characters are
    ''' removed and inserted there.
    ''' </summary>
    Private _diffStart As Integer
    Private _oldLength As Integer
    Private _newLength As Integer
    ''' <summary>
    ''' The container's range mapped into the current snapshot; the start turns range-relative diff
    ''' offsets into document offsets.
    ''' </summary>
    Private _actualStartOffset As Integer
    Private _actualEndOffset As Integer
    Private ReadOnly _currentSnapshot As ITextSnapshot
    ''' <summary>
    ''' Snapshot that the containers' Range offsets refer to; it can be older than _currentSnapshot.
    ''' </summary>
    Private ReadOnly _containerSnapshot As ITextSnapshot
    Private Property DiffStart As Integer
        Get
            Return _diffStart
        End Get
        Set(value As Integer)
            _diffStart = value
        End Set
    End Property

    Public Sub New(currentSnapshot As ITextSnapshot, containerSnapshot As ITextSnapshot)
        _currentSnapshot = currentSnapshot
        _containerSnapshot = containerSnapshot
    End Sub

    ''' <summary>
    ''' Replaces the whole document with newCode. The texts are compared with LF line breaks, as
    ''' the editor counts offsets.
    ''' </summary>
    Public Sub New(textDocument As ITextDocument, newCode As String)
        ' Both snapshots are the same here, so no offset mapping is needed and the range is the
        ' whole document.
        _currentSnapshot = textDocument.CurrentSnapshot
        _containerSnapshot = textDocument.CurrentSnapshot
        _currentContainerText = _currentSnapshot.GetText(LineTerminator.Newline)
        _actualStartOffset = 0
        _actualEndOffset = _currentSnapshot.Length
        _newContainerText = Replace(newCode, vbCrLf, vbLf)
        ' Identical texts queue nothing, so no empty change is applied.
        If _currentContainerText <> _newContainerText Then
            AddTextChange()
            ApplyTextChanges(True)
        End If
    End Sub

    ''' <summary>
    ''' Returns False, leaving container and text untouched, when the container rejects the value;
    ''' otherwise the edit is applied at once.
    ''' </summary>
    Public Function UpdateProperty(ByVal propertyContainer As IPropertyContainer, ByVal propertyId As Integer, ByVal propertyValue As Object) As Boolean
        SetPropertyOverRange(propertyContainer)
        If propertyContainer.ValidPropertyGridValue(propertyId, propertyValue) Then
            propertyContainer.SetPropertyGridValue(propertyId, propertyValue)
            _newContainerText = propertyContainer.GetCal()
            AddTextChange()
            ApplyTextChanges(True)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Regenerates the container's text without changing its properties and applies any difference.
    ''' </summary>
    Public Sub RefreshProperty(ByVal propertyContainer As IPropertyContainer, updateFromPropertyGrid As Boolean)
        SetPropertyOverRange(propertyContainer)
        _newContainerText = propertyContainer.GetCal()
        AddTextChange()
        ApplyTextChanges(updateFromPropertyGrid)
    End Sub

    ''' <summary>
    ''' Containers whose value is rejected are skipped; the edits of the others go into one apply.
    ''' </summary>
    Public Sub UpdateProperties(propertyContainers As IEnumerable(Of IPropertyContainer), propertyId As Integer, propertyValue As Object)
        For Each propertyContainer As IPropertyContainer In propertyContainers
            SetPropertyOverRange(propertyContainer)
            If propertyContainer.ValidPropertyGridValue(propertyId, propertyValue) Then
                propertyContainer.SetPropertyGridValue(propertyId, propertyValue)
                _newContainerText = propertyContainer.GetCal()
                AddTextChange()
            End If
        Next
        ApplyTextChanges(True)
    End Sub

    ''' <summary>
    ''' Only queues the edit; the caller must call ApplyTextChanges to commit it.
    ''' </summary>
    Public Sub AddPropertyChange(propertyContainer As IPropertyContainer)
        SetPropertyOverRange(propertyContainer)
        _newContainerText = propertyContainer.GetCal()
        AddTextChange()
    End Sub

    Public Sub RemoveProperty(ByVal propertyContainer As IPropertyContainer, propertyId As Integer)
        Dim index As Integer = -1
        SetPropertyOverRange(propertyContainer)
        ' The loop does not stop at a match, so the last property with this id is the one removed.
        For x As Integer = 0 To propertyContainer.Properties.Count - 1
            If propertyContainer.Properties(x).PropertyId = propertyId Then
                index = x
            End If
        Next
        ' Without a matching property the container and the text stay as they are.
        If index <> -1 Then
            propertyContainer.Properties.RemoveAt(index)
            _newContainerText = propertyContainer.GetCal()
            AddTextChange()
            ApplyTextChanges(True)
        End If
    End Sub

    Public Sub RemoveProperties(propertyContainers As IEnumerable(Of IPropertyContainer), propertyId As Integer)
        For Each propertyContainer As IPropertyContainer In propertyContainers
            SetPropertyOverRange(propertyContainer)
            Dim index As Integer = -1
            For x As Integer = 0 To propertyContainer.Properties.Count - 1
                If propertyContainer.Properties(x).PropertyId = propertyId Then
                    index = x
                End If
            Next
            If index <> -1 Then
                propertyContainer.Properties.RemoveAt(index)
                _newContainerText = propertyContainer.GetCal()
                AddTextChange()
            End If
        Next
        ApplyTextChanges(True)
    End Sub

    Private Sub SetPropertyOverRange(ByVal propertyContainer As IPropertyContainer)
        With propertyContainer
            ' Mid below is 1-based, so these 0-based offsets get +1 when the range text is taken.
            _actualStartOffset = CALFunctions.NewOffset(_containerSnapshot, _currentSnapshot, .Range.StartLocation.Offset)
            _actualEndOffset = CALFunctions.NewOffset(_containerSnapshot, _currentSnapshot, .Range.EndLocation.Offset)
            ' When both ends map to one offset, the offsets one character outside the range are
            ' mapped instead and stepped back inward by one.
            If _actualStartOffset = _actualEndOffset Then
                _actualStartOffset = CALFunctions.NewOffset(_containerSnapshot, _currentSnapshot, .Range.StartLocation.Offset - 1) + 1
                _actualEndOffset = CALFunctions.NewOffset(_containerSnapshot, _currentSnapshot, .Range.EndLocation.Offset + 1) - 1
            End If
        End With
        ' Takes _actualEndOffset - _actualStartOffset characters starting at the 0-based
        ' _actualStartOffset.
        _currentContainerText = Mid(_currentSnapshot.GetText(LineTerminator.Newline), _actualStartOffset + 1, _actualEndOffset - _actualStartOffset)
    End Sub

    Private Sub AddTextChange()
        _newContainerText = Replace(_newContainerText, vbCrLf, vbLf)
        If _currentContainerText = _newContainerText Then
            Return
        End If
        SetDifferenceRange()
        ' A diff with nothing removed becomes an insertion and one with nothing inserted a
        ' deletion; any other becomes a replacement. DiffStart + 1 converts to Mid's 1-based
        ' index.
        Select Case True
            Case _oldLength = 0
                _textChanges.Add(New TextEdit(DiffStart + _actualStartOffset, Mid(_newContainerText, DiffStart + 1, _newLength)))
            Case _newLength = 0
                _textChanges.Add(New TextEdit(DiffStart + _actualStartOffset, _oldLength))
            Case Else
                _textChanges.Add(New TextEdit(DiffStart + _actualStartOffset, _oldLength, Mid(_newContainerText, DiffStart + 1, _newLength)))
        End Select
    End Sub

    Public Sub ApplyTextChanges(ByVal updateFromPropertyGrid As Boolean)
        If _textChanges.Count = 0 Then
            Return
        End If
        Dim options As New ActiproSoftware.Text.Implementation.TextChangeOptions()
        ' The edits are added in ascending start order, with SequentialOnly offset handling for
        ' the change.
        options.RetainSelection = True
        options.OffsetDelta = TextChangeOffsetDelta.SequentialOnly
        Dim textChange As ITextChange = _currentSnapshot.CreateTextChange(TextChangeTypes.Custom, options)
        SetTextChangeRanges()
        For Each change As TextEdit In _textChanges
            change.AddToTextChange(_containerSnapshot, _currentSnapshot, textChange)
        Next
        ' The document flag is set before Apply, so it is already set while the change is applied.
        If updateFromPropertyGrid Then
            SetUpdateFromProperties()
        End If
        textChange.Apply()
    End Sub

    ''' <summary>
    ''' Moves any later edit with a smaller start in front of the earlier one and repeats until a
    ''' pass moves nothing. Example: starts 30,10,20 become 10,30,20 and then 10,20,30.
    ''' </summary>
    Private Sub SetTextChangeRanges()
        Dim sorted As Boolean
        While Not sorted
            sorted = True
            For i As Integer = 0 To _textChanges.Count - 2
                For j As Integer = i + 1 To _textChanges.Count - 1
                    If _textChanges(i).StartOffset > _textChanges(j).StartOffset Then
                        _textChanges.Insert(i, _textChanges(j))
                        _textChanges.RemoveAt(j + 1)
                        sorted = False
                    End If
                Next
            Next
        End While
    End Sub

    Private Sub SetUpdateFromProperties()
        ' Throws InvalidCastException if the container snapshot's document is not a
        ' CALEditorDocument.
        CType(_containerSnapshot.Document, CALEditorDocument).SetUpdateFromProperties()
    End Sub

    Private Sub SetDifferenceRange()
        Dim endIndex As Integer
        Dim index As Integer
        ' InStr with an empty search string returns 0 only when the searched text is empty or
        ' Nothing, so an empty old range becomes one insertion of the whole new text at 0.
        If InStr(_currentContainerText, "") = 0 Then
            _oldLength = Len(_currentContainerText)
            _newLength = Len(_newContainerText)
            DiffStart = 0
            Return
        End If

        ' The characters are compared one by one, so the indexes are character offsets.
        Dim oldBytes As Char() = _currentContainerText.ToCharArray()
        Dim newBytes As Char() = _newContainerText.ToCharArray()
        Dim oldLength As Integer = oldBytes.Length
        Dim newLength As Integer = newBytes.Length
        ' Positive when text was added, negative when removed; aligns the ends of the two texts
        ' for the backward scan.
        Dim diff As Integer = newLength - oldLength
        Dim found As Boolean = False

        While Not found And index < oldLength And index < newLength
            If oldBytes(index) = newBytes(index) Then
                index += 1
            Else
                DiffStart = index
                found = True
            End If
        End While
        ' Where one text starts with the whole other, the difference starts at its end.
        DiffStart = index

        ' Scans back from the end, comparing each old character with the new one at the same
        ' distance from the end, and keeps the last old index that differs. Example: "abc" to
        ' "abXc" gives DiffStart 2, endIndex 1, so nothing is removed and 1 character is inserted.
        found = False
        index = oldLength
        While Not found And index > 0
            index -= 1
            If index + diff >= 0 Then
                If oldBytes(index) <> newBytes(index + diff) Then
                    endIndex = index
                    found = True
                End If
            End If
        End While

        ' An end before DiffStart (an insertion, or ends that overlap) removes nothing.
        _oldLength = Math.Max(endIndex - DiffStart + 1, 0)
        ' A shrink whose remaining text matches the new tail finds no differing index. Example:
        ' "aaa" to "a" gives DiffStart 1 and _oldLength 0, raised here to 2, so 2 characters are
        ' deleted at 1.
        If _oldLength < diff * -1 And diff < 0 Then
            _oldLength = diff * -1
        End If
        _newLength = _oldLength + diff
    End Sub
End Class
