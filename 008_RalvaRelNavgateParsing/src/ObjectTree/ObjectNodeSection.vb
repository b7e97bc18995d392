' Tree node for a section. Setting Section copies its range offsets, and Name is read from the
' section type of its SectionId. Parsing parses the section's elements and then the base, and
' after the second section it also makes the source code ready. AddElements puts an element adder
' for this section ahead of those the base adds.
Namespace ObjectTree
''' <summary>
''' As section node
''' </summary>
Public NotInheritable Class ObjectNodeSection
    Inherits ObjectNodeBase

    Private _section As CALObject.Sections.ISection
    Public Overrides ReadOnly Property ObjectNodeType() As ObjectTree.ObjectNodeType
        Get
            Return ObjectNodeType.Section
        End Get
    End Property

    Public Overrides Property Name() As String
        Get
            ' The getter ignores any name stored through the setter, so Section must be set before
            ' Name is read.
            Return CALObject.Sections.SectionType.GetById(Me.Section.SectionId)
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property
    Public Property Section() As CALObject.Sections.ISection
        Get
            Return Me._section
        End Get

        Set(ByVal value As CALObject.Sections.ISection)
            Me._section = value

            Me.StartOffset = value.Range.StartLocation.Offset
            Me.EndOffset = value.Range.EndLocation.Offset

        End Set
    End Property

    Friend Overrides Sub Parse(ByVal parser As RalvaRel.Navgate.Parsing.Parsing.Parser)
        Me.Section.ParseElementContainer(parser)
        MyBase.Parse(parser)

        If Me.Section.SectionId = CALObject.Sections.SectionType.SecondSectionId Then
            parser.ActiveParseObject.SourceCode.MakeReady()
        End If

    End Sub

    Friend Overrides Sub AddElements(ByRef addElementItems As System.Collections.ObjectModel.Collection(Of RalvaRel.Navgate.Parsing.AddElement.AddElementBase))
        addElementItems.Add(New AddElement.AddElementElement(Me.Section))
        MyBase.AddElements(addElementItems)
    End Sub

End Class
End Namespace
