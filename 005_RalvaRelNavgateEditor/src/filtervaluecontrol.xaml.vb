' An editor for a filter's value text. When the filter type is Field, it turns what the user typed
' into a field name. The FilterType and TableNo dependency properties supply the context. The
' lost-focus handler uses them to ask ReferenceManager for the matching field of that table.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.References


Public NotInheritable Class FilterValueEditor
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Shared ReadOnly FilterTypeProperty As DependencyProperty = DependencyProperty.Register("FilterType", GetType(FilterType), GetType(FilterValueEditor))

    Private Shared ReadOnly TableNoProperty As DependencyProperty = DependencyProperty.Register("TableNo", GetType(Integer), GetType(FilterValueEditor))

    Private Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(FilterValueEditor))

    ''' <summary>
    ''' This is write-only from outside the class; it is read only by the lost-focus handler.
    ''' </summary>
    Public Property FilterType As FilterType
        Private Get
            Return Me.GetValue(FilterTypeProperty)
        End Get
        Set(value As FilterType)
            Me.SetValue(FilterTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Selects the table whose fields are searched when a typed field name is resolved.
    ''' </summary>
    Public Property TableNo As Integer
        Private Get
            Return Me.GetValue(TableNoProperty)
        End Get
        Set(value As Integer)
            Me.SetValue(TableNoProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Raises PropertyChanged only when assigned through this wrapper. Binding updates go straight
    ''' to the dependency property and skip this notification.
    ''' </summary>
    Public Property Text() As String
        Get
            Return Me.GetValue(TextProperty)
        End Get
        Set(value As String)
            Me.SetValue(TextProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Text"))
        End Set
    End Property

    ''' <summary>
    ''' Normalises the typed text once editing ends, not on every keystroke.
    ''' </summary>
    Private Sub TextOnLostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim inputBox As TextBox = CType(sender, TextBox)
        ' For any filter type other than Field, the text is left exactly as typed.
        If FilterType = FilterType.Field Then
            Dim fieldName As String = ReferenceManager.FieldNameOfInputName(TableNo, inputBox.Text)
            ' When the lookup returns Nothing, the user's text stays unchanged rather than being
            ' cleared.
            If fieldName IsNot Nothing Then
                inputBox.Text = fieldName
            End If
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
