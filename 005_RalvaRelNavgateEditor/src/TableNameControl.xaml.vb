' A user control for entering a table name. It exposes Text, TableNo and InGrid as dependency
' properties so they can be bound. When the text box loses focus, the typed input is resolved to a
' table number through the reference manager. If a name exists for that number, the input is
' replaced with that canonical name. InGrid switches the control to a borderless, transparent look
' for use inside grid cells.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports RalvaRel.Navgate.Parsing

Public NotInheritable Class TableNameEditor
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The fields are private, but the registrations make Text, TableNo and InGrid usable as
    ''' binding targets. Only InGrid reacts to changes through a callback.
    ''' </summary>
    Private Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(TableNameEditor))
    Private Shared ReadOnly TableNoProperty As DependencyProperty = DependencyProperty.Register("TableNo", GetType(Integer), GetType(TableNameEditor))
    Private Shared ReadOnly InGridProperty As DependencyProperty = DependencyProperty.Register("InGrid", GetType(Boolean), GetType(TableNameEditor), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf InGridChanged)))

    Public Sub New()
        InitializeComponent()
    End Sub


    Public Property Text As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Text"))
        End Set
    End Property

    Public Property TableNo As Integer
        Private Get
            Return CType(GetValue(TableNoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(TableNoProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TableNo"))
        End Set
    End Property

    Public Property InGrid As Boolean
        Get
            Return CType(GetValue(InGridProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(InGridProperty, value)
        End Set
    End Property

    Private Shared Sub InGridChanged(source As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim control As TableNameEditor = CType(source, TableNameEditor)
        ' Only True is handled. Setting InGrid back to False keeps the transparent, borderless
        ' look.
        If CType(e.NewValue, Boolean) Then
            control.TableNameTextBox.Background = Brushes.Transparent
            control.TableNameTextBox.BorderThickness = New Thickness(0)
        End If

    End Sub

    Private Sub TextOnLostFocus(sender As Object, e As RoutedEventArgs)
        Dim textBox As TextBox = CType(sender, TextBox)
        Dim tableName As String = Nothing
        ' A result of zero means the input did not resolve to a table. In that case the name
        ' lookup is skipped and the text stays as typed.
        TableNo = References.ReferenceManager.ObjectNoOfInputName(CALObject.ObjectType.Table, textBox.Text)
        If TableNo <> 0 Then
            tableName = References.ReferenceManager.GetObjectName(CALObject.ObjectType.Table, TableNo)
        End If
        ' The text is replaced only when a name is found. For example, input that resolves to
        ' table number n becomes the name stored for n, while unresolved input is left as typed.
        If Not IsNothing(tableName) Then
            textBox.Text = tableName
        End If
    End Sub
End Class
