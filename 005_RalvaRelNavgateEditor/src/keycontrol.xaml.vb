' A key picker for a table. It offers each key of the table as a comma-joined list of field names,
' and lets the user edit the key's fields in a dialog. Setting TableNo rebuilds the drop-down list
' from ReferenceBox. DialogFields holds the current key, and FieldsString shows it as text. The
' Fields_Click handler passes that text into FieldListWindow. If the user confirms, it writes the
' result back through FieldsString, which parses it into DialogFields. The InGrid flag only
' changes how the combo box looks.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Threading
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Editor.Dialogs.Classes
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.References.Entities
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows
Imports System


Public NotInheritable Class KeyEditor
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Holds the key descriptions shown in the drop-down. It is replaced wholesale each time
    ''' TableNo changes.
    ''' </summary>
    Private _itemsSource As List(Of String)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Public Property ItemsSource As List (Of String)
        Get
            return _itemsSource
        End Get
        Set(value As List(Of String))
            _itemsSource = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ItemsSource"))
        End Set
    End Property


    ''' <summary>
    ''' The callback routes binding changes through the CLR setter. That way listeners hear about
    ''' FieldsString even when a binding changes the value.
    ''' </summary>
    Public Shared ReadOnly DialogFieldsProperty As DependencyProperty =
           DependencyProperty.Register("DialogFields", GetType(DialogFields),
           GetType(KeyEditor),
               New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnDialogFieldsChanged)))

    Public Shared ReadOnly TableNoProperty As DependencyProperty =
           DependencyProperty.Register("TableNo", GetType(Integer),
           GetType(KeyEditor),
               New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf TableNoChanged)))

    Private Shared ReadOnly InGridProperty As DependencyProperty =
           DependencyProperty.Register("InGrid", GetType(Boolean), GetType(KeyEditor),
               New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf InGridChanged)))


    ''' <summary>
    ''' The notification names FieldsString, not DialogFields, because the view shows the text form
    ''' of the key.
    ''' </summary>
    Public Property DialogFields() As DialogFields
        Private Get
            Return CType(Me.GetValue(DialogFieldsProperty), DialogFields)
        End Get
        Set(value As DialogFields)
            Me.SetValue(DialogFieldsProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FieldsString"))
        End Set
    End Property

    Public Property TableNo As Integer
        Private Get
            Return Me.GetValue(TableNoProperty)
        End Get
        Set(value As Integer)
            Me.SetValue(TableNoProperty, value)
        End Set
    End Property

    Public Property InGrid As Boolean
        Get
            Return Me.GetValue(InGridProperty)
        End Get
        Set(value As Boolean)
            Me.SetValue(InGridProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Only a change to True is handled. Setting InGrid back to False leaves the combo box
    ''' transparent and borderless.
    ''' </summary>
    Private Shared Sub InGridChanged(source As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim control As KeyEditor = CType(source, KeyEditor)
        Dim newInGrid As Boolean = CType(e.NewValue, Boolean)
        If (newInGrid) Then
            control.KeyComboBox.Background = Brushes.Transparent
            control.KeyComboBox.BorderThickness = New Thickness(0D)
        End If
    End Sub


    ''' <summary>
    ''' Returns Nothing while DialogFields is unset. Otherwise it returns DialogFields' own text
    ''' form.
    ''' </summary>
    Public Property FieldsString As String
        Get
            If Not IsNothing(DialogFields) Then
               Return DialogFields.ToString()
            End If

            return Nothing
        End Get
        Set(value As String)
            ' Parses in place into the existing DialogFields object rather than creating a new
            ' one.
            DialogFields.ParseText(value)
        End Set
    End Property

    ''' <summary>
    ''' Opens a fresh field-list dialog seeded with the current key text and table number.
    ''' </summary>
    Private Sub Fields_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim fieldsDialog As FieldListWindow = New FieldListWindow()
            Dim fieldList As CALObject.Properties.PropertyFieldList = New CALObject.Properties.PropertyFieldList()

            fieldList.FieldsString = FieldsString
            fieldsDialog.PropertyFieldList = fieldList
            fieldsDialog.TableNo = TableNo

            ' ShowDialog returns a nullable Boolean, so only an explicit True applies the edit.
            ' Cancel or close leaves the key unchanged.
            If (fieldsDialog.ShowDialog()) Then
                fieldList.Fields = fieldsDialog.Fields()

                ' Turns the dialog's field list back into text, feeds it into DialogFields, then
                ' tells the view to re-read it.
                FieldsString = fieldList.FieldsString
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FieldsString"))
            End If
        Catch ex As Exception
            Beep()
        End Try
    End Sub

    ''' <summary>
    ''' Binding changes bypass the CLR setter. Re-assigning through it raises the FieldsString
    ''' notification. The inner SetValue sees an unchanged value, so this callback does not run
    ''' again.
    ''' </summary>
    Private Shared Sub OnDialogFieldsChanged(source As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim control As KeyEditor = CType(source, KeyEditor)
        control.DialogFields = CType(e.NewValue, DialogFields)
    End Sub

    ''' <summary>
    ''' Rebuilds the key list for the new table number. When no key collection is found, the list is
    ''' left empty.
    ''' </summary>
    Private Shared Sub TableNoChanged(source As DependencyObject, e As DependencyPropertyChangedEventArgs)
        
        Dim itemSource As New List(Of String)

        ' retrieve the ItemsSource
        
        Dim collection As KeyCollection = ReferenceBox.GetKeyCollection(ObjectType.Table, CType(e.NewValue, Integer))

        If collection IsNot Nothing Then

            ' Produces one entry per key, in the collection's order.
            For Each key As EntityKey In collection.Keys
                ' Joins the field names without a leading comma. For example, a key with fields A
                ' then B gives "A,B", and a single-field key gives just its name.
                Dim first As Boolean = True
                Dim keyText As String = ""

                For Each keyField As CALObject.Field In key.Fields
                    If (first) Then
                        keyText = keyField.Name
                        first = False
                    Else
                        keyText &= "," + keyField.Name
                    End If
                Next

                itemSource.Add(keyText)
            Next
        End If

        ' The list is built before the control is fetched. It is assigned in one step, so the view
        ' gets a single notification.
        Dim control As KeyEditor = CType(source, KeyEditor)
        control.ItemsSource = itemSource
    End Sub

    ''' <summary>
    ''' Lets a host move keyboard focus straight to the combo box.
    ''' </summary>
    Public Sub SetFocus()
        KeyComboBox.Focus()
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
