' Keeps the back and forward history as one list of NavigationEntry items with a cursor. AddEntry
' records places, PreviousEntry and NextEntry move the cursor, and RemoveEntries purges a
' document's entries. Each of these ends in UpdateCommands so the GlobalVariables history commands
' get refreshed.
Imports System.Collections.ObjectModel

Namespace Classes
    ''' <summary>
    ''' One shared back/forward history for all documents. _activeEntry indexes the current item in
    ''' Entries; -1 means none is current (an empty history, or a removed first entry).
    ''' </summary>
    Public NotInheritable Class NavigationHistory


        ''' <summary>
        ''' A place equal to the current entry is ignored. Otherwise it goes right after the cursor
        ''' and everything ahead is dropped: with A, B, C and _activeEntry 0 after going back twice,
        ''' adding D removes B and C, which leaves A, D with _activeEntry 1.
        ''' </summary>
        Public Shared Sub AddEntry(documentId2 As Integer, snapshot As ActiproSoftware.Text.ITextSnapshot, textPosition As ActiproSoftware.Text.TextPosition)
            Dim entry As New NavigationEntry

            If _activeEntry >= 0 Then
                If Entries(_activeEntry).SameAs(documentId2, textPosition) Then
                    Exit Sub
                End If
            End If

            _activeEntry += 1

            Do While Entries.Count > _activeEntry
                Entries.RemoveAt(_activeEntry)
            Loop

            entry.DocumentId = documentId2
            entry.Snapshot = snapshot
            entry.TextPosition = textPosition
            Entries.Add(entry)
            UpdateCommands()
        End Sub

        Public Shared Function CanGoBack() As Boolean
            Return _activeEntry > 0
        End Function

        ''' <summary>
        ''' Moves the cursor before reading and checks no bounds, so callers must test CanGoBack (or
        ''' CanGoForward for NextEntry) first, or the index leaves the list and throws.
        ''' </summary>
        Public Shared Function PreviousEntry() As NavigationEntry
            _activeEntry -= 1
            UpdateCommands()
            Return Entries(_activeEntry)
        End Function

        Public Shared Function CanGoForward() As Boolean
            Return _activeEntry < Entries.Count - 1
        End Function

        Public Shared Function NextEntry() As NavigationEntry
            _activeEntry += 1
            UpdateCommands()
            Return Entries(_activeEntry)
        End Function

        Private Shared Sub UpdateCommands()
            Editor.Classes.GlobalVariables.CommandGoBack.Refresh()
            Editor.Classes.GlobalVariables.CommandGoForward.Refresh()
        End Sub

        Shared _activeEntry As Integer = -1
        Private Shared ReadOnly Entries As New Collection(Of NavigationEntry)

        ''' <summary>
        ''' Removes the entries of the given document and moves _activeEntry back one step per
        ''' removed entry at or before it.
        ''' </summary>
        Public Shared Sub RemoveEntries(document As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALEditorDocument)
            Dim index As Integer

            If Not IsNothing(Entries) Then
                ' Example: with A, B, A and _activeEntry 2, removing document A drops the first A
                ' (cursor to 1), keeps B, then drops the last A (cursor to 0), which leaves B
                ' current.
                Do While (index < Entries.Count)
                    If IsNothing(Entries(index).DocumentId) OrElse Entries(index).DocumentId = document.GetHashCode Then
                        Entries.RemoveAt(index)
                        If index <= _activeEntry Then _activeEntry -= 1
                    Else
                        index += 1
                    End If
                Loop
            End If
            UpdateCommands()
        End Sub

    End Class
End Namespace
