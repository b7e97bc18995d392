Namespace AddElement
''' <summary>
''' A menu entry that adds a new element to one section and places it after the element at the menu
''' offset.
''' </summary>
Public NotInheritable Class AddElementElement
    Inherits AddElementBase

    Sub New(ByVal section2 As CALObject.Sections.ISection)
        Section = section2
    End Sub

    Private Property Section As CALObject.Sections.ISection

    Private ReadOnly Property SectionDefinition As CALObject.Sections.SectionDefinition
        Get
            ' The cast requires the section to derive from SectionBase; any other ISection throws
            ' InvalidCastException here.
            Return DirectCast(Section, CALObject.Sections.SectionBase).SectionDefinition
        End Get
    End Property

    Public Overrides ReadOnly Property Header As String
        Get
            Return CALObject.Elements.ElementType.GetById(SectionDefinition.ElementId).Name
        End Get
    End Property

    Private Property CreatedElement As CALObject.Elements.IElement

    Public Overrides Function Execute() As Object
        ' The id is chosen before the element joins the list, so the new element's own id is never
        ' counted.
        CreatedElement = SectionDefinition.CreateElement(Section)
        CreatedElement.Id = NewId()

        For i As Integer = 0 To Section.Elements.Count - 1
            ' The first element whose range holds Offset gets the new one right after it; for
            ' example, an offset in element i = 2 inserts at index 3.
            If Section.Elements(i).Range.OffsetInRange(Offset) Then
                Section.Elements.Insert(i + 1, CreatedElement)
                Return Section
            End If
        Next
        ' When no element holds the offset, including in an empty section, the new element goes
        ' last.
        Section.Elements.Add(CreatedElement)
        Return Section
    End Function

    Public Overrides ReadOnly Property Path As String
        Get
            ' Only meaningful after Execute, which sets CreatedElement.
            Return Navigate.GetPath.ElementPath(CreatedElement)
        End Get
    End Property

    ''' <summary>
    ''' The first free id of the section's elements.
    ''' </summary>
    Public Function NewId() As Integer
        Return FirstFreeId(Section.Elements.Select(Function(child) child.Id))
    End Function

End Class
End Namespace
