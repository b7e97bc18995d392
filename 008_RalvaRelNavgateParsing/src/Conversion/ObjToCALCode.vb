Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Sections

Namespace Conversion

    ''' <summary>
    ''' Writes the object model as C/AL object text into CodeBuilder.
    ''' </summary>
    Public NotInheritable Class ObjToCALCode

        Private mCodeBuilder As CodeBuilder

        Public Sub New()

        End Sub

        Public Property CodeBuilder As CodeBuilder
            Get
                Return mCodeBuilder
            End Get
            Set(value As CodeBuilder)
                mCodeBuilder = value
            End Set
        End Property

        ''' <summary>
        ''' Writes the whole object.
        ''' </summary>
        Public Sub AddObject(obj As Obj)
            Throw New NotImplementedException("[P4]")
        End Sub

        ''' <summary>
        ''' Writes one element of the section.
        ''' </summary>
        Public Shared Sub AddElement2(cb As CodeBuilder, section As ISection, element As IElement)
            Throw New NotImplementedException("[P4]")
        End Sub

        ''' <summary>
        ''' Writes the section of container that def describes, indented by startPos.
        ''' </summary>
        Public Shared Sub AddSection(cb As CodeBuilder, container As ISectionContainer, def As SectionDefinition, startPos As Integer, addSpaces As Boolean)
            Throw New NotImplementedException("[P4]")
        End Sub

    End Class

End Namespace
