''' <summary>
''' Three ordered scan phases numbered from one, so zero matches none.
''' </summary>
Public Enum ScanPhase As Integer
    Initial = 1
    Active = 2
    Final = 3
End Enum
