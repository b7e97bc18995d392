' Enumerates event kinds as fixed integers from 1 to 10.
Imports Microsoft.Dynamics.Framework.UI.Extensibility
Imports Microsoft.Dynamics.Framework.UI.Extensibility.ClientExtensions
Imports RalvaRel.Navgate

Public Enum AddInEventType

    ''' <summary>
    ''' Numbering starts at 1, so a default value of 0 names no member.
    ''' </summary>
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
