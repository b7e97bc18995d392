Imports RalvaRel.Navgate.Parsing.References

Friend NotInheritable Class GridValueProperty
	Inherits RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyBase


	''' <summary>
	''' The grid shows the referenced object's name when GridValueObjectType is nonzero and the text
	''' is numeric. For example, text 18 gives GetObjectName(type, 18). Otherwise it shows the raw
	''' text.
	''' </summary>
	Friend Overrides Property PropertyGridValue() As Object
		Get
			Dim tableNo As Integer = GridValueObjectType()
			If tableNo <> 0 Then
				' IsNumeric guards the CInt conversion below.
				If IsNumeric(Text) Then
					Return ReferenceManager.GetObjectName(tableNo, CInt(Text))
				End If
			End If
			Return Text
		End Get
		Set(ByVal value As Object)
			MyBase.PropertyGridValue = value
		End Set
	End Property
End Class


