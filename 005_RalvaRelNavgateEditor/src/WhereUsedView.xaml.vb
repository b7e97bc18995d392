' Backs a view that lists find-reference results. A double-click on the list raises OnDoubleClick
' carrying the selected FindReferenceItem. When the parsing settings turn error handling on, any
' exception during that handling is swallowed and a beep sounds instead. RemoveEntries drops the
' items that belong to one editor document and clears that document's bookmarks.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports RalvaRel.Navgate.CALSyntaxLanguage

Public NotInheritable Class WhereUsedView
  Implements INotifyPropertyChanged

#Region "Events"

  Event OnDoubleClick(sender As Object, e As Events.WhereUsedItemDoubleClickEventArgs)

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region 'Events

#Region "Public Properties"

  Public Property WhereUsedList As Collection(Of FindReferenceItem)

#End Region 'Public Properties

#Region "Public Methods"

  Public Sub New(ByVal whereUsedList2 As Collection(Of FindReferenceItem))

    InitializeComponent()

    WhereUsedList = whereUsedList2

    ' A Nothing property name tells WPF bindings that every property changed, so the view rereads
    ' the list assigned after InitializeComponent.
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nothing))

  End Sub

#End Region 'Public Methods

#Region "Private Methods"

  Private Sub WhereUsedListView_OnMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)

    If Parsing.Settings.ErrorHandling = True Then

      SafeWhereUsedListView_OnMouseDoubleClick(sender, e)

    Else

      UnsafeWhereUsedListView_OnMouseDoubleClick(sender, e)

    End If

  End Sub

  Private Sub SafeWhereUsedListView_OnMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)

    Try

      UnsafeWhereUsedListView_OnMouseDoubleClick(sender, e)

    Catch ex As Exception

      Beep()

    End Try

  End Sub

  Private Sub UnsafeWhereUsedListView_OnMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)

    ' DirectCast throws if the sender is not a ListBox; on the error-handling path that ends in a
    ' beep.
    Dim listview = DirectCast(sender, ListBox)

    Dim whereUsedItem = TryCast(listview.SelectedItem, FindReferenceItem)

    ' With no selection, or a selection of another type, no event is raised.
    If (whereUsedItem IsNot Nothing) Then

      Dim eventArgs = New Events.WhereUsedItemDoubleClickEventArgs
      eventArgs.WhereUsedItem = whereUsedItem

      RaiseEvent OnDoubleClick(Me, eventArgs)

    End If

  End Sub

  Public Sub RemoveEntries(calEditorDocument As CALSyntaxLanguage.Actipro.CALEditorDocument)

    ' Matches are collected first because removing from WhereUsedList while enumerating it would
    ' break the enumeration.
    Dim removeList = New Collection(Of FindReferenceItem)

    For Each item In WhereUsedList
      ' Matching uses the document's GetHashCode, so an item is removed only if its DocumentId
      ' holds that value.
      If (item.DocumentId = calEditorDocument.GetHashCode) Then
        removeList.Add(item)
      End If
    Next

    For Each entry In removeList
      WhereUsedList.Remove(entry)
    Next

    calEditorDocument.IndicatorManager.Bookmarks.Clear()

  End Sub

#End Region 'Private Methods

End Class
