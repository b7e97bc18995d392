''' <summary>
''' Sealed public class with only an empty public constructor.
''' </summary>
Public NotInheritable Class UnusedStartup
    Public Sub New()
    End Sub
End Class
