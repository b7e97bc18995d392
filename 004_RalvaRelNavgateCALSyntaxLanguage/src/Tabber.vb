Imports ActiproSoftware.Text
Imports System.Windows.Controls

Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.CALObject

Public NotInheritable Partial Class Tabber
    ''' <summary>
    ''' Any exception from InsertTabCore is swallowed and reported as False, so a failed tab
    ''' never interrupts editing.
    ''' </summary>
    Public Shared Function InsertTab(ByVal snapshotRange As TextSnapshotRange) As Boolean
        Try
            Return InsertTabCore(snapshotRange)
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Shift+Tab: takes up to one tab size of leading spaces off every selected line. Failures are
    ''' swallowed as in InsertTab.
    ''' </summary>
    Public Shared Function RemoveTab(ByVal snapshotRange As TextSnapshotRange) As Boolean
        Try
            Return RemoveTabCore(snapshotRange)
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A selection over more than one line is indented by one tab size of spaces per line. Within
    ''' one line False is returned, so the editor inserts the tab itself.
    ''' </summary>
    Private Shared Function InsertTabCore(ByVal snapshotRange As TextSnapshotRange) As Boolean
        If snapshotRange.StartLine.Index = LastLineIndex(snapshotRange) Then
            Return False
        End If
        Dim tabSize As Integer = CType(snapshotRange.Snapshot.Document, ActiproSoftware.Text.Implementation.EditorDocument).TabSize
        Dim change As ITextChange = NewLinesChange(snapshotRange.Snapshot)
        For index As Integer = snapshotRange.StartLine.Index To LastLineIndex(snapshotRange)
            change.InsertText(snapshotRange.Snapshot.Lines(index).StartOffset, Space(tabSize))
        Next
        change.Apply()
        Return True
    End Function

    Private Shared Function RemoveTabCore(ByVal snapshotRange As TextSnapshotRange) As Boolean
        Dim tabSize As Integer = CType(snapshotRange.Snapshot.Document, ActiproSoftware.Text.Implementation.EditorDocument).TabSize
        Dim change As ITextChange = NewLinesChange(snapshotRange.Snapshot)
        For index As Integer = snapshotRange.StartLine.Index To LastLineIndex(snapshotRange)
            Dim line As ITextSnapshotLine = snapshotRange.Snapshot.Lines(index)
            Dim spaces As Integer = Math.Min(tabSize, EditorFunctions.LineIndent(line))
            If spaces > 0 Then
                change.DeleteText(line.StartOffset, spaces)
            End If
        Next
        change.Apply()
        Return True
    End Function

    ''' <summary>
    ''' A selection ending at the very start of a line does not take that line in.
    ''' </summary>
    Public Shared Function LastLineIndex(ByVal snapshotRange As TextSnapshotRange) As Integer
        If snapshotRange.EndLine.Index > snapshotRange.StartLine.Index AndAlso snapshotRange.EndOffset = snapshotRange.EndLine.StartOffset Then
            Return snapshotRange.EndLine.Index - 1
        End If
        Return snapshotRange.EndLine.Index
    End Function

    ''' <summary>
    ''' One change for all lines, its offsets taken from the unchanged snapshot, keeping the selection.
    ''' </summary>
    Public Shared Function NewLinesChange(ByVal snapshot As ITextSnapshot) As ITextChange
        Dim options As New ActiproSoftware.Text.Implementation.TextChangeOptions()
        options.RetainSelection = True
        options.OffsetDelta = TextChangeOffsetDelta.SequentialOnly
        Return snapshot.CreateTextChange(TextChangeTypes.Custom, options)
    End Function

End Class
