' Dialog for editing a relation in a data grid. Setting PropertyRelation hands it to a new
' DialogRelations, which becomes ItemsSource, and announces the change. ShowDialog first attaches
' the dialog to the nearest Window above it in the visual tree. OK or Ctrl+Enter sets DialogResult
' True, after which the caller reads the edited list through Relations; Cancel closes and leaves
' the result False.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Editor.Dialogs.Classes

Partial Public NotInheritable Class RelationWindow
    Implements INotifyPropertyChanged

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property FilterTableNo As Integer

    Public Property ItemsSource As Dialogs.Classes.DialogRelations

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Shadows instead of overriding, so this version runs only when called through a
    ''' RelationWindow reference.
    ''' </summary>
    Public Shadows Function ShowDialog() As Boolean?
        Me.Owner = FindParentWindow(Me)
        Return MyBase.ShowDialog()
    End Function

    ''' <summary>
    ''' Walks up VisualTreeHelper parents one step per recursive call until it meets a Window, and
    ''' returns Nothing if it reaches the top of the tree first.
    ''' </summary>
    Private Shared Function FindParentWindow(ByVal child As DependencyObject) As Window
        Dim parentObject As DependencyObject = VisualTreeHelper.GetParent(child)
        'Check if this is the end of the tree
        If parentObject Is Nothing Then Return Nothing
        Dim parentWindow As Window = TryCast(parentObject, Window)
        If parentWindow IsNot Nothing Then
            Return parentWindow
        Else
            'use recursion until it reaches a Window
            Return FindParentWindow(parentObject)
        End If
    End Function

    Public Property PropertyRelation As PropertyRelation
        Get
            Return Me._propertyRelation
        End Get
        Set(ByVal value As PropertyRelation)
            Me._propertyRelation = value
            ' Rebuilt from value on every set, which discards any earlier rows.
            Me.ItemsSource = New Dialogs.Classes.DialogRelations(value)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ItemsSource"))
        End Set
    End Property
    Private _propertyRelation As PropertyRelation

    Private Sub Ok_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the list as DialogRelations exposes it, so the caller gets the rows as edited in the
    ''' grid.
    ''' </summary>
    Public Function Relations() As System.Collections.ObjectModel.Collection(Of Parsing.CALObject.Relation)
        Return Me.ItemsSource.Relations
    End Function

    Private Sub RelationDialog_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If (e.Key = Key.Enter AndAlso (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl))) Then
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub RelationDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.DataGrid.Focus()
        ' Starts editing at the first cell; this expects a row and a column to exist when Loaded
        ' fires.
        Me.DataGrid.CurrentCell = New DataGridCellInfo(Me.DataGrid.Items(0), Me.DataGrid.Columns(0))
    End Sub

End Class
