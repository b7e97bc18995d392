' Lists where-used results, tagged with a number given at construction, and forwards a
' double-clicked result through OnDoubleClick. Entries go into an observable collection with a
' change notice. RemoveComments takes out either one object's entries or, for type 0, all of them,
' clearing bookmarks in the documents they refer to. The double-click handler is wrapped in a
' catch-and-beep guard when the global error-handling setting is on.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Partial Public NotInheritable Class ObjectManagerWhereUsedView
    Inherits UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event OnDoubleClick(ByVal sender As Object, ByVal e As RalvaRel.Navgate.Editor.Events.ObjectManagerWindowEventArgs)

    Public Property ItemsSource As ObservableCollection(Of RalvaRel.Navgate.Editor.Classes.ObjectManagerWhereUsedEntry) = New ObservableCollection(Of RalvaRel.Navgate.Editor.Classes.ObjectManagerWhereUsedEntry)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Set once by the constructor and not read elsewhere in this class.
    ''' </summary>
    Public Property WhereUsedEntryNo As Integer

    Public Sub New(whereUsedEntryNo2 As Integer)
        InitializeComponent()
        WhereUsedEntryNo = whereUsedEntryNo2
    End Sub


    Public Sub AddEntry(objectManagerWhereUsedEntry As Classes.ObjectManagerWhereUsedEntry)
        ItemsSource.Add(objectManagerWhereUsedEntry)

        ' Sent when items source has changed
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ItemsSource"))
    End Sub

    Public Sub RemoveComments(objectType As Integer, ByVal objectNo As Integer)
        ' Matches are collected here and removed in a second pass, because removing from
        ' ItemsSource while enumerating it would throw.
        Dim deleteCollection As Collection(Of RalvaRel.Navgate.Editor.Classes.ObjectManagerWhereUsedEntry) = New Collection(Of RalvaRel.Navgate.Editor.Classes.ObjectManagerWhereUsedEntry)

        Dim whereUsedEntry As RalvaRel.Navgate.Editor.Classes.ObjectManagerWhereUsedEntry
        For Each whereUsedEntry In ItemsSource
            ' And binds tighter than Or, so this reads objectType = 0 Or (type and number match):
            ' RemoveComments(0, 5) removes every entry whatever its number, while
            ' RemoveComments(3, 5) removes only type 3, number 5.
            If objectType = 0 Or whereUsedEntry.ObjectType = objectType And whereUsedEntry.ObjectNo = objectNo Then
                deleteCollection.Add(whereUsedEntry)
            End If
        Next

        Dim editorControl As CALEditor

        For Each whereUsedEntry In deleteCollection
            ItemsSource.Remove(whereUsedEntry)

            ' A DocumentId of 0 skips the editor scan, so such entries are removed without
            ' touching any bookmarks.
            If whereUsedEntry.DocumentId <> 0 Then
                For Each editorControl In whereUsedEntry.CALDockSite.CALEditorControls
                    ' An editor matches when its document's hash code equals the stored
                    ' DocumentId, and then every bookmark in that document is cleared.
                    If editorControl.CALEditorDocument.GetHashCode = whereUsedEntry.DocumentId Then
                        editorControl.CALEditorDocument.IndicatorManager.Bookmarks.Clear()
                    End If
                Next
            End If
        Next

    End Sub

    Private Sub ObjectManagerWhereUsedControl_OnMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' With error handling on, any exception from the handler becomes a beep instead of
        ' propagating.
        If RalvaRel.Navgate.Parsing.Settings.ErrorHandling Then
            SafeObjectManagerWhereUsedControl_OnMouseDoubleClick(sender, e)
        Else
            UnsafeObjectManagerWhereUsedControl_OnMouseDoubleClick(sender, e)
        End If

    End Sub

    Private Sub SafeObjectManagerWhereUsedControl_OnMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Try
            UnsafeObjectManagerWhereUsedControl_OnMouseDoubleClick(sender, e)
        Catch ex As Exception
            Beep()
        End Try

    End Sub

    Private Sub UnsafeObjectManagerWhereUsedControl_OnMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' The handler must be attached to a ListBox; any other sender makes this cast throw.
        Dim myListbox As System.Windows.Controls.ListBox = CType(sender, System.Windows.Controls.ListBox)
        ' TryCast yields Nothing when nothing is selected or the item is of another type, and then
        ' no event is raised.
        Dim whereUsedEntry As Classes.ObjectManagerWhereUsedEntry = TryCast(myListbox.SelectedItem, Classes.ObjectManagerWhereUsedEntry)

        If whereUsedEntry IsNot Nothing Then
            Dim windowEventArgs As New RalvaRel.Navgate.Editor.Events.ObjectManagerWindowEventArgs

            windowEventArgs.ObjectManagerToolWindowEntry = whereUsedEntry
            RaiseEvent OnDoubleClick(sender, windowEventArgs)
        End If

    End Sub

End Class
