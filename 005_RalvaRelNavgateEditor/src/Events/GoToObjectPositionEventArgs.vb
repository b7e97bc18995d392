' Event data holding an ObjectPosition plus a SaveToHistory flag for a navigation request.
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace Events
    Public Class GoToObjectPositionEventArgs
        Inherits EventArgs
        Public Property ObjectPosition As ObjectPosition
        Public Property SaveToHistory As Boolean
    End Class
End Namespace
