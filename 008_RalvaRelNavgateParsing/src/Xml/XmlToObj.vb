' Builds a collection of object models from an XML file by walking a single forward-only reader
' through nested elements. FileToObjs opens the reader and hands off to ReadObjects, which reads
' each object's attributes, then its properties and sections, then optional variables, procedures
' and documentation. ReadSectionsAndProperties and ReadElement call each other, so sections hold
' elements that hold sections to any depth. Every method shares the reader field and must leave it
' on the next unread node for the caller's depth checks to hold. Pairs of Read calls step over a
' tag and the whitespace node after it.
Imports System.Collections.ObjectModel
Imports System.Xml

Namespace Xml
Partial Public NotInheritable Class XmlToObj

#Region "fields"

    ''' <summary>
    ''' Set by each FileToObjs call and used by all instance methods. Two overlapping calls on one
    ''' instance would share this reader.
    ''' </summary>
    Private reader As XmlReader

#End Region 'fields

#Region "methods"

    ''' <summary>
    ''' Three reads step past the nodes in front of the root element that the expected file layout
    ''' has. If the root name does not match, an empty collection is returned with no error. The
    ''' Finally closes the reader even when a conversion or parse error is thrown, and the exception
    ''' still reaches the caller.
    ''' </summary>
    Public Function FileToObjs(fileName As String) As Collection(Of CALObject.Obj)
        Dim ret As New Collection(Of CALObject.Obj)
        reader = New NameDecodingReader(fileName)
        Try
            reader.Read()
            reader.Read()
            reader.Read()

            If reader.Name = StaticInitializer.awo("p]UZ\KL") Then
                ReadObjects(ret, reader.Depth)
            End If
        Finally
            reader.Close()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Reads sibling object elements while the current node is a start tag with the object name.
    ''' ReadObject may stop on the object's end tag, so the inner check steps past it before the
    ''' loop tests the next sibling. When the loop ends, the final two reads move past the enclosing
    ''' end tag.
    ''' </summary>
    Private Sub ReadObjects(ByVal objects As ICollection(Of CALObject.Obj), ByVal depth As Integer)
        reader.Read()
        reader.Read()
        If reader.Depth > depth Then
            Do While reader.Name = StaticInitializer.awo("p]UZ\K") And reader.IsStartElement()
                objects.Add(ReadObject(reader.Depth))
                If reader.Name = StaticInitializer.awo("p]UZ\K") And Not reader.IsStartElement() Then
                    reader.Read()
                    reader.Read()
                End If
            Loop
            reader.Read()
            reader.Read()
        End If
    End Sub

    'used to create an object
    Private Function ReadObject(ByVal depth As Integer) As CALObject.Obj
        ' Attributes are read first, so ObjectType is set before it is used at the sections step.
        ' CInt, CDate and CBool throw on values they cannot convert, and CDate follows the current
        ' culture. Attributes with other names become properties.
        Dim ret As New CALObject.Obj

        For i As Integer = 0 To reader.AttributeCount - 1
            reader.MoveToAttribute(i)
            Select Case reader.Name
                Case StaticInitializer.awo("kFOZ")
                    ret.ObjectType = CALObject.ObjectType.GetByKey(reader.Value).Id
                Case StaticInitializer.awo("qP")
                    ret.ObjectNo = CInt(reader.Value)
                Case StaticInitializer.awo("q^RZ")
                    ret.Name = reader.Value
                Case StaticInitializer.awo("{^KZ")
                    ret.ObjectDate = CDate(reader.Value)
                Case StaticInitializer.awo("kVRZ")
                    ret.ObjectTime = CDate(reader.Value)
                Case StaticInitializer.awo("iZMLVPQsVLK")
                    ret.VersionList = reader.Value
                Case StaticInitializer.awo("rP[VYVZ[")
                    ret.Modified = CBool(reader.Value)
                Case Else
                    ret.Properties.Add(ReadProperty(ret, reader.Name, reader.Value))
            End Select
            reader.MoveToAttribute(i)
        Next

        ' Stops early on the first of the three trailing child names. The checks below then read
        ' them only in this fixed order: variables, procedures, documentation. A block that
        ' appears before an earlier one in that order is not read.
        ReadSectionsAndProperties(ret, ret, CALObject.ObjectType.GetById(ret.ObjectType).Sections, depth)

        If reader.Name = StaticInitializer.awo("i^MV^]SZL") Then
            ReadVariables(ret, CALObject.Variables.VariableType.GlobalVariable, reader.Depth)
        End If

        If reader.Name = StaticInitializer.awo("oMP\Z[JMZL") Then
            ReadProcedures(ret, reader.Depth)
        End If

        If reader.Name = StaticInitializer.awo("{P\JRZQK^KVPQ") Then
            ReadDocumentation(ret)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' ReadObject and ReadElement pass the same object as both containers. Each child name is tried
    ''' first as a property of the property container, then as a section of the given definitions.
    ''' Any other child is skipped. An empty parent fails the depth test after the first two reads
    ''' and nothing is read. On the three trailing names it returns without consuming anything,
    ''' leaving the reader on that start tag for ReadObject.
    ''' </summary>
    Private Sub ReadSectionsAndProperties(ByVal sectionContainer As CALObject.Sections.ISectionContainer, ByVal propertyContainer As CALObject.Properties.IPropertyContainer, ByVal definitions As CALObject.Sections.SectionDefinitions, ByVal depth As Integer)
        reader.Read()
        reader.Read()
        If reader.Depth > depth Then
            Do While reader.Depth > depth
                Select Case reader.Name
                    Case StaticInitializer.awo("i^MV^]SZL"), StaticInitializer.awo("oMP\Z[JMZL"), StaticInitializer.awo("{P\JRZQK^KVPQ")
                        Exit Sub
                End Select

                If CALObject.Properties.PropertyType.HasProperty(propertyContainer, reader.Name) Then
                    Dim propertyId As Integer = CALObject.Properties.PropertyType.GetPropertyId(propertyContainer, reader.Name)

                    ' Trigger properties hold a nested procedure, and container properties hold
                    ' exactly one section. All other types parse their own XML through a wrapper,
                    ' which must leave the reader past the element.
                    Select Case CALObject.Properties.PropertyType.GetById(propertyId).PropertyValueType
                        Case CALObject.Properties.PropertyValueType.Trigger
                            Dim procedureProperty As New CALObject.Properties.PropertyProcedure
                            procedureProperty.PropertyId = propertyId
                            ReadPropertyProcedure(procedureProperty, reader.Depth)
                            propertyContainer.Properties.Add(procedureProperty)

                        Case CALObject.Properties.PropertyValueType.Container
                            ' Only the property type's first section definition is used.
                            Dim definition As CALObject.Sections.SectionDefinition = CALObject.Properties.PropertyType.GetById(propertyId).Sections.Values.ElementAtOrDefault(0)
                            Dim containerProperty As New CALObject.Properties.PropertyContainer
                            containerProperty.PropertyId = propertyId
                            containerProperty.Sections = New Collection(Of CALObject.Sections.ISection)
                            containerProperty.Sections.Add(ReadSection(containerProperty, definition, reader.Depth))
                            propertyContainer.Properties.Add(containerProperty)

                        Case Else
                            Dim prop As CALObject.Properties.IProperty = CALObject.Properties.PropertyType.CreateNew(propertyContainer, propertyId)
                            Dim persistable As IXmlPersistable = PropertyWrapperFactory.Create(propertyId, prop)
                            persistable.ReadXml(reader, reader.Depth)
                            propertyContainer.Properties.Add(prop)
                    End Select

                ElseIf definitions.ContainsXmlKey(reader.Name) Then
                    Dim definition As CALObject.Sections.SectionDefinition = definitions.GetByXmlName(reader.Name)
                    ' The collection is created only when a section is found, so a container
                    ' without sections keeps Nothing.
                    If sectionContainer.Sections Is Nothing Then
                        sectionContainer.Sections = New Collection(Of CALObject.Sections.ISection)
                    End If
                    sectionContainer.Sections.Add(ReadSection(sectionContainer, definition, reader.Depth))
                Else
                    ' Neither a property nor a section: skipped, with the whitespace after it.
                    reader.Skip()
                    reader.Read()
                End If
            Loop
            ' Reached only when the loop ends by depth, so these reads consume the parent's end
            ' tag and the whitespace after it.
            reader.Read()
            reader.Read()
        End If
    End Sub

    ''' <summary>
    ''' Turns one name/value pair into a typed property. The wrapper parses the string through
    ''' XmlValue. For an unknown id, the raw name is kept on the property so it is not lost.
    ''' </summary>
    Private Shared Function ReadProperty(ByVal container As CALObject.Properties.IPropertyContainer, ByVal name As String, ByVal value As String) As CALObject.Properties.IProperty
        Dim propertyId As Integer = CALObject.Properties.PropertyType.GetPropertyId(container, name)
        Dim ret As CALObject.Properties.IProperty = CALObject.Properties.PropertyType.CreateNew(container, propertyId)

        If propertyId = CALObject.Properties.PropertyType.Unknown Then
            Dim pU As CALObject.Properties.PropertyUnknown = CType(ret, CALObject.Properties.PropertyUnknown)
            pU.SetPropertyName(name)
        End If

        Dim persistable As IXmlPersistable = PropertyWrapperFactory.Create(propertyId, ret)
        persistable.XmlValue = value

        Return ret
    End Function

    ''' <summary>
    ''' Uses the node the reader is on, which is the current attribute when called from attribute
    ''' loops.
    ''' </summary>
    Private Function ReadProperty(ByVal container As CALObject.Properties.IPropertyContainer) As CALObject.Properties.IProperty
        Return ReadProperty(container, reader.Name, reader.Value)
    End Function

    ''' <summary>
    ''' Only one attribute is copied, into Text, and the rest are ignored. A Procedure is created
    ''' only when the element has child content. Its variables and code are read in that order.
    ''' </summary>
    Private Sub ReadPropertyProcedure(ByVal procedureProperty As CALObject.Properties.PropertyProcedure, ByVal depth As Integer)
        For i As Integer = 0 To reader.AttributeCount - 1
            reader.MoveToAttribute(i)
            Select Case reader.Name
                Case StaticInitializer.awo("i^SJZ")
                    procedureProperty.Text = reader.Value
            End Select
            reader.MoveToAttribute(i)
        Next

        reader.Read()
        reader.Read()
        If reader.Depth > depth Then
            procedureProperty.Procedure = New CALObject.Procedure(procedureProperty)

            If reader.Name = StaticInitializer.awo("i^MV^]SZL") Then
                ReadVariables(procedureProperty.Procedure, CALObject.Variables.VariableType.ProcedureLocalParams, reader.Depth)
            End If

            If reader.Name = StaticInitializer.awo("|P[Z") Then
                ReadCode(procedureProperty.Procedure)
            End If
            reader.Read()
            reader.Read()
        End If
    End Sub

    ''' <summary>
    ''' Code is stored only when the first node inside is a Text node. CDATA or whitespace-only
    ''' content leaves Code unset. The final read moves past what follows the element.
    ''' </summary>
    Private Sub ReadCode(ByVal procedure As CALObject.Procedure)
        reader.Read()
        If reader.NodeType = XmlNodeType.Text Then
            procedure.Code = reader.Value
            reader.Read()
            reader.Read()
        End If
        reader.Read()
    End Sub

    ''' <summary>
    ''' The loop ends only because each ReadVariable call moves the reader past its element. After
    ''' each add, the newly appended variable gets the container as its parent.
    ''' </summary>
    Private Sub ReadVariables(ByVal container As CALObject.Variables.IVariableContainer, ByVal variableType As CALObject.Variables.VariableType, ByVal depth As Integer)
        reader.Read()
        reader.Read()
        If reader.Depth > depth Then
            Do While reader.Depth > depth
                container.Variables.Add(ReadVariable(variableType, reader.Depth))
                container.Variables(container.Variables.Count - 1).Parent = container
            Loop
            reader.Read()
            reader.Read()
        End If
    End Sub

    ''' <summary>
    ''' Every child element is created from the definition's single ElementId, so all elements in
    ''' one section share a type.
    ''' </summary>
    Private Function ReadSection(ByVal container As CALObject.Sections.ISectionContainer, ByVal definition As CALObject.Sections.SectionDefinition, ByVal depth As Integer) As CALObject.Sections.SectionBase

        Dim ret As New CALObject.Sections.SectionBase(container)
        ret.SectionId = definition.SectionId
        ret.SectionDefinition = definition

        reader.Read()
        reader.Read()
        If reader.Depth > depth Then
            Do While reader.Depth > depth
                ret.Elements.Add(ReadElement(ret, definition.ElementId, reader.Depth))
            Loop
            reader.Read()
            reader.Read()
        End If

        Return ret
    End Function

    Private Function ReadElement(ByVal container As CALObject.Elements.IElementContainer, ByVal elementId As Integer, ByVal depth As Integer) As CALObject.Elements.IElement

        ' The element type's factory builds the element and links it to its container before its
        ' attributes and children are read.
        Dim ret As CALObject.Elements.IElement = CALObject.Elements.ElementType.GetById(elementId).CreateElement(container)

        For i As Integer = 0 To reader.AttributeCount - 1
            reader.MoveToAttribute(i)
            Select Case reader.Name
                Case StaticInitializer.awo("v{")
                    ret.Id = CInt(reader.Value)

                Case StaticInitializer.awo("q^RZ")
                    ' A name attribute whose value equals this string is kept as a property
                    ' instead of becoming Name.
                    If reader.Value = StaticInitializer.awo("") Then
                        ret.Properties.Add(ReadProperty(ret))
                    Else
                        ret.Name = reader.Value
                    End If

                Case Else
                    ret.Properties.Add(ReadProperty(ret))
            End Select
        Next
        ' Uses the element's own definition, which recurses back into sections and elements for
        ' nested content.
        ReadSectionsAndProperties(ret, ret, ret.ElementDefinition.Sections, depth)

        Return ret
    End Function

    'this reads the procedure definitions into proper objects
    Private Sub ReadProcedures(ByVal obj As CALObject.Obj, ByVal depth As Integer)
        ' Each procedure child is parsed in turn until the reader climbs back to this element's
        ' depth. The last two reads then consume the end tag and trailing whitespace.
        reader.Read()
        reader.Read()
        If reader.Depth > depth Then
            Do While reader.Depth > depth
                obj.Procedures.Add(ReadProcedure(obj, reader.Depth))
            Loop
            reader.Read()
            reader.Read()
        End If
    End Sub

    Private Function ReadProcedure(ByVal obj As CALObject.Obj, ByVal depth As Integer) As CALObject.Procedure
        ' Properties is created only when an attribute outside the known set appears, so
        ' procedures without extra attributes keep Nothing. EventId is stored as the raw string.
        Dim ret As New CALObject.Procedure(obj)

        For i As Integer = 0 To reader.AttributeCount - 1
            reader.MoveToAttribute(i)
            Select Case reader.Name
                Case StaticInitializer.awo("v{")
                    ret.Id = CInt(reader.Value)

                Case StaticInitializer.awo("q^RZ")
                    ret.Name = reader.Value

                Case StaticInitializer.awo("sP\^S")
                    ret.Local = CBool(reader.Value)

                Case StaticInitializer.awo("vLzIZQK")
                    ret.IsEvent = CBool(reader.Value)

                Case StaticInitializer.awo("zIZQKv[")
                    ret.EventId = reader.Value

                Case Else
                    If ret.Properties Is Nothing Then
                        ret.Properties = New Collection(Of CALObject.Properties.IProperty)
                    End If
                    ret.Properties.Add(ReadProperty(ret))
            End Select
        Next

        reader.Read()
        reader.Read()
        If reader.Depth > depth Then
            If reader.Name = StaticInitializer.awo("i^MV^]SZL") Then
                ReadVariables(ret, CALObject.Variables.VariableType.ProcedureLocalParams, reader.Depth)
            End If

            If reader.Name = StaticInitializer.awo("|P[Z") Then
                ReadCode(ret)
            End If
            reader.Read()
            reader.Read()
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Uses the same text-then-advance pattern as ReadCode. Documentation is set only when the
    ''' first inner node is Text.
    ''' </summary>
    Private Sub ReadDocumentation(ByRef obj As CALObject.Obj)
        reader.Read()
        If reader.NodeType = XmlNodeType.Text Then
            obj.Documentation = reader.Value
            reader.Read()
            reader.Read()
        End If
        reader.Read()
    End Sub

    'reads the captions into the variables
    Private Shared Sub ReadCaptions(ByVal variable As CALObject.Variables.Variable, ByVal xmlReader As XmlReader, ByVal depth As Integer)
        ' The method is Shared and takes the reader as an argument instead of using the field. It
        ' replaces any existing captions on the variable. XmlExportReader.ReadCaption must advance
        ' past each caption, or the loop does not end.
        variable.Captions = New CALObject.Captions
        xmlReader.Read()
        xmlReader.Read()
        If xmlReader.Depth > depth Then
            Do While xmlReader.Depth > depth
                Dim caption As New CALObject.Caption
                XmlExportReader.ReadCaption(caption, xmlReader)
                variable.Captions.Items.Add(caption)
            Loop
            xmlReader.Read()
            xmlReader.Read()
        End If
    End Sub

    ''' <summary>
    ''' Each option's value is its first attribute. MoveToAttribute(0) throws
    ''' ArgumentOutOfRangeException on an element with no attributes. The two reads after it step
    ''' past the element only when it is empty.
    ''' </summary>
    Private Shared Sub ReadOptions(ByVal variable As CALObject.Variables.Variable, ByVal xmlReader As XmlReader, ByVal depth As Integer)
        variable.Options = New Collection(Of String)
        xmlReader.Read()
        xmlReader.Read()
        If xmlReader.Depth > depth Then
            Do While xmlReader.Depth > depth
                xmlReader.MoveToAttribute(0)
                variable.Options.Add(xmlReader.Value)
                xmlReader.Read()
                xmlReader.Read()
            Loop
            xmlReader.Read()
            xmlReader.Read()
        End If
    End Sub

#End Region 'methods

End Class
End Namespace
