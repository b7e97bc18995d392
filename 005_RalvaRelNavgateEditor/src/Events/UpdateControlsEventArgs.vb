Namespace Events
    ''' <summary>
    ''' Editor state for refreshing toolbars; DockSiteId says which dock site sent it.
    ''' </summary>
    Public NotInheritable Class UpdateControlsEventArgs
        Inherits EventArgs
        Public Property ActiveModified As Boolean
        Public Property AnyModified As Boolean
        Public Property BookmarksPresent As Boolean
        Public Property DocumentEditable As Boolean
        Public Property DockSiteId As Integer
    End Class
End Namespace
