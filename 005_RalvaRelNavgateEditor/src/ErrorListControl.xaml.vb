' Shows the parse errors that belong to one dock site and reports which one the user
' double-clicks. A caller sets DockSiteId, then passes the full error set to RefreshItemsSource.
' That method keeps only the errors whose DockSiteId matches and raises PropertyChanged for
' ItemsSource so bindings pick up the new collection. A double-click on the list goes through a
' dispatcher that, depending on Parsing.Settings.ErrorHandling, either turns exceptions into a
' beep or lets them propagate. It then raises OnDoubleClick with the selected error.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports RalvaRel.Navgate.Editor.Events
Imports System.Collections.ObjectModel

Public NotInheritable Class ParseErrorListPanel
    Implements INotifyPropertyChanged

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Registered as a WPF dependency property so DockSiteId can be set from XAML or a binding;
    ''' with no metadata given it defaults to 0.
    ''' </summary>
    Public Shared ReadOnly DockSiteIdProperty As DependencyProperty = DependencyProperty.Register("DockSiteId", GetType(Integer), GetType(ParseErrorListPanel))

    Public Event OnDoubleClick(ByVal sender As Object, ByVal e As ErrorMessageDoubleClickEventArgs)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Plain property with no change notification of its own; RefreshItemsSource raises the
    ''' notification after replacing it.
    ''' </summary>
    Public Property ItemsSource As ObservableCollection(Of CALSyntaxLanguage.Actipro.CALParseError)
        Get
            Return Me._ItemsSource
        End Get
        Set(value As ObservableCollection(Of CALSyntaxLanguage.Actipro.CALParseError))
            Me._ItemsSource = value
        End Set
    End Property
    Private _ItemsSource As ObservableCollection(Of CALSyntaxLanguage.Actipro.CALParseError)

    ''' <summary>
    ''' The getter is private, so outside code can assign the site but only this class reads it back
    ''' for filtering.
    ''' </summary>
    Public Property DockSiteId As Integer
        Private Get
            Return DirectCast(Me.GetValue(DockSiteIdProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(DockSiteIdProperty, value)
        End Set
    End Property

    Private Sub ParseErrorsChanged()

        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ParseErrors"))

    End Sub

    Public Sub RefreshItemsSource(ByVal parseErrors As IEnumerable(Of RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALParseError))

        ' A new collection is built on every refresh instead of clearing the old one, so a Nothing
        ' parseErrors leaves an empty list. Example: with DockSiteId 2 and errors on sites 1, 2
        ' and 2, the list ends up holding the two site-2 errors.
        Dim errors As New ObservableCollection(Of CALSyntaxLanguage.Actipro.CALParseError)

        If Not parseErrors Is Nothing Then

            For Each parseError In parseErrors
                If Me.DockSiteId = parseError.DockSiteId Then
                    errors.Add(parseError)
                End If
            Next

        End If

        Me.ItemsSource = errors

        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("ItemsSource"))

    End Sub

    ''' <summary>
    ''' Wired to the list's double-click; the setting decides whether failures are absorbed here or
    ''' surface to the caller.
    ''' </summary>
    Private Sub ErrorListView_OnMouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Parsing.Settings.ErrorHandling Then
            SafeErrorListView_OnMouseDoubleClick(sender, e)
        Else
            UnsafeErrorListView_OnMouseDoubleClick(sender, e)
        End If
    End Sub

    Private Sub SafeErrorListView_OnMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Try
            UnsafeErrorListView_OnMouseDoubleClick(sender, e)
        Catch ex As Exception
            ' Any exception from the handler is reduced to a system beep; nothing is recorded.
            Beep()
        End Try
    End Sub

    Private Sub UnsafeErrorListView_OnMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' Sender must be a ListBox, or CType throws. Double-clicking with no CALParseError
        ' selected leaves errorMessage Nothing, and no event fires.
        Dim errorList As ListBox = CType(sender, ListBox)
        Dim errorMessage = TryCast(errorList.SelectedItem, CALSyntaxLanguage.Actipro.CALParseError)

        If Not errorMessage Is Nothing Then

            Dim args As New ErrorMessageDoubleClickEventArgs
            args.ErrorMessage = errorMessage
            RaiseEvent OnDoubleClick(Me, args)

        End If

    End Sub

End Class
