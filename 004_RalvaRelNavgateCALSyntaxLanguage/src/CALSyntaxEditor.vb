''' <summary>
''' The C/AL editor control hosted by the editor window's XAML. It is the SyntaxEditor itself; the
''' language and the document are set by the window.
''' </summary>
Public Class CALSyntaxEditor
    Inherits ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor

End Class
