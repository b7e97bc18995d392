' Event data pairing a CALEditor with the Actipro EditorSearchMode for opening a search control.
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives
Imports RalvaRel.Navgate.CALSyntaxLanguage

Namespace Events
    Public Class OpenSearchControlEventArgs
        Inherits EventArgs
        Public Property CALEditor As CALEditor
        Public Property SearchMode As EditorSearchMode
    End Class
End Namespace
