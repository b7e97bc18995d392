' Holds a property name given through SetPropertyName. Parsing only adds a code message, formatted
' with that name, from the property's start to one position before its value, for the active parse
' object.
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace CALObject.Properties
	Public NotInheritable Class PropertyUnknown
		Inherits RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyBase

		Friend Overrides Sub Parse(ByVal parser As Parser)
			parser.CodeMessages.Add(Range.StartLocation.Position, (ValueRange.StartLocation - 1).Position, String.Format(ParserMessages.UnknownPropertyNotYetImplemented, Me.PropertyName), parser.ActiveParseObject.Obj)
		End Sub

		Public Sub SetPropertyName(ByVal propertyName2 As String)
			pName = propertyName2
		End Sub

		Private pName As String

		Friend Overrides ReadOnly Property PropertyName() As String
			Get
				Return pName
			End Get
		End Property
	End Class 'PropertyUnknown


End Namespace
