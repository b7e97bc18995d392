' Dialog for editing a list of permissions in a data grid. Assigning PropertyPermissions wraps
' each permission in a DialogPermission, collects them into ItemsSource and announces the change
' for binding. After the dialog closes with DialogResult True, through OK or Ctrl+Enter, the
' caller reads the edited entries back through Permissions, which unwraps each row. Cancel closes
' without setting DialogResult, so ShowDialog returns False.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports RalvaRel.Navgate.Editor.Dialogs.Classes
Imports RalvaRel.Navgate.Parsing.CALObject

Partial Public NotInheritable Class PermissionsWindow
    Implements INotifyPropertyChanged

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property ItemsSource As DialogPermissions

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property PropertyPermissions As Parsing.CALObject.Properties.PropertyPermissions
        Get
            Return Me._propertyPermissions
        End Get
        Set(ByVal value As Parsing.CALObject.Properties.PropertyPermissions)
            ' Keeps the original object and rebuilds every row from value.Permissions on each set,
            ' so value must not be Nothing.
            Me._propertyPermissions = value
            Me.ItemsSource = New Dialogs.Classes.DialogPermissions
            For Each propertyPermission In value.Permissions
                Me.ItemsSource.Add(New Dialogs.Classes.DialogPermission(propertyPermission))
            Next
            ' ItemsSource is an auto-property without notification, so the setter announces it
            ' once the rows are filled.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ItemsSource"))
        End Set
    End Property
    Private _propertyPermissions As Parsing.CALObject.Properties.PropertyPermissions

    Private Sub Ok_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ItemsSource"))
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds a new collection in grid order from each row's Permission, so the caller gets
    ''' whatever the grid edited.
    ''' </summary>
    Public Function Permissions() As Collection(Of Parsing.CALObject.Permission)
        Dim result As New Collection(Of Parsing.CALObject.Permission)
        For Each dialogPermission In Me.ItemsSource
            result.Add(dialogPermission.Permission)
        Next
        Return result
    End Function

    Private Sub PermissionsDialogDialog_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' Ctrl+Enter accepts like OK, and either Ctrl key counts.
        If (e.Key = Key.Enter AndAlso (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl))) Then
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub PermissionsDialogDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.DataGrid.Focus()
        ' Puts focus on the first cell of the first row so typing starts there; this expects at
        ' least one row and one column when Loaded fires.
        Me.DataGrid.CurrentCell = New DataGridCellInfo(Me.DataGrid.Items(0), Me.DataGrid.Columns(0))

    End Sub

End Class
