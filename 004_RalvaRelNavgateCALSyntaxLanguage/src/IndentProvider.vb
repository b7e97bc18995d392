#Region " Imports "

Imports ActiproSoftware.Windows.Controls.SyntaxEditor

#End Region

''' <summary>
''' Represents a class that can provide indenting at insert time for a specific language.
''' </summary>
Friend NotInheritable Class IndentProvider
    Implements ActiproSoftware.Windows.Controls.SyntaxEditor.IIndentProvider

End Class
