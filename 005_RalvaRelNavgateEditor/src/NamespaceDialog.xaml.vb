' A dialog that edits the namespaces of a parsed object as grid rows. Setting PropertyNamespace
' wraps the value in a DialogNamespaces, exposes its NamespaceItems as ItemsSource and raises
' PropertyChanged so the grid rebinds. The dialog closes with DialogResult True on OK or
' Ctrl+Enter, and the caller then gets the result from ObjectsNamespaces, which asks that same
' DialogNamespaces to build a Namespaces object. PropertyNamespace must therefore be set before
' the dialog is shown or ObjectsNamespaces is called.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Editor.Dialogs.Classes

Partial Public NotInheritable Class NamespaceDialog
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Construction"

    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' The wrapper built from PropertyNamespace; ItemsSource and ObjectsNamespaces both go through
    ''' this one instance, so the result reflects the edited rows.
    ''' </summary>
    Private Property XmlNamespaces As DialogNamespaces
    Public Property ItemsSource As ObservableCollection(Of DialogNamespace)

#Region "Implements INotifyPropertyChanged"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
        Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

    Public Property PropertyNamespace As Parsing.CALObject.Properties.PropertyNamespace
        Get
            Return _propertyNamespace
        End Get

        Set(ByVal value As Parsing.CALObject.Properties.PropertyNamespace)
            _propertyNamespace = value
            XmlNamespaces = New DialogNamespaces(value)
            ' The grid binds to the collection this wrapper exposes, not to a separate copy made
            ' here.
            ItemsSource = XmlNamespaces.NamespaceItems
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ItemsSource"))
        End Set
    End Property
    Private _propertyNamespace As Parsing.CALObject.Properties.PropertyNamespace

#End Region


    Private Sub Ok_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        DialogResult = True
        Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Close()
    End Sub


    Public Function ObjectsNamespaces() As Parsing.CALObject.Namespaces
        ' XmlNamespaces is Nothing until PropertyNamespace has been set, so this call depends on
        ' that setter having run.
        Return XmlNamespaces.XmlNamespaces()
    End Function

    Private Sub NamespaceDialog_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        If (e.Key = Key.Return AndAlso (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl))) Then
            DialogResult = True
            Close()
        End If
    End Sub

    Private Sub NamespaceDialog_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        DataGrid.Focus()
        ' Starts editing in the first column of the first row; this expects at least one namespace
        ' row and one column.
        DataGrid.CurrentCell = New DataGridCellInfo(DataGrid.Items.Item(0), DataGrid.Columns.Item(0))
    End Sub
End Class
