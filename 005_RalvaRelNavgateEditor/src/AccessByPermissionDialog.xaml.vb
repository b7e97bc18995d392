' A modal dialog for editing an access-by-permission property. Assigning the property wraps it in
' an editable DialogAccessByPermission, exposed as ItemsSource for binding. Reading the property
' back copies the edited values onto the same stored object. The constructor fills PermissionTypes
' with the names of the permission-type enum for a selection list. OK sets DialogResult before
' closing, while Cancel closes without setting it.
Imports System.ComponentModel
Imports System.Windows
Imports RalvaRel.Navgate.Parsing

Public NotInheritable Class AccessByPermissionDialog
    Implements INotifyPropertyChanged


    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Property ItemsSource As Dialogs.Classes.DialogAccessByPermission
    Public Property PermissionTypes As List(Of String)

    Public Property PropertyAccessByPermission As CALObject.Properties.PropertyAccessByPermission
        Get
            ' Writes the edited values into the stored object and returns that same instance, so
            ' reading the property changes the object that was passed in. The setter must run
            ' first, because ItemsSource is only created there.
            Return ItemsSource.PropertyAccessByPermission(_propertyAccessByPermission)
        End Get
        Set(value As CALObject.Properties.PropertyAccessByPermission)
            _propertyAccessByPermission = value
            ItemsSource = New Dialogs.Classes.DialogAccessByPermission(value)
            ' A fresh wrapper replaces the old one, so bindings must be told to rebind to
            ' ItemsSource.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ItemsSource"))
        End Set
    End Property

    Private _propertyAccessByPermission As CALObject.Properties.PropertyAccessByPermission

    Private Sub Ok_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Public Sub New()
        InitializeComponent()
        PermissionTypes = New List(Of String)

        For Each permissionType As String In [Enum].GetNames(GetType(CALObject.PermissionType))
            PermissionTypes.Add(permissionType)
        Next
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("PermissionTypes"))


    End Sub

    Private Sub AccessByPermissionDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ObjectType.Focus()
    End Sub

End Class
