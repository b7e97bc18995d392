' Event data passing the double-clicked object manager entry to OnDoubleClick subscribers.
Imports RalvaRel.Navgate.Editor.Classes

Namespace Events
    Public Class ObjectManagerWindowEventArgs
        Inherits EventArgs
        Public Property ObjectManagerToolWindowEntry As IObjectManagerToolWindowEntry
    End Class
End Namespace
