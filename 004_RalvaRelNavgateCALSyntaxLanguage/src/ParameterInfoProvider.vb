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

End Class
