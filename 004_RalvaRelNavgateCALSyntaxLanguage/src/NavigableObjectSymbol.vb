Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports ActiproSoftware.Text

''' <summary>
''' Represents a navigable code symbol.
''' </summary>
Friend NotInheritable Class NavigableObjectSymbol
    Inherits NavigableSymbol

#Region " Fields "

    Private objectNode As ObjectNodeBase
    Private isDeclaration As Boolean
    Private symbolImage As ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.CommonImage
    Private description As String

#End Region

End Class
