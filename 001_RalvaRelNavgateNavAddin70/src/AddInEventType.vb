Public Enum AddInEventType
    ''' <summary>
    ''' Starting at 1 leaves the default 0 unnamed.
    ''' </summary>
    AddinReady = 1        ' The add-in is ready to be used
    ''' <summary>
    ''' Later members number 2 to 10 by position.
    ''' </summary>
    DocumentLoaded        ' A new document has been loaded
    ProcessInfoRequest
    ProcessInfoRequests
    UpdateControls
    EditDocument
    SaveDocument
    ToggleBreakpoint
    BubbleKeyStroke
    Close
End Enum
