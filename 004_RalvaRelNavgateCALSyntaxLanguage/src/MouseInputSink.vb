Imports ActiproSoftware.Windows.Controls.SyntaxEditor

Friend NotInheritable Class MouseInputSink
    Implements IEditorViewMouseInputEventSink

End Class
