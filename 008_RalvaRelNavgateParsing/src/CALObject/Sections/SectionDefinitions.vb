Imports System.Collections.Generic

Namespace CALObject.Sections
    ''' <summary>
    ''' All possible section types
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class SectionDefinitions
        Inherits Dictionary(Of String, SectionDefinition)

        ''' <summary>
        '''  Add new SectionDefinition
        ''' </summary>
        ''' <param name="sectionId"></param>
        ''' <param name="key">Xml key</param>
        ''' <param name="name">Section name</param>
        ''' <param name="sectionMainType"></param>
        ''' <param name="elementId"></param>
        ''' <param name="skipIfEmpty"></param>
        ''' <remarks></remarks>
        Public Sub AddDefinition(sectionId As Integer, key As String, name As String, sectionMainType As SectionMainType, elementId As Integer, skipIfEmpty As Boolean)
            Dim definition As New SectionDefinition() With {
                .SectionId = sectionId, .Key = key, .Name = name, .MainType = sectionMainType, .ElementId = elementId, .SkipIfEmpty = skipIfEmpty}
            Add(name, definition)
        End Sub

        ''' <summary>
        ''' Return SectionDefinition by xml key
        ''' </summary>
        ''' <param name="xmlName">Xml key</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetByXmlName(xmlName As String) As SectionDefinition
            For Each definition As SectionDefinition In Values
                If definition.Key = xmlName Then
                    Return definition
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Check if SectionDefinitions contains definition with Xml key as xmlName parameter
        ''' </summary>
        ''' <param name="xmlName">Xml key</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ContainsXmlKey(xmlName As String) As Boolean
            For Each definition As SectionDefinition In Values
                If definition.Key = xmlName Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
