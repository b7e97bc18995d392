Imports ActiproSoftware.Text
Imports ActiproSoftware.Windows.Controls.SyntaxEditor
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation

''' <summary>
''' The quick-info service: shows QuickInfo's text for the entity under the mouse or caret.
''' </summary>
Friend NotInheritable Class CALQuickInfoProvider
    Inherits QuickInfoProviderBase

    ''' <summary>The contexts that GetContext gives: snapshot offsets.</summary>
    Protected Overrides ReadOnly Property ContextTypes As IEnumerable(Of Type)
        Get
            Return {GetType(TextSnapshotOffset)}
        End Get
    End Property

    ''' <summary>The mouse over a character of the text asks for the quick info of its offset.</summary>
    Public Overrides Function GetContext(ByVal hitTestResult As IHitTestResult) As Object
        If hitTestResult.Type <> HitTestResultType.ViewTextAreaOverCharacter Then
            Return Nothing
        End If
        Return Me.GetContext(hitTestResult.View, hitTestResult.Offset)
    End Function

    Public Overrides Function GetContext(ByVal view As IEditorView, ByVal offset As Integer) As Object
        Return New TextSnapshotOffset(view.CurrentSnapshot, offset)
    End Function

    Protected Overrides Function RequestSession(ByVal view As IEditorView, ByVal context As Object) As Boolean
        Dim snapshotOffset As TextSnapshotOffset = CType(context, TextSnapshotOffset)
        Dim text As String = QuickInfo.GetQuickInfo(snapshotOffset.Snapshot, snapshotOffset.Offset)
        If text Is Nothing Then
            Return False
        End If

        Dim session As New QuickInfoSession()
        session.Context = context
        session.Content = New HtmlContentProvider(text).GetContent()
        session.Open(view, New TextRange(snapshotOffset.Offset, snapshotOffset.Offset))
        Return True
    End Function

End Class
