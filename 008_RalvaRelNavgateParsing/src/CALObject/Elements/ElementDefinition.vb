' Creates element objects from per-type metadata and defines the field element, which reads its
' own data type and length properties. ElementDefinition holds the offsets, property locations and
' sections for one element type. CreateElement builds a concrete ElementBase subclass for the type
' and stamps it with the id and a back-reference to the definition. ElementField builds a Value
' from its DataType and DataLength properties and checks candidate text against that type. It also
' validates its name against the active table in Parse, and rebuilds a FieldType property by
' joining the type and length text.
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Parsing

Namespace CALObject.Elements

	''' <summary>
	''' Represents metadata about a single element definition.
	''' </summary>
	Public NotInheritable Class ElementDefinition
		''' <summary>
		''' Id of the element type
		''' </summary>
		Public Property Id As Integer
		Friend Property Name As String
		Friend Property PropertyContainerDefinition As PropertyContainerDefinition
		Friend Property PropertyContainers As Dictionary(Of String, PropertyContainerDefinition) = New Dictionary(Of String, PropertyContainerDefinition)
		Friend Property PropertyOffset As Integer
		Friend Property Length As Integer
		Friend Property IsHidden As Boolean
		Friend Property Properties As Collection(Of PropertyLocation) = New Collection(Of PropertyLocation)
		Friend Property Sections As SectionDefinitions = New SectionDefinitions
		Friend Property ContainerPropertyId As Integer


		Public Sub New(id As Integer, name As String)
			Me.Id = id
			Me.Name = name
		End Sub

		''' <summary>
		''' Adds the fixed offset to the given section start; for example, PropertyOffset 12 with
		''' sectionStartPos 100 gives 112.
		''' </summary>
		Public Function PropertiesPosition(sectionStartPos As Integer) As Integer
			Return PropertyOffset + sectionStartPos
		End Function

		''' <summary>
		''' Scans Properties in order and stops at the first match; an empty collection yields
		''' False.
		''' </summary>
		Friend Function HasPropertyId(propertyTypeId As Integer) As Boolean
			For Each p In Properties
				If p.PropertyId = propertyTypeId Then Return True
			Next

			Return False
		End Function

		''' <summary>
		''' Ids not listed fall back to the plain Element, and several ids share TableElement. The
		''' id and this definition are set after construction, so each created element can reach its
		''' metadata.
		''' </summary>
		Friend Function CreateElement(parent As IElementContainer) As IElement
			Dim result As IElement

			Select Case Id
				Case ElementType.Line : result = New TableElement(parent)
				Case ElementType.Field : result = New ElementField(parent)
				Case ElementType.Action : result = New RelatedTableElement(parent)
				Case ElementType.Trigger : result = New TableElement(parent)
				Case ElementType.Hint : result = New XMLportElement(parent)
				Case ElementType.Summary : result = New PageLinkElement(parent)
				Case ElementType.Group : result = New FormLinkElement(parent)
				Case ElementType.QueryElement : result = New ElementQueryElement(parent)
				Case ElementType.Row : result = New TableElement(parent)
				Case ElementType.Report : result = New TableLinkElement(parent)
				Case ElementType.Detail : result = New ObjectLinkElement(parent)
				Case Else : result = New Element(parent)
			End Select

			result.ElementId = Id
			result.ElementDefinition = Me
			Return result
		End Function

		Public Overrides Function ToString() As String
			Return Name
		End Function

	End Class

	Public NotInheritable Class ElementField : Inherits ElementBase

		Public Sub New(parent As IElementContainer)
			MyBase.New(parent)
		End Sub

		''' <summary>
		''' Length is set only when the DataLength text is numeric, so a missing or non-numeric
		''' length keeps the Value's default.
		''' </summary>
		Public Function DataType() As Value
			Dim parsedType As ValueType
			Dim result = New Value
			Dim prop = GetPropertyByPropertyType(PropertyType.DataType)

			If Not IsNothing(prop) Then
				[Enum].TryParse(Of ValueType)(prop.Text, parsedType)
			End If

			If Not IsNothing(parsedType) Then
				result = New Value(parsedType)
			End If

			prop = GetPropertyByPropertyType(PropertyType.DataLength)

			If Not IsNothing(prop) AndAlso IsNumeric(prop.Text) Then
				result.Length = CInt(prop.Text)
			End If
			Return result
		End Function

		''' <summary>
		''' Only integer, big integer, decimal, date/time and GUID types are checked, and any other
		''' type accepts any text. Decimal uses Double.TryParse, and all parses follow the current
		''' culture.
		''' </summary>
		Public Function CanHaveValue(text As String) As Boolean
			Dim dt = DataType()
			Dim size As Integer
			Dim bigSize As Long
			Dim doub As Double
			Dim dateValue As DateTime
			Dim guidValue As Guid

			Select Case dt.ValueType
				Case ValueType.Integer : Return Integer.TryParse(text, size)
				Case ValueType.BigInteger : Return Long.TryParse(text, bigSize)
				Case ValueType.Decimal : Return Double.TryParse(text, doub)
				Case ValueType.Date, ValueType.Time, ValueType.DateTime : Return DateTime.TryParse(text, dateValue)
				Case ValueType.GUID : Return Guid.TryParse(text, guidValue)
			End Select
			Return True
		End Function

		Public Overrides Sub Parse(parser As Parser)
			' The name is registered as an identification token first, so an error for a field
			' missing from the active table is reported on that token.
			Dim nameToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, NameRange, Name)

			If Not Identifier.FindFieldByName(parser.ActiveParseObject.TableNo, nameToken) Then
				parser.AddError(nameToken, StaticInitializer.awo("yVZS[" & ChrW(31) & "QPK" & ChrW(31) & "YPJQ[" & ChrW(17)))
			End If
		End Sub

		Public Overrides Function PropertyVisible(propertyId As Integer) As Boolean

			' CalcFormula is shown only when the FieldClass value matches one fixed constant;
			' every other property is always visible.
			Select Case propertyId
				Case PropertyType.CalcFormula : Return GetPropertyValue(PropertyType.FieldClass).ToString = StaticInitializer.awo("ySPHyVZS[")
			End Select
			Return True
		End Function

		Public Function Enabled() As Boolean
			' The field counts as enabled unless its Enabled value text equals one fixed constant.
			Return GetPropertyValue(PropertyType.Enabled).ToString <> StaticInitializer.awo("qP")
		End Function

		Public Overrides Function GetPropertyByPropertyType(propertyId As Integer) As IProperty
			Select Case propertyId
				' FieldType is not stored but rebuilt on each request. DataType and DataLength go
				' to the base lookup, so this does not recurse.
				Case PropertyType.FieldType : Dim result = New PropertyText : result.Text = DataTypeString() : Return result
				Case Else : Return MyBase.GetPropertyByPropertyType(propertyId)
			End Select
		End Function
		Private Function DataTypeString() As String
			Return DataTypeString(GetPropertyByPropertyType(PropertyType.DataType),
								  GetPropertyByPropertyType(PropertyType.DataLength))
		End Function
		Private Shared Function DataTypeString(type As IProperty, length As IProperty) As String
			Dim withLength As Boolean
			' A field added without a data type has none to write.
			If IsNothing(type) Then Return Nothing

			' Length is appended only when its text differs from the constant and the upper-cased
			' type matches one of two fixed names. For example, such a type with length 30 returns
			' the type text followed directly by 30.
			If Not IsNothing(length) AndAlso length.Text <> StaticInitializer.awo("") Then
				Dim typeText = UCase(type.Text)
				withLength = typeText = StaticInitializer.awo("KZGK") OrElse typeText = StaticInitializer.awo("\P[Z")
			End If

			If withLength Then
				Return type.Text & length.Text
			End If

			Return type.Text
		End Function

	End Class


End Namespace
