' Collects generated code text in a StringBuilder, with an AddSpaces flag that defaults to True;
' ToString returns the collected text.
Imports System.Text

Namespace Conversion

Public NotInheritable Class CodeBuilder

    ''' <summary>
    ''' The setter lets callers swap in another builder; ToString reads whichever one is current.
    ''' </summary>
    Public Property Code As StringBuilder = New StringBuilder

    Public Property AddSpaces As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(ByVal addSpaces As Boolean)
        Me.AddSpaces = addSpaces
    End Sub

    Public Overrides Function ToString() As String
        Return Me.Code.ToString()
    End Function

End Class

End Namespace
