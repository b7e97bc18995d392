' Lists object manager search results in a bindable collection and hands a double-clicked result
' to listeners through OnDoubleClick. AddEntry appends and announces the change, while
' RemoveComments drops every entry for one object and clears bookmarks in the documents those
' entries point to. The double-click handler runs directly or inside a catch-and-beep wrapper,
' chosen by the global error-handling setting.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Partial Public NotInheritable Class ObjectManagerSearchView
    Inherits UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event OnDoubleClick(ByVal sender As Object, ByVal e As RalvaRel.Navgate.Editor.Events.ObjectManagerWindowEventArgs)

    Public Property ItemsSource As ObservableCollection(Of RalvaRel.Navgate.Editor.Classes.ObjectManagerSearchEntry) = New ObservableCollection(Of RalvaRel.Navgate.Editor.Classes.ObjectManagerSearchEntry)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
        InitializeComponent()
    End Sub


    Public Sub AddEntry(objectManagerSearchEntry As Classes.ObjectManagerSearchEntry)
        ItemsSource.Add(objectManagerSearchEntry)

        ' Sent when items source has changed
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ItemsSource"))
    End Sub

    ''' <summary>
    ''' Matches are gathered first and removed in a second pass, since removing from ItemsSource
    ''' while enumerating it would throw.
    ''' </summary>
    Public Sub RemoveComments(objectType As Integer, ByVal objectNo As Integer)
        Dim deleteCollection As Collection(Of RalvaRel.Navgate.Editor.Classes.ObjectManagerSearchEntry) = New Collection(Of RalvaRel.Navgate.Editor.Classes.ObjectManagerSearchEntry)

        Dim searchEntry As RalvaRel.Navgate.Editor.Classes.ObjectManagerSearchEntry
        For Each searchEntry In ItemsSource
            If searchEntry.ObjectType = objectType And searchEntry.ObjectNo = objectNo Then
                deleteCollection.Add(searchEntry)
            End If
        Next

        Dim editorControl As CALEditor

        For Each searchEntry In deleteCollection
            ItemsSource.Remove(searchEntry)

            ' Scans every editor control of the entry's dock site.
            For Each editorControl In searchEntry.CALDockSite.CALEditorControls
                ' An editor matches when its document's hash code equals the entry's DocumentId;
                ' all bookmarks of that document are cleared, not only those tied to the removed
                ' entry.
                If editorControl.CALEditorDocument.GetHashCode = searchEntry.DocumentId Then
                    editorControl.CALEditorDocument.IndicatorManager.Bookmarks.Clear()
                End If
            Next
        Next

    End Sub

    Private Sub ObjectManagerSearchControl_OnMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' With error handling on, any exception from the handler becomes a beep.
        If RalvaRel.Navgate.Parsing.Settings.ErrorHandling Then
            SafeObjectManagerSearchControl_OnMouseDoubleClick(sender, e)
        Else
            UnsafeObjectManagerSearchControl_OnMouseDoubleClick(sender, e)
        End If

    End Sub
    Private Sub SafeObjectManagerSearchControl_OnMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Try
            UnsafeObjectManagerSearchControl_OnMouseDoubleClick(sender, e)
        Catch ex As Exception
            Beep()
        End Try

    End Sub

    Private Sub UnsafeObjectManagerSearchControl_OnMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' The handler must be attached to a ListBox; any other sender makes this cast throw.
        Dim myListbox As System.Windows.Controls.ListBox = CType(sender, System.Windows.Controls.ListBox)
        ' TryCast yields Nothing when nothing is selected or the item is of another type, and then
        ' no event is raised.
        Dim searchEntry As Classes.ObjectManagerSearchEntry = TryCast(myListbox.SelectedItem, Classes.ObjectManagerSearchEntry)

        If searchEntry IsNot Nothing Then
            Dim windowEventArgs As New RalvaRel.Navgate.Editor.Events.ObjectManagerWindowEventArgs

            windowEventArgs.ObjectManagerToolWindowEntry = searchEntry
            RaiseEvent OnDoubleClick(sender, windowEventArgs)
        End If
    End Sub

End Class
