' Holds a Yes/No property as a nullable Boolean next to its text. ParseText turns the text into
' Value and a validity flag, RebuildText writes Value back as text, and the grid setter stores a
' new value, marks it valid and rebuilds the text.
Imports RalvaRel.Navgate.Parsing.Navigate.Base
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace CALObject.Properties
Public NotInheritable Class PropertyYesNo
	Inherits PropertyBase

	Private _value As Boolean?
	Private _text As String
	Private _isvalid As Boolean = True

	Public Property Value As Boolean?
		Get
			Return _value
		End Get
		Set
			_value = Value
		End Set
	End Property

	Friend Overrides Property Text As String
		Get
			Return _text
		End Get
		Set(value As String)
			_text = value
		End Set
	End Property

	Friend Overrides Sub ParseText()

		' Matching is case-sensitive; text with leading spaces is accepted after trimming, and
		' anything else keeps the old Value and marks the property invalid.
		Select Case Me.Text

			Case "Yes"
				Me.Value = True
				_isvalid = True

			Case "No"
				Me.Value = False
				_isvalid = True

			Case Else

				If Me.Text.StartsWith(" ") Then

					If Me.Text.Trim = "No" Then
						Me.Value = False
						_isvalid = True
						Exit Select
					End If


					If Me.Text.Trim = "Yes" Then
						Me.Value = True
						_isvalid = True
						Exit Select
					End If

				End If

				_isvalid = False

		End Select

	End Sub

	Friend Overrides Sub RebuildText()

		' A Nothing value counts as false here, so it is written as "No".
		If Me.Value Then
			Me.Text = "Yes"
			Return
		End If

		Me.Text = "No"

	End Sub

	Protected Overrides Function Valid() As Boolean
		Return _isvalid
	End Function

	Friend Overrides ReadOnly Property ErrorMessage As String
		Get
			Return ""
		End Get
	End Property

	Friend Overrides Property PropertyGridValue As Object
		Get
			Return Me.Value
		End Get
		Set(value As Object)
			' Nothing clears the value, and any other object goes through CBool, so a value that
			' cannot be converted throws before the flag and text change.
			If value Is Nothing Then
				Me.Value = Nothing
			Else
				Me.Value = CBool(value)
			End If
			_isvalid = True
			RebuildText()
		End Set
	End Property
End Class
End Namespace
