' Represents a property whose value is a collection of sections. It writes the name and separator,
' then hands each section to ObjToCALCode.AddSection. Its related and filter table numbers come
' from the parent.
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Conversion

Namespace CALObject.Properties

Public NotInheritable Class PropertyContainer

	Inherits PropertyBase
	Implements ISectionContainer, IRelationProvider

	''' <summary>
	''' No ";" is appended here, and afterPromoted is not used; when Sections is Nothing, nothing
	''' follows the separator.
	''' </summary>
	Friend Overrides Sub Write(codeBuilder As CodeBuilder, startPos As Int32, afterPromoted As Boolean, addSpaces As Boolean)

		If addSpaces = True Then
			codeBuilder.Code.Append(Space(startPos))
		End If

		codeBuilder.Code.Append(PropertyName & ObjCode.colSep)

		If Not IsNothing(Sections) Then

			For Each section As SectionBase In Sections
				ObjToCALCode.AddSection(codeBuilder, Me, section.SectionDefinition, startPos, False)
			Next

		End If

	End Sub

	''' <summary>
	''' Searches the sections in order and returns the first with a matching SectionId, or Nothing
	''' if none match; Sections must be set before this is called.
	''' </summary>
	Public Function GetSectionBySectionType(sectionId As Int32) As SectionBase Implements ISectionContainer.GetSectionBySectionType

		For Each section As SectionBase In Sections

			If section.SectionId = sectionId Then
				Return section
			End If

		Next

		Return Nothing

	End Function

	Public Property Sections As Collection(Of ISection) Implements ISectionContainer.Sections

	Public Function RelatedTableNo() As Int32 Implements IRelationProvider.RelatedTableNo

		Return ParentRelatedTableNo()

	End Function

	Public Function FilterTableNo() As Int32 Implements IRelationProvider.FilterTableNo

		Return ParentFilterTableNo()

	End Function

End Class

End Namespace
