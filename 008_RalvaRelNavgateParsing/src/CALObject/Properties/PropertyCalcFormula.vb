' Turns a CalcFormula property's text into a reverse-sign flag, a formula type, a table name, an
' optional field name and filters, and writes them back to text. ParseText reads the text into the
' fields. RebuildText writes the fields back into Text. Parse checks the table, field and filters
' against the parser, and GetReferences records the table. Parse reports errors at the text spans
' that ParseText stores in the two Range fields, so ParseText has to run first.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Text
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.References

Namespace CALObject.Properties
	Public NotInheritable Class PropertyCalcFormula
        Inherits PropertyBase

		Private mlType As CalcFormulaType
		Public Property CalcFormulaType() As CalcFormulaType
			Get
				Return mlType
			End Get
			Set(ByVal value As CalcFormulaType)
				mlType = value
			End Set
		End Property

		Private mlReverseSign As Boolean
		Public Property ReverseSign() As Boolean
			Get
				Return mlReverseSign
			End Get
			Set(ByVal value As Boolean)
				mlReverseSign = value
			End Set
		End Property

		Private msTableName As String
		Public Property TableName() As String
			Get
				Return msTableName
			End Get
			Set(ByVal value As String)
				msTableName = value
			End Set
		End Property

		Private msFieldName As String
		Public Property FieldName() As String
			Get
				Return msFieldName
			End Get
			Set(ByVal value As String)
				msFieldName = value
			End Set
		End Property

		Private mclsFilters As Collection(Of Filter)
		Public Property Filters() As Collection(Of Filter)
			Get
				Return mclsFilters
			End Get
			Set(ByVal value As Collection(Of Filter))
				mclsFilters = value
			End Set
		End Property

        ''' <summary>
        ''' Text spans for the table and field names, filled by ParseText and used by Parse as error
        ''' locations.
        ''' </summary>
        Private ReadOnly TableNameRange As New Range
        Private ReadOnly lcFieldNameRange As New Range

		Friend Overrides Sub ParseText()
			' The loop body runs at most once because of the Exit Do below. An empty Text leaves
			' every field unchanged.
			Do Until Text = vbNullString
				Dim loPopReader As New PropReader(Text, ValueRange.StartLocation)
				Dim lsWork As String
				Dim lsCalcFormulaTypeText As String

				' A leading &H12 character sets the reverse-sign flag and is skipped. The flag is
				' only ever set here, never cleared.
				If loPopReader.ActiveCharacter = ChrW(&H12) Then
					mlReverseSign = True
					loPopReader.OffSet += 1
				End If

				lsCalcFormulaTypeText = loPopReader.Read(40)
				' Enum.Parse throws when the text read is not a CalcFormulaType member name.
				mlType = DirectCast([Enum].Parse(GetType(CalcFormulaType), lsCalcFormulaTypeText), CalcFormulaType)

				TableNameRange.StartLocation = loPopReader.Location
				msTableName = loPopReader.GetEscaped(34, 46, 32, 41)
				TableNameRange.EndLocation = loPopReader.Location

				' A field name is present only when the &H11 separator follows the table name.
				If loPopReader.ActiveCharacter = ChrW(&H11) Then
					loPopReader.OffSet += 1
					lcFieldNameRange.StartLocation = loPopReader.Location
					msFieldName = loPopReader.GetEscaped(34, 32, 41)
					lcFieldNameRange.EndLocation = loPopReader.Location
				End If

				loPopReader.GotoFirstCharacter()
				lsWork = loPopReader.BaMid(loPopReader.OffSet, 5)
				' Filters are read only when the slice taken at the current offset equals the
				' ShiftIn character.
				If lsWork = Chr(SpecialCharacters.ShiftIn) Then
					PropertyValueReaders.GetCALFilter(loPopReader, Filters)
				End If
				Exit Do
			Loop

		End Sub

		Friend Overrides Sub RebuildText()
            Dim liFilterLength As Integer
            Dim liPos As Integer
            Dim loText As New StringBuilder

            ' With no table name nothing is written, so Text becomes empty and a later ParseText
            ' leaves the fields unchanged.
            If Not IsNothing(msTableName) Then
				If mlReverseSign Then
					liPos += ParseFunctions.AppendSb(loText, ChrW(&H12))
				End If
				liPos += ParseFunctions.AppendSb(loText, mlType.ToString())
				liPos += ParseFunctions.AppendSb(loText, ChrW(&H17))
				' The table name is escaped for &H11 too, so a separator inside the name is not
				' taken as the start of a field name.
				liPos += ParseFunctions.AppendSb(loText, ParseFunctions.Escape(msTableName, ChrW(&H1F), ChrW(&H11)))
				If msFieldName <> "" Then
					liPos += ParseFunctions.AppendSb(loText, ChrW(&H11) & ParseFunctions.Escape(msFieldName, ChrW(&H1F)))
				End If
				' liPos adds up the values returned by AppendSb and is passed on to the filter
				' writer.
				Relation.RebuildText(loText, liPos, Filters, liFilterLength)
				loText.Append(ChrW(&H16))
            End If

            Text = loText.ToString()
		End Sub

		Friend Overrides Sub GetReferences(ByVal existingReferences As StringCollection, ByVal references As Collection(Of Reference))
			' Records only the table as a reference; the field name and filters are not recorded
			' here.
			SaveReference(existingReferences, references, ObjectType.Table, 0, msTableName, False)
		End Sub

		Friend Overrides Sub Parse(ByVal parser As Parser)
			If IsNothing(msTableName) Then
				Exit Sub
			End If

			Dim liObjectNo As Integer
			Dim ltToken As IToken

			ltToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, TableNameRange, msTableName)
			' Each check stops at its first error, so later checks are skipped once one name
			' fails.
			If Not Identifier.ResolveTableReference(ltToken) Then
				parser.AddError(ltToken, "" & msTableName)
				Exit Sub
			End If

			liObjectNo = ltToken.Identity.Entity.ObjectNo
			If Not Identifier.IsTableName(ltToken.Text) Then
				parser.AddError(ltToken, "" & msTableName)
				Exit Sub
			End If

			If Not IsNothing(msFieldName) Then
				ltToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, lcFieldNameRange, msFieldName)
				' The field is looked up in the table whose object number was just resolved.
				If Not Identifier.FindFieldByName(liObjectNo, ltToken) Then
					parser.AddError(ltToken, "" & msFieldName)
					Exit Sub
				End If
			End If

			If Not IsNothing(Filters) Then
				For Each loFilter As Filter In Filters
					' Each filter gets the formula's table number and the table number of the
					' object being parsed.
					loFilter.Parse(parser, liObjectNo, parser.ActiveParseObject.TableNo)
				Next
			End If

		End Sub

	End Class
End Namespace
