Imports RalvaRel.Navgate.Parsing.CALObject.Elements

Namespace CALObject.Sections
    ''' <summary>
    ''' Section type
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class SectionDefinition
        ''' <summary>
        ''' Section id (generic id in calobject)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property SectionId As Integer

        ''' <summary>
        ''' Xml section key (twice definitions)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property Key As String

        ''' <summary>
        ''' Section name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property Name As String

        ''' <summary>
        ''' Element to create in this container
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property ElementId As Integer

        ''' <summary>
        ''' Section type (section or element container)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property MainType As SectionMainType

        ''' <summary>
        ''' Skip creating of this type if empty
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' ReadMe, Functions, ApiDd are examples of section that cannot be parsed bacause of strictly defined structure
        ''' so, some of them cannot be empty due to the parser exceptions
        ''' </remarks>
        Friend Property SkipIfEmpty As Boolean

        ''' <summary>
        ''' Create new element of type ElementType
        ''' </summary>
        ''' <param name="parent">Parent</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function CreateElement(parent As IElementContainer) As IElement
            Return ElementType.GetById(ElementId).CreateElement(parent)
        End Function

        ''' <summary>
        ''' String output
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
End Namespace
