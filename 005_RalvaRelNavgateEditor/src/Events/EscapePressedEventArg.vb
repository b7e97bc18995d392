' Event data for EscapePressed, carrying an integer dock site id.
Namespace Events
    Public NotInheritable Class EscapePressedEventArg
        Inherits EventArgs
        Public Property DockSiteId As Integer
    End Class
End Namespace
