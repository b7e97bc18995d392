''' <summary>
''' Empty Friend module, visible only within its own assembly.
''' </summary>
Friend Module UnusedHelpers
End Module
