' Hosts the property grid PropGrid for a PropertyGridItems set and routes the grid's show-dialog
' command to the item it was raised for. The grid is refreshed only when the set's string form
' changes or its snapshot version moves on. Two version counters cooperate: PropertiesChanged
' records the incoming snapshot version, Refresh records the version last shown, and GotFocus
' refreshes when they differ. A refresh skipped while items change is therefore caught up once the
' control takes focus. Combined and ShowType are also exposed as exclusive Boolean views for
' radio-style binding.
Imports System.ComponentModel
Imports System.Windows
Imports RalvaRel.Navgate.Editor.Properties
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports ActiproSoftware.Windows.Controls.PropertyGrid.Primitives
Imports System.Windows.Markup
Imports System.Windows.Controls

Partial Public NotInheritable Class PropertyGridPanel
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' String form of PropertyGridItems at the last refresh; while ToString keeps returning the
    ''' same text, no refresh is triggered by content.
    ''' </summary>
    Private _prevGridToString As String

    ''' <summary>
    ''' Snapshot version number that was current at the last Refresh.
    ''' </summary>
    Private _SnapShotVersion As Int32
    Private Property SnapShotVersion() As Int32
        Get
            Return _SnapShotVersion
        End Get
        Set(value As Int32)
            _SnapShotVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Latest snapshot version seen in PropertiesChanged; it differs from SnapShotVersion while a
    ''' refresh is pending.
    ''' </summary>
    Private _NewSnapShotVersion As Int32
    Private Property NewSnapShotVersion() As Int32
        Get
            Return _NewSnapShotVersion
        End Get
        Set(value As Int32)
            _NewSnapShotVersion = value
        End Set
    End Property

    Private _propertyGridItems As PropertyGridItems

    Public Sub New()
        ' This call is required by the InitializeComponent method.
        InitializeComponent()

        ' The binding is registered at class level, so it covers every PropertyGridPanel; the
        ' handlers are Shared and work only from the command arguments.
        System.Windows.Input.CommandManager.RegisterClassCommandBinding(GetType(PropertyGridPanel), _
                                                                        New System.Windows.Input.CommandBinding(ActiproSoftware.Windows.Controls.PropertyGrid.PropertyGrid.ShowPropertyDialogCommand, _
                                                                                AddressOf PropertyOnDialog, _
                                                                                AddressOf PropertyOnDialogEnabled))
        ' Insert code required on object creation below this point.
    End Sub
    Private Sub PropertyGridControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Each value is first set to something else so the dependency property really changes and
        ' its callbacks fire. The panel ends up not combined and showing all properties.
        Combined = True
        Combined = False
        ShowType = PropertyItemsShowType.Filled
        ShowType = PropertyItemsShowType.All
    End Sub
    Public Property PropertyGridItems() As PropertyGridItems
        Get
            Return _propertyGridItems
        End Get
        Set(value As PropertyGridItems)
            _propertyGridItems = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("PropertyGridItems"))
            PropertiesChanged()
        End Set
    End Property
    ''' <summary>
    ''' PropertyGridItems must not be Nothing here, since ToString is called on it unconditionally.
    ''' Worked case: with the text unchanged, a snapshot going from version 1 to 2 refreshes at
    ''' once. Going from 2 to 3 does not, but leaves NewSnapShotVersion 3 against SnapShotVersion 2,
    ''' so the next GotFocus refreshes. _prevGridToString is only updated when a refresh happens.
    ''' </summary>
    Private Sub PropertiesChanged()
        Dim currentPropGridItemPropertyList As String = PropertyGridItems.ToString()
        If Not (PropertyGridItems.Snapshot Is Nothing) Then
            NewSnapShotVersion = PropertyGridItems.Snapshot.Version.Number
        End If
        If Not currentPropGridItemPropertyList = _prevGridToString OrElse (NewSnapShotVersion = 2 And SnapShotVersion = 1) Then
            Refresh()
            _prevGridToString = currentPropGridItemPropertyList
        End If
    End Sub

#Region "Combined Property"
    Public Shared ReadOnly CombinedProperty As DependencyProperty = DependencyProperty.Register("Combined", GetType(Boolean), GetType(PropertyGridPanel), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnCombinedChanged)))
    ''' <summary>
    ''' Write-only setter: read the state through CombinedChecked or NotCombinedChecked, which it
    ''' notifies directly in addition to the dependency-property callback.
    ''' </summary>
    Public WriteOnly Property Combined() As Boolean
        Set(value As Boolean)
            Me.SetValue(CombinedProperty, value)
            RefreshCombined()
        End Set
    End Property
    Private Sub RefreshCombined()
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("CombinedChecked"))
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("NotCombinedChecked"))
    End Sub
    Private Shared Sub OnCombinedChanged(source As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim propertyGridControl As PropertyGridPanel = CType(source, PropertyGridPanel)
        propertyGridControl.RefreshCombined()
    End Sub
    ''' <summary>
    ''' Setting False is ignored so that a radio button being unchecked cannot flip the value; only
    ''' the one being checked writes. For example, NotCombinedChecked = True stores Combined =
    ''' False.
    ''' </summary>
    Public Property CombinedChecked() As Boolean
        Get
            Return DirectCast(Me.GetValue(CombinedProperty), Boolean)
        End Get
        Set(value As Boolean)
            If value Then Me.Combined = value
        End Set
    End Property
    Public Property NotCombinedChecked() As Boolean
        Get
            Return Not DirectCast(Me.GetValue(CombinedProperty), Boolean)
        End Get
        Set(value As Boolean)
            If value Then Me.Combined = Not value
        End Set
    End Property
#End Region
#Region "Show Type Property"
    Public Shared ReadOnly ShowTypeProperty As DependencyProperty = DependencyProperty.Register("ShowType", GetType(PropertyItemsShowType), GetType(PropertyGridPanel), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnShowTypeChanged)))
    Public WriteOnly Property ShowType() As PropertyItemsShowType
        Set(value As PropertyItemsShowType)
            Me.SetValue(ShowTypeProperty, value)
            RefreshShowType()
        End Set
    End Property
    ''' <summary>
    ''' As with the combined pair, each ShowX setter acts only on True, and each getter compares the
    ''' stored ShowType against a single value.
    ''' </summary>
    Public Property ShowAll() As Boolean
        Get
            Return DirectCast(Me.GetValue(ShowTypeProperty), PropertyItemsShowType) = PropertyItemsShowType.All
        End Get
        Set(value As Boolean)
            If value Then Me.ShowType = PropertyItemsShowType.All
        End Set
    End Property
    Public Property ShowMostUsed() As Boolean
        Get
            Return DirectCast(Me.GetValue(ShowTypeProperty), PropertyItemsShowType) = PropertyItemsShowType.MostUsed
        End Get
        Set(value As Boolean)
            If value Then Me.ShowType = PropertyItemsShowType.MostUsed
        End Set
    End Property
    Public Property ShowFilled() As Boolean
        Get
            Return DirectCast(Me.GetValue(ShowTypeProperty), PropertyItemsShowType) = PropertyItemsShowType.Filled
        End Get
        Set(value As Boolean)
            If value Then Me.ShowType = PropertyItemsShowType.Filled
        End Set
    End Property

    Private Sub RefreshShowType()
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ShowAll"))
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ShowMostUsed"))
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ShowFilled"))
    End Sub

    Private Shared Sub OnShowTypeChanged(source As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim propertyGridControl As PropertyGridPanel = CType(source, PropertyGridPanel)
        propertyGridControl.RefreshShowType()
    End Sub
#End Region
    ''' <summary>
    ''' Settings.ErrorHandling picks between letting exceptions from the dialog propagate and
    ''' swallowing them with a beep.
    ''' </summary>
    Private Shared Sub PropertyOnDialog(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        If Settings.ErrorHandling Then
            SafePropertyOnDialog(sender, e)
        Else
            UnsafePropertyOnDialog(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' An exception skips the e.Handled assignment in UnsafePropertyOnDialog, so the command stays
    ''' unhandled in that case.
    ''' </summary>
    Private Shared Sub SafePropertyOnDialog(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Try
            UnsafePropertyOnDialog(sender, e)
        Catch ex As Exception
            Beep()
        End Try
    End Sub
    Private Shared Sub UnsafePropertyOnDialog(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' OnDialog is called only for an exact PropertyGridDataAccessorItem whose DataContext is
        ' exactly a PropertyGridItemProperty. Any other parameter, including Nothing, is ignored
        ' but still marked handled.
        If Not IsNothing(e.Parameter) Then
            If e.Parameter.GetType Is GetType(PropertyGridDataAccessorItem) Then
                Dim propGridDataAccessorItem As PropertyGridDataAccessorItem
                propGridDataAccessorItem = e.Parameter
                If propGridDataAccessorItem.DataContext.GetType Is GetType(PropertyGridItemProperty) Then
                    Dim propertyGridItemProperty = CType(propGridDataAccessorItem.DataContext, PropertyGridItemProperty)
                    propertyGridItemProperty.OnDialog()
                End If
            End If
        End If
        e.Handled = True
    End Sub
    Private Shared Sub PropertyOnDialogEnabled(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)

        ' The command is always enabled; whether a dialog appears depends only on the parameter
        ' checks in UnsafePropertyOnDialog.
        e.CanExecute = True
        e.Handled = True
    End Sub
    Private Sub Refresh()
        PropGrid.Refresh()
        ' Recording the shown version here is what stops GotFocus from refreshing again.
        SnapShotVersion = NewSnapShotVersion
    End Sub
    Private Sub PropertyGridControl_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles PropertyGridControl.GotFocus
        If Not SnapShotVersion = NewSnapShotVersion Then
            Refresh()
        End If
    End Sub
    Public Shared ReadOnly Property VersionText As String
        Get
            Dim version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()
            While Right(version, 2) = ".0"
                version = Mid(version, 1, version.Length - 2)
            End While
            Return $"v{version}"
        End Get
    End Property

End Class
