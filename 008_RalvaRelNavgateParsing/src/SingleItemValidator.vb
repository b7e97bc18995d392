' Accepts text of exactly one character; Nothing is valid, while an empty or longer string is not.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class SingleItemValidator

	Inherits PropertyBase

	Protected Overrides Function Valid() As Boolean

		If IsNothing(Text) Then
			Return True
		End If

		Return Len(Text) = 1

	End Function

	Friend Overrides ReadOnly Property ErrorMessage As String

		Get

			Return "|W^M^\KZM" & ChrW(31) & "ZGOZ\KZ[" & ChrW(17)

		End Get

	End Property

End Class
