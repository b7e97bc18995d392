''' <summary>
''' Assigns explicit values one to ten to each kind of add-in event.
''' </summary>
Public Enum AddInEventType
    AddinReady = 1
    DocumentLoaded = 2
    ProcessInfoRequest = 3
    ProcessInfoRequests = 4
    UpdateControls = 5
    EditDocument = 6
    SaveDocument = 7
    ToggleBreakpoint = 8
    BubbleKeyStroke = 9
    Close = 10
End Enum
