' A WPF dialog that edits a list of table fields as grid rows bound to ItemsSource. A caller fills
' it either through PropertyFieldList with Field objects or through FieldList with plain names.
' Each setter replaces ItemsSource with new DialogField rows and raises PropertyChanged so the
' grid rebinds. After the dialog closes with DialogResult True (OK button or Ctrl+Enter), the
' caller reads the edited rows back, as names through FieldList or as Field objects through
' Fields.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Editor.Dialogs.Classes

Partial Public NotInheritable Class FieldListWindow
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Fields"

    Public Property TableNo As Integer
    Public Property ItemsSource As DialogFields


#End Region

#Region "Construction"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "FieldList"

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Property PropertyFieldList As Parsing.CALObject.Properties.PropertyFieldList
        Get
            Return _propertyFieldList
        End Get

        Set(ByVal value As Parsing.CALObject.Properties.PropertyFieldList)
            _propertyFieldList = value
            ' A new collection replaces the old one rather than clearing it, so the grid learns of
            ' it only through the PropertyChanged raised below.
            ItemsSource = New DialogFields

            For Each Field As Field In value.Fields
                ' NB databaser kan bli en object....
                ItemsSource.Add(New DialogField(Field))
            Next

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ItemsSource"))
        End Set
    End Property
    ''' <summary>
    ''' Only the PropertyFieldList setter writes this; editing rows or setting FieldList leaves it
    ''' unchanged.
    ''' </summary>
    Private _propertyFieldList As Parsing.CALObject.Properties.PropertyFieldList

    Public Property FieldList As System.Collections.Generic.List(Of String)
        Get

            Dim RetVal As New System.Collections.Generic.List(Of String)
            ' ItemsSource is Nothing until one of the setters has run, so that must happen before
            ' this getter or Fields is used.
            For Each Field As DialogField In ItemsSource
                RetVal.Add(Field.Name)
            Next
            Return RetVal

        End Get

        Set(ByVal value As System.Collections.Generic.List(Of String))


            ItemsSource = New DialogFields

            For Each FieldName In value

                ' NB databaser kan bli en object....
                ItemsSource.Add(New DialogField(FieldName))
            Next

            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ItemsSource"))

        End Set
    End Property

#End Region

#Region "Fields"

    Private Sub Ok_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ItemsSource"))
        DialogResult = True
        Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Close()
    End Sub

    Public Function Fields() As Collection(Of Field)
        Dim RetVal As New Collection(Of Field)

        For Each Field As DialogField In ItemsSource
            ' Each row turns itself back into a Field, keeping the row order shown in the grid.
            RetVal.Add(Field.Field())
        Next

        Return RetVal
    End Function

    Private Sub FiedlistDialog_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        ' Ctrl+Enter, with either Ctrl key, accepts the dialog the same way the OK button does.
        If (e.Key = Key.Return AndAlso (Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl))) Then
            DialogResult = True
            Close()
        End If
    End Sub

    Private Sub FiedlistDialog_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        DataGrid.Focus()
        ' Starts editing in the first column of the first row; this expects the grid to hold at
        ' least one row and one column.
        DataGrid.CurrentCell = New DataGridCellInfo(DataGrid.Items.Item(0), DataGrid.Columns.Item(0))
    End Sub

#End Region

End Class
