#Region " Namespaces "

Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
Imports ActiproSoftware.Windows.Controls.SyntaxEditor

#End Region

''' <summary>
''' Represents a class that can provide parameter info for a specific language.
''' </summary>
Friend NotInheritable Class ParameterInfoProvider
    Inherits ParameterInfoProviderBase
    Implements IEditorDocumentTextChangeEventSink
    Implements IEditorViewSelectionChangeEventSink

    Private _session As ParameterInfoSession

    ''' <summary>
    ''' Opens parameter info for the function call around the caret, from the function name to
    ''' the caret.
    ''' </summary>
    Public Overrides Function RequestSession(ByVal view As IEditorView) As Boolean
        Dim functionOffset As Integer = 0
        Dim session As ParameterInfoSession = ParameterInfo.GetParameterInfo(view.CurrentSnapshot, view.Selection.StartOffset, functionOffset)
        If session Is Nothing Then
            Return False
        End If
        session.Open(view, New TextRange(functionOffset, view.Selection.StartOffset))
        _session = session
        Return True
    End Function

    ''' <summary>
    ''' Typing an opening parenthesis or an argument separator opens (or refreshes) the session.
    ''' </summary>
    Public Sub NotifyDocumentTextChanged(ByVal editor As SyntaxEditor, ByVal e As EditorSnapshotChangedEventArgs) Implements IEditorDocumentTextChangeEventSink.NotifyDocumentTextChanged
        If e.TypedText = "(" OrElse e.TypedText = "," Then
            CloseSession()
            RequestSession(editor.ActiveView)
        End If
    End Sub

    Public Sub NotifyDocumentTextChanging(ByVal editor As SyntaxEditor, ByVal e As EditorSnapshotChangingEventArgs) Implements IEditorDocumentTextChangeEventSink.NotifyDocumentTextChanging
    End Sub

    ''' <summary>
    ''' When the caret moves, an open session is replaced by the one for the new caret position,
    ''' or closed when the caret left the call.
    ''' </summary>
    Public Sub NotifySelectionChanged(ByVal view As IEditorView, ByVal e As EditorViewSelectionEventArgs) Implements IEditorViewSelectionChangeEventSink.NotifySelectionChanged
        If _session Is Nothing Then
            Return
        End If
        CloseSession()
        RequestSession(view)
    End Sub

    Private Sub CloseSession()
        If _session IsNot Nothing Then
            _session.Close(True)
            _session = Nothing
        End If
    End Sub

End Class
