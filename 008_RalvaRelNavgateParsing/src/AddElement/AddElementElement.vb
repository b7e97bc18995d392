Namespace AddElement
Public NotInheritable Class AddElementElement
    Inherits AddElementBase

    Sub New(ByVal section2 As CALObject.Sections.ISection)
        Section = section2
    End Sub

    Private Property Section As CALObject.Sections.ISection

    Private ReadOnly Property SectionDefinition As CALObject.Sections.SectionDefinition
        Get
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
        CreatedElement = SectionDefinition.CreateElement(Section)
        CreatedElement.Id = NewId()

        For i As Integer = 0 To Section.Elements.Count - 1
            If Section.Elements(i).Range.OffsetInRange(Offset) Then
                Section.Elements.Insert(i + 1, CreatedElement)
                Return Section
            End If
        Next
        Section.Elements.Add(CreatedElement)
        Return Section
    End Function

    Public Overrides ReadOnly Property Path As String
        Get
            Return Navigate.GetPath.ElementPath(CreatedElement)
        End Get
    End Property

    ''' <summary>
    ''' The first id from Settings.UIDOffset (at least 1000) that no element of the section uses.
    ''' </summary>
    Public Function NewId() As Integer
        Dim found As Boolean = False
        Dim retval As Integer = Settings.UIDOffset
        If retval < 1000 Then retval = 1000

        Do Until found
            Dim isFree As Boolean = True
            For Each child As CALObject.Elements.IElement In Section.Elements
                If child.Id = retval Then
                    isFree = False
                End If
            Next
            If isFree Then
                found = True
            Else
                retval += 1
            End If
        Loop
        Return retval
    End Function

End Class
End Namespace
