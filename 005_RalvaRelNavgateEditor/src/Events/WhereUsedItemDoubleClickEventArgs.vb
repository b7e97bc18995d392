' Event data carrying the FindReferenceItem of a double-clicked where-used entry.
Imports RalvaRel.Navgate.CALSyntaxLanguage

Namespace Events
    Public Class WhereUsedItemDoubleClickEventArgs
        Inherits EventArgs
        Public Property WhereUsedItem As FindReferenceItem
    End Class
End Namespace
