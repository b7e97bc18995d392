' Wraps the editor's search view as a panel bound to one SyntaxEditor. The target editor, search
' mode and search options are exposed as dependency properties that also raise PropertyChanged.
' Ctrl+F and Ctrl+H switch the panel between search and replace through SearchControlChangeMode
' commands. The hosting tool window is told to close on Escape, or to resize on request, through
' the two events.
Imports System.ComponentModel
Imports System.Windows
Imports ActiproSoftware.Windows.Controls.SyntaxEditor
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation

Partial Public NotInheritable Class SearchPanel
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Public Event CloseSearchToolWindow(sender As Object, e As System.EventArgs)
    Public Event ResizeSearchToolWindow(sender As Object, e As System.EventArgs)

    ''' <summary>
    ''' Registered under the name MySyntaxEditor to match the CLR property that wraps it, despite
    ''' the field's own name.
    ''' </summary>
    Private Shared ReadOnly CALEditorProperty As DependencyProperty = DependencyProperty.Register("MySyntaxEditor", GetType(SyntaxEditor), GetType(SearchPanel))

    ''' <summary>
    ''' Escape is marked handled before the close event is raised so it does not bubble further. The
    ''' event's sender is the search control, not this panel.
    ''' </summary>
    Private Sub SearchControl_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles SearchControl.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            e.Handled = True

            RaiseEvent CloseSearchToolWindow(sender, e)
        End If
    End Sub

    Public Property MySyntaxEditor() As ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor
        Get
            Return CType(Me.GetValue(CALEditorProperty), SyntaxEditor)
        End Get
        Set(value As ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor)
            Me.SetValue(CALEditorProperty, value)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("MySyntaxEditor"))
        End Set
    End Property

    Private Shared ReadOnly SearchModeProperty As DependencyProperty = DependencyProperty.Register("SearchMode", GetType(EditorSearchMode), GetType(SearchPanel))
    Public Property SearchMode() As ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives.EditorSearchMode
        Get
            Return CType(Me.GetValue(SearchModeProperty), EditorSearchMode)
        End Get
        Set(value As EditorSearchMode)
            Me.SetValue(SearchModeProperty, value)
            ' Only this CLR setter keeps IsReplaceVisible in step with the mode; a value set
            ' straight through SetValue or a binding skips it.
            Me.SearchView.IsReplaceVisible = (value = EditorSearchMode.Replace)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SearchMode"))
        End Set
    End Property

    Private Shared ReadOnly EditorSearchOptionsProperty As DependencyProperty = DependencyProperty.Register("EditorSearchOptions", GetType(EditorSearchOptions), GetType(SearchPanel))
    Public Property EditorSearchOptions() As ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation.EditorSearchOptions
        Get
            Return CType(Me.GetValue(EditorSearchOptionsProperty), EditorSearchOptions)
        End Get
        Set(value As EditorSearchOptions)
            Me.SetValue(EditorSearchOptionsProperty, value)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("EditorSearchOptions"))
        End Set
    End Property

    ''' <summary>
    ''' Each command is built with this panel and the mode it switches to. Field initializers run
    ''' before the constructor body, so both commands exist when the key bindings are added.
    ''' </summary>
    Private ReadOnly _commandOpenSearchControl As New SearchControlChangeMode(Me, EditorSearchMode.Search)

    Private ReadOnly _commandOpenReplaceControl As New SearchControlChangeMode(Me, EditorSearchMode.Replace)

    Public Sub New()

        ' This call is required by the InitializeComponent method.
        InitializeComponent()

        ' Insert code required on object creation below this point.
        InputBindings.Add(New System.Windows.Input.KeyBinding(_commandOpenSearchControl, System.Windows.Input.Key.F, System.Windows.Input.ModifierKeys.Control))
        InputBindings.Add(New System.Windows.Input.KeyBinding(_commandOpenReplaceControl, System.Windows.Input.Key.H, System.Windows.Input.ModifierKeys.Control))

    End Sub

    Public Sub TriggerResizeSearchToolWindow()
        ' The event argument is Nothing, so handlers must not read from it.
        RaiseEvent ResizeSearchToolWindow(Me, Nothing)
    End Sub
End Class
