' Accepts an empty value, an integer from 0 to 400000, or one of two fixed words.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class ValueLimitProperty
    Inherits PropertyBase

    Protected Overrides Function Valid() As Boolean
        Dim Value As Int32
        If IsNothing(Text) Then
            Return True
        End If
        If Integer.TryParse(Text, Value) Then
            ' Both bounds are inclusive, so 400000 passes and 400001 or -1 fails.
            Return Value >= 0 And (Value > 400000) = False
        End If
        Return Text = "VQYVQVKZ" Or Text = "[ZY^JSK"
    End Function

    Friend Overrides ReadOnly Property ErrorMessage() As String
        Get
            Return ""
        End Get
    End Property
End Class
