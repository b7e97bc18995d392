#Region " Namespaces "

Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt

#End Region

''' <summary>
''' Represents a definition provider that can provide navigable code symbols for a specific language.
''' </summary>
Friend NotInheritable Class NavigableSymbolProvider
    Implements INavigableSymbolProvider

End Class
