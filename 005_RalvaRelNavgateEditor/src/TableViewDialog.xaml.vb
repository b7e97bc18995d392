' Dialog for editing a table view. Setting PropertyView wraps the value in a new DialogTableView
' that becomes ItemsSource. Reading PropertyView asks ItemsSource to produce the result from the
' stored original, so the getter relies on the setter having run first. OrderTypes supplies the
' sort-order choices for the grid.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Controls
Imports RalvaRel.Navgate.Editor.Dialogs.Classes
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Partial Public NotInheritable Class TableViewDialog
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property ItemsSource As DialogTableView

    Public Property OrderTypes As List(Of String)

    Public Property TableNo As Integer
        Get
            Return Me._tableNo
        End Get
        Set(value As Integer)
            Me._tableNo = value
            ' TableNo raises its own notification, whereas ItemsSource is announced by the
            ' PropertyView setter.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("TableNo"))
        End Set
    End Property
    Private _tableNo As Integer

    Public Property PropertyView As PropertyView
        Get
            ' ItemsSource exists only after the setter has run, so PropertyView has to be assigned
            ' before it is read.
            Return Me.ItemsSource.PropertyView(Me._propertyView)
        End Get
        Set(value As PropertyView)

            Me._propertyView = value
            Me.ItemsSource = New DialogTableView(value)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ItemsSource"))

        End Set
    End Property
    Private _propertyView As PropertyView

    Private Sub Ok_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.OrderTypes = New List(Of String)
        ' The empty entry comes first, ahead of the two sort directions.
        Me.OrderTypes.Add("")
        Me.OrderTypes.Add("Ascending")
        Me.OrderTypes.Add("Descending")

        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("OrderTypes"))

    End Sub

End Class
