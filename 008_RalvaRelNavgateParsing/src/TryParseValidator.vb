' Accepts text that Integer.TryParse can read as an Int32, such as "12" but not "1.5" or "";
' Nothing counts as valid.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class TryParseValidator

	Inherits PropertyBase

	Protected Overrides Function Valid() As Boolean

		If IsNothing(Text) Then
			Return True
		End If

		Dim value As Int32 = 0
		Return Integer.TryParse(Text, value)

	End Function

	Friend Overrides ReadOnly Property ErrorMessage As String

		Get

			Return "vQKZXZM" & ChrW(31) & "ZGOZ\KZ[" & ChrW(17)

		End Get

	End Property

End Class
