' Only mouse-down does any work. The other six notifications are empty, so those events pass
' through to the editor.
Imports ActiproSoftware.Windows.Controls.SyntaxEditor

''' <summary>
''' A left click in the indicator margin toggles the breakpoint of that line: it raises
''' SyntaxLanguageEvents.ToggleBreakpoint, which the host answers. With Shift held the breakpoint
''' is removed, otherwise added.
''' </summary>
Friend NotInheritable Class MouseInputSink
    Implements IEditorViewMouseInputEventSink

    Public Sub NotifyMouseDown(ByVal view As IEditorView, ByVal e As MouseButtonEventArgs) Implements IEditorViewMouseInputEventSink.NotifyMouseDown
        ' Right and middle clicks are left to the editor.
        If e.ChangedButton <> MouseButton.Left Then
            Return
        End If
        Dim hitTestResult As IHitTestResult = view.SyntaxEditor.HitTest(e.GetPosition(view.SyntaxEditor))
        ' Clicks in the text or in other margins fall through, because e.Handled stays False.
        If hitTestResult Is Nothing OrElse hitTestResult.Type <> HitTestResultType.ViewMargin OrElse hitTestResult.ViewMargin.Key <> Margins.EditorViewMarginKeys.Indicator Then
            Return
        End If

        Dim args As New Events.ToggleBreakpointEventArgs()
        ' The zero-based line index of the hit is passed on to the host as it is.
        args.LineNo = hitTestResult.Position.Line
        ' Modifiers is a flag set, so Ctrl+Shift also counts as Shift and removes the breakpoint.
        args.Add = (Keyboard.Modifiers And ModifierKeys.Shift) <> ModifierKeys.Shift
        Events.SyntaxLanguageEvents.TriggerToggleBreakpoint(view.SyntaxEditor, args)
        ' Marks the click handled so that the editor does not also process it.
        e.Handled = True
    End Sub

    Public Sub NotifyMouseUp(ByVal view As IEditorView, ByVal e As MouseButtonEventArgs) Implements IEditorViewMouseInputEventSink.NotifyMouseUp
    End Sub

    Public Sub NotifyMouseEnter(ByVal view As IEditorView, ByVal e As MouseEventArgs) Implements IEditorViewMouseInputEventSink.NotifyMouseEnter
    End Sub

    Public Sub NotifyMouseLeave(ByVal view As IEditorView, ByVal e As MouseEventArgs) Implements IEditorViewMouseInputEventSink.NotifyMouseLeave
    End Sub

    Public Sub NotifyMouseMove(ByVal view As IEditorView, ByVal e As MouseEventArgs) Implements IEditorViewMouseInputEventSink.NotifyMouseMove
    End Sub

    Public Sub NotifyMouseHover(ByVal view As IEditorView, ByVal e As RoutedEventArgs) Implements IEditorViewMouseInputEventSink.NotifyMouseHover
    End Sub

    Public Sub NotifyMouseWheel(ByVal view As IEditorView, ByVal e As MouseWheelEventArgs) Implements IEditorViewMouseInputEventSink.NotifyMouseWheel
    End Sub

End Class
