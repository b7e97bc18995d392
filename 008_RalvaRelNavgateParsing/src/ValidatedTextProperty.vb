' A property whose text is valid only when it is absent or parses as an Integer. ErrorMessage
' supplies the message for a failed check.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class ValidatedTextProperty
    Inherits PropertyBase

#Region " METHODS "

    Protected Overrides Function Valid() As Boolean

        If Text Is Nothing Then
            Return True
        End If

        Dim value As Integer = 0
        ' Fractions and values outside the Integer range fail TryParse and so are invalid.
        Return Integer.TryParse(Text, value)

    End Function

    Friend Overrides ReadOnly Property ErrorMessage() As String
        Get
            Return StaticInitializer.awo("vQKZXZM" & ChrW(&H1F) & "ZGOZ\KZ[" & ChrW(&H11))
        End Get
    End Property

#End Region

End Class
