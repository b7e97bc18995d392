' Holds the ordered elements of one section that belongs to a parent container, finds them by id
' or name, and reports duplicate element ids to the parser as correctable errors. Table numbers
' for relations and filters are not stored here but read from the parent whenever it provides
' them. In one case, a section with the sixth id whose parent is an Obj, ids are also checked
' against the object's fourteenth section.
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports System.Linq
Imports RalvaRel.Navgate.Parsing.Parsing.Errors
Imports RalvaRel.Navgate.Parsing.Utilities
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Namespace CALObject.Sections
    Public NotInheritable Class SectionBase
        Implements ISection
        Implements IRelationProvider

#Region "Properties"
        ''' <summary>
        ''' Instance of entry object
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property Parent As ISectionContainer Implements ISection.Parent
        ''' <summary>
        ''' Object id from cal
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property SectionId As Integer Implements ISection.SectionId
        ''' <summary>
        ''' Colection of child elements
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property Elements As Collection(Of IElement) = New Collection(Of IElement) Implements IElementContainer.Elements
        ''' <summary>
        ''' Position in source file
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property Range As Range = New Range Implements ISection.Range
        ''' <summary>
        ''' General section type definition
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property SectionDefinition As SectionDefinition
        ''' <summary>
        ''' Index in cal source code
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property StartPos As Integer
#End Region

        ''' <summary>
        ''' Initialize class and set parent
        ''' </summary>
        ''' <param name="parent">Parent object</param>
        ''' <remarks></remarks>
        Public Sub New(parent As ISectionContainer)
            Me.Parent = parent
        End Sub

        ''' <summary>
        ''' String output
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            ' The prefix is the name of the SectionType type itself rather than a value of it, so
            ' a section with SectionId 5 prints "SectionType:5".
            Return GetType(SectionType).Name & ":" & SectionId
        End Function

        ''' <summary>
        ''' Find element by id
        ''' </summary>
        ''' <param name="elementId">Object id</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetElementById(elementId As Integer) As IElement Implements IElementContainer.GetElementById
            ' This is a linear scan that returns the first match in list order. Duplicate ids can
            ' exist, since ParseElementContainer only reports them, so the earlier element wins.
            ' It returns Nothing when no element matches.
            For Each element As IElement In Elements
                If element.Id = elementId Then
                    Return element
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Find element by name
        ''' </summary>
        ''' <param name="elementName">Key</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetElementByName(elementName As String) As IElement Implements IElementContainer.GetElementByName
            ' Like GetElementById, this returns the first element whose name matches in list
            ' order, or Nothing if none does.
            For Each element As IElement In Elements
                If element.Name = elementName Then
                    Return element
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Check if empty
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function IsEmpty() As Boolean
            ' An empty Elements collection counts as empty. Otherwise the result is True only when
            ' every element reports itself empty.
            For Each element As IElement In Elements
                If Not element.IsEmpty Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Table with relations
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function RelatedTableNo() As Integer Implements IRelationProvider.RelatedTableNo
            ' The value is taken from the parent when it implements IRelationProvider.
            Dim provider As IRelationProvider = TryCast(Me.Parent, IRelationProvider)
            If provider IsNot Nothing Then
                Return provider.RelatedTableNo()
            End If
            ' Because the function returns an Integer, Nothing becomes 0, so a section whose
            ' parent provides no relations yields table 0.
            Return Nothing
        End Function

        ''' <summary>
        ''' Table with filter
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function FilterTableNo() As Integer Implements IRelationProvider.FilterTableNo
            Dim provider As IRelationProvider = TryCast(Me.Parent, IRelationProvider)
            If provider IsNot Nothing Then
                Return provider.FilterTableNo()
            End If
            ' As in RelatedTableNo, this yields 0 when the parent is not an IRelationProvider.
            Return Nothing
        End Function

        ''' <summary>
        ''' Check element ids for duplicates and report them as errors
        ''' </summary>
        ''' <param name="parser"></param>
        ''' <remarks></remarks>
        Friend Sub ParseElementContainer(parser As Parser) Implements IElementContainer.ParseElementContainer
            ' The count is read once before the loops, which only read the collection and add
            ' nothing to it.
            Dim count As Integer = Me.Elements.Count
            Dim section As ISection = Nothing
            ' The exact-type check excludes subclasses of Obj. The fourteenth section is looked up
            ' through the object's Sections property, so that ids here can also be compared
            ' against it.
            If SectionId = SectionType.SixthSectionId AndAlso Parent IsNot Nothing AndAlso Parent.GetType() Is GetType(Obj) Then
                Dim sectionsProperty As IProperty = DirectCast(Parent, Obj).GetPropertyByPropertyType(PropertyType.Sections)
                If sectionsProperty IsNot Nothing Then
                    section = DirectCast(sectionsProperty, PropertyContainer).GetSectionBySectionType(SectionType.FourteenthSectionId)
                End If
            End If

            ' The walk runs backwards and compares each element only with those before it. The
            ' error therefore lands on the later occurrence. For ids [3,5,3] only index 2 is
            ' flagged. Elements with id 0 are never checked.
            For i As Integer = count - 1 To 0 Step -1
                If Me.Elements(i).Id = 0 Then
                    Continue For
                End If

                For j As Integer = i - 1 To 0 Step -1
                    If Me.Elements(j).Id = Me.Elements(i).Id Then
                        ' The error is tied to a token registered over the element's id range with
                        ' the "V[" prefix, and an ElementCorrectableError refers back to the
                        ' element itself.
                        Dim headToken As IToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, Me.Elements(i).IdRange, "V[")
                        parser.AddError(headToken, "V[" & Me.Elements(i).Id, New ElementCorrectableError(Me.Elements(i)))
                        ' Leaving the loop here gives at most one in-section error per element.
                        ' For ids [3,3,3], indexes 2 and 1 get one error each and index 0 gets
                        ' none.
                        Exit For
                    End If
                Next

                ' Without the companion section, only the in-section check applies.
                If section Is Nothing Then
                    Continue For
                End If

                ' This loop does not stop at the first match, so every matching element in the
                ' other section adds another error for the same element here.
                For j As Integer = 0 To section.Elements.Count - 1
                    If section.Elements(j).Id = Me.Elements(i).Id Then
                        Dim headToken As IToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, Me.Elements(i).IdRange, "V[")
                        parser.AddError(headToken, "V[" & Me.Elements(i).Id, New ElementCorrectableError(Me.Elements(i)))
                    End If
                Next
            Next
        End Sub
    End Class
End Namespace
