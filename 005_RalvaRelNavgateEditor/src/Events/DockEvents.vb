' A shared event hub for the editor. Every event here is Shared, so code can raise or handle it
' without an instance. EnableHandlers hooks three events from the parsing and syntax-language
' layers and re-raises each one under the matching event here, so editor code only needs to
' subscribe to this class. The remaining events are raised through their Trigger methods, which
' pass the sender and arguments through unchanged. Raising an event that has no subscribers does
' nothing.
Imports RalvaRel.Navgate.CALSyntaxLanguage.Events
Imports RalvaRel.Navgate.Parsing.Events
Imports RalvaRel.Navgate.CALSyntaxLanguage


Namespace Events
    Public NotInheritable Class DockEvents
        ''' <summary>
        ''' Call this once at startup, before any forwarded event fires. Each call adds another
        ''' delegate, so calling it twice re-raises every forwarded event twice, and nothing here
        ''' removes the handlers.
        ''' </summary>
        Public Shared Sub EnableHandlers()
            AddHandler ParseEvents.InfoRequest, AddressOf InfoRequestHandler
            AddHandler ParseEvents.ProcessInfoRequestsEvent, AddressOf ProcessInfoRequestsHandler
            AddHandler SyntaxLanguageEvents.ToggleBreakpoint, AddressOf ToggleBreakpointHandler
        End Sub
        Public Shared Event InfoRequest(sender As Object, e As InfoRequestEventArgs)
        ''' <summary>
        ''' Forwards the original sender instead of this class, so subscribers still see the object
        ''' that raised ParseEvents.InfoRequest.
        ''' </summary>
        Public Shared Sub InfoRequestHandler(sender As Object, e As InfoRequestEventArgs)
            RaiseEvent InfoRequest(sender, e)
        End Sub
        Public Shared Event ProcessInfoRequests(sender As Object, e As EventArgs)
        Public Shared Sub ProcessInfoRequestsHandler(sender As Object, e As EventArgs)
            RaiseEvent ProcessInfoRequests(sender, e)
        End Sub
        Public Shared Event UpdateControls(sender As Object, e As UpdateControlsEventArgs)
        Public Shared Sub TriggerUpdateControls(sender As Object, e As UpdateControlsEventArgs)
            RaiseEvent UpdateControls(sender, e)
        End Sub
        Public Shared Event EscapePressed(sender As Object, e As EscapePressedEventArg)
        Public Shared Sub TriggerEscapePressed(sender As Object, e As EscapePressedEventArg)
            RaiseEvent EscapePressed(sender, e)
        End Sub
        Public Shared Event EditDocument(sender As Object, e As EditDocumentEventArgs)
        Public Shared Sub TriggerEditDocument(sender As Object, e As EditDocumentEventArgs)
            RaiseEvent EditDocument(sender, e)
        End Sub
        Public Shared Event DocumentLoaded(sender As Object, e As EventArgs)
        ''' <summary>
        ''' DocumentLoaded is declared with plain EventArgs, so subscribers receive the
        ''' EditDocumentEventArgs typed as EventArgs and must cast it to read its members.
        ''' </summary>
        Public Shared Sub TriggerDocumentLoaded(sender As Object, e As EditDocumentEventArgs)
            RaiseEvent DocumentLoaded(sender, e)
        End Sub
        Public Shared Event SaveDocument(sender As Object, e As SaveDocumentEventArgs)
        Public Shared Sub TriggerSaveDocument(sender As Object, e As SaveDocumentEventArgs)
            RaiseEvent SaveDocument(sender, e)
        End Sub
        Public Shared Event ToggleBreakpoint(sender As Object, e As ToggleBreakpointEventArgs)
        Public Shared Sub ToggleBreakpointHandler(sender As Object, e As ToggleBreakpointEventArgs)
            RaiseEvent ToggleBreakpoint(sender, e)
        End Sub
        Public Shared Event DockSiteLoaded(sender As Object, e As EventArgs)
        Public Shared Sub TriggerDockSiteLoaded(sender As Object, e As EventArgs)
            RaiseEvent DockSiteLoaded(sender, e)
        End Sub
        Public Shared Event ParseDataChanged(sender As Object, e As EventArgs)
        Public Shared Sub TriggerParseDataChanged(sender As Object, e As EventArgs)
            RaiseEvent ParseDataChanged(sender, e)
        End Sub
        Public Shared Event BubbleKeyStroke(sender As Object, e As BubbleKeyStrokeEventArgs)
        Public Shared Sub TriggerBubbleKeyStroke(sender As Object, e As BubbleKeyStrokeEventArgs)
            RaiseEvent BubbleKeyStroke(sender, e)
        End Sub


    End Class
End Namespace
