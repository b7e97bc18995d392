' Code-behind for a list of guideline-check entries held in ItemsSource. AddEntry appends entries.
' RemoveComments drops every entry for one object type and number, and clears bookmarks in the
' editor documents those entries point to. A double-click in the list raises OnDoubleClick with
' the selected entry. Parsing.Settings.ErrorHandling decides whether exceptions on that path end
' in a beep or propagate.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.Editor.Classes
Imports RalvaRel.Navgate.Editor.Events
Partial Public NotInheritable Class ObjectManagerCheckGuidelinesView
    Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' NotifyOnPropertyChanged occurs when a new property value is set
    ''' and the UserControl need to refresh its layout.
    ''' </summary>
    Public Event PropertyChanged(ByVal Sender As System.Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Event OnDoubleClick(sender As Object, e As ObjectManagerWindowEventArgs)
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' The ObservableCollection already reports the addition. The extra PropertyChanged for
    ''' ItemsSource also tells bindings on the property itself to refresh.
    ''' </summary>
    Public Sub AddEntry(objectManagerCheckGuidelinesEntry As ObjectManagerCheckGuidelinesEntry)
        Me.ItemsSource.Add(objectManagerCheckGuidelinesEntry)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ItemsSource"))
    End Sub
    Public Sub RemoveComments(objectType As Integer, objectNo As Integer)
        ' Matches are gathered first because removing from ItemsSource inside a For Each over it
        ' would throw for a modified collection.
        Dim entriesToBeRemoved As New Collection(Of ObjectManagerCheckGuidelinesEntry)
        For Each entry As ObjectManagerCheckGuidelinesEntry In ItemsSource
            If entry.ObjectType = objectType And entry.ObjectNo = objectNo Then
                entriesToBeRemoved.Add(entry)
            End If
        Next
        For Each entry As ObjectManagerCheckGuidelinesEntry In entriesToBeRemoved
            ItemsSource.Remove(entry)
            For Each calEditorControl In entry.CALDockSite.CALEditorControls
                ' A document matches when its GetHashCode equals the entry's DocumentId. Clear
                ' then drops every bookmark in that document, and a second entry for the same
                ' document simply clears it again.
                If calEditorControl.CALEditorDocument.GetHashCode = entry.DocumentId Then
                    calEditorControl.CALEditorDocument.IndicatorManager.Bookmarks.Clear()
                End If
            Next
        Next
    End Sub
    Private Sub ObjectManagerCheckGuidelinesControl_OnMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        ' True swallows exceptions from the handler with a beep. False lets them reach the caller.
        If Parsing.Settings.ErrorHandling = True Then
            SafeObjectManagerCheckGuidelinesControl_OnMouseDoubleClick(sender, e)
        Else
            UnsafeObjectManagerCheckGuidelinesControl_OnMouseDoubleClick(sender, e)
        End If
    End Sub
    Private Sub SafeObjectManagerCheckGuidelinesControl_OnMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Try
            UnsafeObjectManagerCheckGuidelinesControl_OnMouseDoubleClick(sender, e)
        Catch ex As Exception
            Beep()
        End Try
    End Sub
    Private Sub UnsafeObjectManagerCheckGuidelinesControl_OnMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        ' The sender must be a ListBox, otherwise CType throws. TryCast then yields Nothing when
        ' no item, or an item that is not an entry, is selected.
        Dim listBox As ListBox = CType(sender, ListBox)
        Dim objectManagerToolWindowEntry As ObjectManagerCheckGuidelinesEntry = TryCast(listBox.SelectedItem, ObjectManagerCheckGuidelinesEntry)
        If Not objectManagerToolWindowEntry Is Nothing Then
            Dim objectManagerWindowEventArgs As New ObjectManagerWindowEventArgs
            objectManagerWindowEventArgs.ObjectManagerToolWindowEntry = objectManagerToolWindowEntry
            ' Subscribers receive the Snapshot property as the sender, not this view.
            RaiseEvent OnDoubleClick(Me.Snapshot, objectManagerWindowEventArgs)
        End If
    End Sub

    Public Property ItemsSource As New ObservableCollection(Of ObjectManagerCheckGuidelinesEntry)
    Private Property Snapshot As ITextSnapshot

End Class
