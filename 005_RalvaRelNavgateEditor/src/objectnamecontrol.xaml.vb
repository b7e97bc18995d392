' An editor that shows an object's name for a given object type and number. It also converts a
' typed name back into a number. ObjectType and ObjectNo are dependency properties, and their
' callbacks route through the CLR setters. Each setter calls FormatName, which asks
' ReferenceManager for the name and publishes ObjectName. When the text box loses focus, the typed
' text is resolved to a number and assigned to ObjectNo. That in turn replaces the text with the
' resolved name.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Threading
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.References

Public NotInheritable Class ObjectNameEditor
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' A plain field rather than a dependency property. Changes reach the view only through the
    ''' notification raised in FormatName.
    ''' </summary>
    Private _ObjectName As String


    ''' <summary>
    ''' The callback pushes binding changes through the ObjectNo setter, so a bound number also
    ''' refreshes the displayed name.
    ''' </summary>
    Private Shared ReadOnly ObjectNoProperty As DependencyProperty =
           DependencyProperty.Register("ObjectNo", GetType(Integer),
           GetType(ObjectNameEditor),
               New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf ObjectNoChanged)))

    Private Shared ReadOnly ObjectTypeProperty As DependencyProperty =
           DependencyProperty.Register("ObjectType", GetType(Integer),
           GetType(ObjectNameEditor),
               New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf ObjectTypeChanged)))

    Private Shared ReadOnly InGridProperty As DependencyProperty =
           DependencyProperty.Register("InGrid", GetType(Boolean), GetType(ObjectNameEditor),
               New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf InGridChanged)))

    Public Property ObjectName As String
        Get
            return _ObjectName
        End Get
        Set(value As String)
            _ObjectName = value
        End Set
    End Property


    ''' <summary>
    ''' The getter is private; outside code only sets the number and reads the name. Both ObjectNo
    ''' and ObjectType must be current before a name lookup gives the intended result.
    ''' </summary>
    Public Property ObjectNo As Integer
        Private Get
            Return Me.GetValue(ObjectNoProperty)
        End Get
        Set(value As Integer)
            Me.SetValue(ObjectNoProperty, value)
            ' When the value comes from the CLR setter, the callback re-enters this setter. So
            ' FormatName can run twice for one assignment, with the same result.
            FormatName
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ObjectNo"))
        End Set
    End Property

    ''' <summary>
    ''' Unlike ObjectNo, this raises no notification of its own and only refreshes the displayed
    ''' name.
    ''' </summary>
    Public Property ObjectType As Integer
        Private Get
            Return Me.GetValue(ObjectTypeProperty)
        End Get
        Set(value As Integer)
            Me.SetValue(ObjectTypeProperty, value)
            FormatName
        End Set
    End Property

    ''' <summary>
    ''' Looks up the name for the current type and number.
    ''' </summary>
    Private Sub FormatName
        Dim foundName As String = ReferenceManager.GetObjectName(ObjectType, ObjectNo)
        ' An empty or missing lookup result keeps the previous name. Unknown numbers never blank
        ' the display.
        If Not String.IsNullOrEmpty(foundName) Then
            Me.ObjectName = foundName
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ObjectName"))
        End If
    End Sub

    Public Property InGrid As Boolean
        Get
            Return Me.GetValue(InGridProperty)
        End Get
        Set(value As Boolean)
            Me.SetValue(InGridProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Only a change to True restyles the text box; switching back to False does not restore the
    ''' border or background.
    ''' </summary>
    Private Shared Sub InGridChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim control As ObjectNameEditor = CType(d, ObjectNameEditor)
        Dim newInGrid As Boolean = CType(e.NewValue, Boolean)
        If (newInGrid) Then
            control.ObjectNameTextBox.Background = System.Windows.Media.Brushes.Transparent
            control.ObjectNameTextBox.BorderThickness = New System.Windows.Thickness(0D)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the typed name within the current ObjectType. The resulting ObjectNo assignment
    ''' triggers FormatName, which rewrites the box with the found name.
    ''' </summary>
    Private Sub TextOnLostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim inputBox As TextBox = CType(sender, TextBox)
        ObjectNo = ReferenceManager.ObjectNoOfInputName(ObjectType, inputBox.Text)
    End Sub

    ''' <summary>
    ''' Routes binding-driven type changes through the setter so that FormatName runs. The nested
    ''' SetValue sees an unchanged value and does not call back again.
    ''' </summary>
    Private Shared Sub ObjectTypeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim control As ObjectNameEditor = CType(d, ObjectNameEditor)
        control.ObjectType = CType(e.NewValue, Integer)
    End Sub

    ''' <summary>
    ''' Same re-entry as for ObjectType, so a bound number change refreshes ObjectName and raises
    ''' both notifications.
    ''' </summary>
    Private Shared Sub ObjectNoChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim control As ObjectNameEditor = CType(d, ObjectNameEditor)
        control.ObjectNo = CType(e.NewValue, Integer)
    End Sub

    
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
