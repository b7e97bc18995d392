Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports RalvaRel.Navgate.Editor.Dialogs.Classes
Imports RalvaRel.Navgate.Parsing.CALObject

''' <summary>
''' Edits a list of filters as Field, Type and Value rows, filled by the Filters setter and read
''' back by its getter.
''' </summary>
Public NotInheritable Class FilterWindow
    Implements INotifyPropertyChanged

    Public Property RelatedTableNo As Integer
    Public Property Fields As Boolean
    Public Property FilterTableNo As Integer
    Public Property ItemsSource As ObservableCollection(Of DialogFilter)


#Region "INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Properties"

#Region "Filters"
    Public Property Filters As Collection(Of Filter)
        Get
            Dim RetVal As New Collection(Of Filter)
            ' Builds new Filter objects from the rows on each call, in grid order, and needs
            ' ItemsSource set first.
            For Each Item As DialogFilter In ItemsSource
                RetVal.Add(Item.Filter())
            Next
            Return RetVal
        End Get
        Set(value As Collection(Of Filter))
            ' Replaces all rows, so value must not be Nothing, and the event below rebinds the
            ' grid.
            ItemsSource = New ObservableCollection(Of DialogFilter)
            For Each Filter As Filter In value
                ItemsSource.Add(New DialogFilter(Filter))
            Next
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ItemsSource"))
        End Set
    End Property
#End Region

#End Region

#Region "Construction"
    Public Sub New(fields2 As Boolean)

        ' This call is required by the designer.

        Fields = fields2

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Fields"))
    End Sub
#End Region

#Region "Gotodialog"

    Private Sub Ok_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        DialogResult = True
        Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Close()
    End Sub
#End Region

    Private Sub FilterDialog_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        ' Field, Type and Value cells write back on each keystroke, so text typed in the current
        ' cell is kept when Ctrl+Enter confirms.
        If (e.Key = Key.Return AndAlso (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl))) Then
            DialogResult = True
            Close()
        End If
    End Sub

    Private Sub FilterDialog_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        DataGrid.Focus()
        ' Starts on the first cell so typing edits at once, and needs at least one item and one
        ' column.
        DataGrid.CurrentCell = New DataGridCellInfo(DataGrid.Items.Item(0), DataGrid.Columns.Item(0))
    End Sub

End Class
