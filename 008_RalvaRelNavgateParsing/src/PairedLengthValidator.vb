' Accepts text made of character pairs in which the first character does not sort after the
' second; Nothing counts as valid.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class PairedLengthValidator

	Inherits PropertyBase

	Protected Overrides Function Valid() As Boolean

		If IsNothing(Text) Then
			Return True
		End If

		' Odd lengths fail at once, and empty text passes because the loop never runs. For
		' example, "AZBB" passes and "ZA" fails.
		If Len(Text) Mod 2 = 1 Then
			Return False
		End If

		For i As Int32 = 1 To Len(Text) Step 2

			If Mid(Text, i, 1) > Mid(Text, i + 1, 1) Then
				Return False
			End If

		Next

		Return True

	End Function

	Friend Overrides ReadOnly Property ErrorMessage As String

		Get

			Return "rJLK" & ChrW(31) & "]Z" & ChrW(31) & "^" & ChrW(31) & "O^VM" & ChrW(31) & "PY" & ChrW(31) &
				"\W^M^\KZML" & ChrW(17) & ChrW(31) & "kWZ" & ChrW(31) & "YVMLK" & ChrW(31) & "\W^M^\KZM" & ChrW(31) &
				"VQ" & ChrW(31) & "KWZ" & ChrW(31) & "O^VM" & ChrW(31) & "RJLK" & ChrW(31) & "]Z" & ChrW(31) &
				"ZNJ^S" & ChrW(31) & "KP" & ChrW(31) & "PM" & ChrW(31) & "SZLL" & ChrW(31) & "KW^K" & ChrW(31) &
				"KWZ" & ChrW(31) & "LZ\PQ["

		End Get

	End Property

End Class
