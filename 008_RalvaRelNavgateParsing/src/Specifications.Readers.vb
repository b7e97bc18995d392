Partial Public NotInheritable Class Specifications

#Region "Xml Names"
    ' Elements of the specification file.
    Private Const NAME_SPECIFICATION As String = "Specification"
    Private Const NAME_PROPERTIES As String = "Properties"
    Private Const NAME_DEFINITIONS As String = "Definitions"
    Private Const NAME_ELEMENTS As String = "Elements"
    Private Const NAME_ELEMENTCONTAINER As String = "ElementContainer"
    Private Const NAME_CONTAINERS As String = "Containers"
    Private Const NAME_OBJECTS As String = "Objects"
    Private Const NAME_PROPERTYOPTIONS As String = "PropertyOptions"
    Private Const NAME_SYSTEMFUNCTIONS As String = "SystemFunctions"
    Private Const NAME_VALUETYPEMEMBERS As String = "ValueTypeMembers"
    Private Const NAME_OBJECTHEADER As String = "ObjectHeader"
    Private Const NAME_CONTROL As String = "Control"
    Private Const NAME_OBJECTPROPERTIES As String = "ObjectProperties"
    Private Const NAME_SECTIONS As String = "Sections"
    Private Const NAME_SEQUENCE As String = "Sequence"
    Private Const NAME_ELEMENTCONTAINERS As String = "ElementContainers"

    ' Attributes of the specification file.
    Private Const NAME_VERSION As String = "version"
    Private Const NAME_ID As String = "id"
    Private Const NAME_NAME As String = "name"
    Private Const NAME_VALUE As String = "value"
    Private Const NAME_DEFAULT As String = "default"
    Private Const NAME_HIDDEN As String = "hidden"
    Private Const NAME_MOSTUSED As String = "mostUsed"
    Private Const NAME_PROPERTYOFFSET As String = "propertyOffset"
    Private Const NAME_LENGTH As String = "length"
    Private Const NAME_ISHIDDEN As String = "isHidden"
    Private Const NAME_VALUEPROPERTY As String = "valueProperty"
    Private Const NAME_POSITION As String = "position"
    Private Const NAME_INSCOPE As String = "inScope"
    Private Const NAME_OBJECTTYPE As String = "objectType"
    Private Const NAME_TYPE As String = "type"
    Private Const NAME_VALUETYPE As String = "valueType"
    Private Const NAME_KEY As String = "key"
    Private Const NAME_ELEMENT As String = "element"
    Private Const NAME_SKIP As String = "skipIfEmpty"
    Private Const NAME_ENTITY As String = "entityType"
    Private Const NAME_RETURNNAME As String = "returnName"
    Private Const NAME_OPTIONAL As String = "optional"
    Private Const NAME_REPEAT As String = "repeat"
    Private Const NAME_VAR As String = "var"

    ' Values of the specification file.
    ''' <summary>   The value of a true flag attribute.   </summary>
    Private Const NAME_YES As String = "Yes"
    ''' <summary>   Separates the options of a property.   </summary>
    Private Const NAME_OPTIONSEPARATOR As String = ","
    ''' <summary>   Name of the section whose presence marks an object type as loaded.   </summary>
    Private Const NAME_LOADEDSECTION As String = "yVZS[L"
#End Region

#Region "Messages"
    ''' <summary>   Text of a loader message.   </summary>
    Private Shared Function Msg(ByVal id As Integer) As String
        ' The text is built from the id alone, with no lookup: id 3 gives "STRING_3".
        Return "STRING_" & CStr(id)
    End Function
#End Region

#Region "Readers"
    ''' <summary>
    ''' A definition registers a section type key (attribute value), so that section ids follow
    ''' the order of the file.
    ''' </summary>
    Private Shared Sub ReadSpecificationDefinition()
        ' The key is registered as soon as its definition is met, so section type ids are handed
        ' out in the order the definitions appear in the file.
        CALObject.Sections.SectionType.Add(Reader.GetAttribute(NAME_VALUE))
        ' Two reads move the reader past a definition element that has no children, which is how
        ' every reader here leaves an element for the caller's loop.
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' A property kind: element name = property name; attributes id, type (PropertyValueType),
    ''' valueType (ValueType of an expression value); an optional Sections child for container
    ''' properties.
    ''' </summary>
    Private Shared Sub ReadSpecificationProperty()
        Dim definition As CALObject.Properties.PropertyDefinition
        Dim name, attribute As String
        Dim propertyId, i As Integer
        Dim depth As Integer
        Dim isEmpty As Boolean
        ' Name, depth and emptiness are taken before the attribute loop, because MoveToAttribute
        ' puts the reader on an attribute, after which Name and Depth describe that attribute
        ' instead of the element.
        name = Reader.Name
        depth = Reader.Depth
        isEmpty = Reader.IsEmptyElement
        ' An id that parses as an integer fixes the property's id; a missing or non-numeric id
        ' falls back to the overload that takes only the name.
        If Integer.TryParse(Reader.GetAttribute(NAME_ID), propertyId) Then
            definition = CALObject.Properties.PropertyType.Add(propertyId, name)
        Else
            definition = CALObject.Properties.PropertyType.Add(name)
        End If
        For i = 0 To Reader.AttributeCount - 1
            Reader.MoveToAttribute(i)
            attribute = Reader.Name
            If attribute = NAME_TYPE Then
                ' Enum.Parse throws ArgumentException for text that names no member, so an unknown
                ' type or valueType stops the read.
                definition.PropertyValueType = DirectCast([Enum].Parse(GetType(CALObject.Properties.PropertyValueType), Reader.Value), CALObject.Properties.PropertyValueType)
            ElseIf attribute = NAME_VALUETYPE Then
                definition.ValueType = DirectCast([Enum].Parse(GetType(CALObject.ValueType), Reader.Value), CALObject.ValueType)
            End If
        Next
        ' These reads go on from the attribute node the loop left the reader on; an empty element
        ' is then fully read and the method returns, while for other elements the loop below
        ' expects the reader on the first child, one level deeper.
        Reader.Read()
        Reader.Read()
        If isEmpty Then
            Exit Sub
        End If
        ' Each child reader moves the reader on, so the loop ends once the reader climbs back to
        ' the property element's own depth at its end tag; children other than Sections are
        ' skipped by ReadUnknown.
        Do While Reader.Depth = depth + 1
            If Reader.Name = NAME_SECTIONS Then
                definition.Sections = New CALObject.Sections.SectionDefinitions
                ReadSpecificationSections(definition.Sections)
            Else
                ReadUnknown()
            End If
        Loop
        ' Past the end tag of the property element.
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' A section: attributes key (section type key), name, type (SectionMainType), element
    ''' (element type key of its elements) and skipIfEmpty.
    ''' </summary>
    Private Shared Sub ReadSpecificationSection(ByVal definitions As CALObject.Sections.SectionDefinitions)
        Dim key, name, attribute As String
        Dim mainType As CALObject.Sections.SectionMainType
        Dim elementId, i As Integer
        Dim skipIfEmpty As Boolean
        ' Both start as Nothing so that a missing name attribute can be told apart below; without
        ' a type attribute mainType keeps the enum's zero value.
        key = vbNullString
        name = vbNullString
        For i = 0 To Reader.AttributeCount - 1
            Reader.MoveToAttribute(i)
            attribute = Reader.Name
            If attribute = NAME_KEY Then
                key = Reader.Value
            ElseIf attribute = NAME_NAME Then
                name = Reader.Value
            ElseIf attribute = NAME_TYPE Then
                mainType = DirectCast([Enum].Parse(GetType(CALObject.Sections.SectionMainType), Reader.Value), CALObject.Sections.SectionMainType)
            ElseIf attribute = NAME_ELEMENT Then
                ' The element type key goes through ElementType.Add and only the Id of the result
                ' is kept; without the attribute elementId stays 0.
                elementId = CALObject.Elements.ElementType.Add(Reader.Value).Id
            ElseIf attribute = NAME_SKIP Then
                ' Only the exact text "Yes" sets the flag, so "yes" or "True" leave it False.
                skipIfEmpty = (Reader.Value = NAME_YES)
            End If
        Next
        ' Without a name attribute the key is also the name: key "X" alone gives name "X".
        If name Is Nothing Then name = key
        ' The key is passed to SectionType.Add, whose result is the first argument here, and the
        ' section is then entered in the definitions the caller passed, under that key.
        definitions.AddDefinition(CALObject.Sections.SectionType.Add(key), key, name, mainType, elementId, skipIfEmpty)
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' An option list of the property: the value attribute of the entry, or the value of the set
    ''' when the entry has none.
    ''' </summary>
    Private Shared Sub ReadSpecificationPropertyOption(ByVal propertyId As Integer, ByVal value As String)
        ' A value attribute on the entry wins; only when it is absent is the value passed by the
        ' caller used, e.g. no attribute and value "A,B" sets "A,B".
        Dim options As String = Reader.GetAttribute(NAME_VALUE)
        If options Is Nothing Then options = value
        SetPropertyOptions(propertyId, options)
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' A system function: element name = function name; attributes entityType, valueType (of the
    ''' return value), length, returnName, optional (return value); child elements = parameters.
    ''' </summary>
    Private Shared Sub ReadSpecificationMember(ByVal members As References.Members)
        Dim name, attribute, returnValueName As String
        Dim kind As References.Entities.EntityType
        Dim returnValue As CALObject.ValueType
        Dim length, i As Integer
        Dim returnValueOptional, isEmpty As Boolean
        Dim parameters As References.Parameters
        name = Reader.Name
        ' Without an entityType attribute the member is a system function; returnValue, length and
        ' returnValueOptional likewise keep their defaults when their attributes are missing.
        kind = References.Entities.EntityType.SystemFunction
        returnValueName = vbNullString
        isEmpty = Reader.IsEmptyElement
        For i = 0 To Reader.AttributeCount - 1
            Reader.MoveToAttribute(i)
            attribute = Reader.Name
            If attribute = NAME_ENTITY Then
                kind = DirectCast([Enum].Parse(GetType(References.Entities.EntityType), Reader.Value), References.Entities.EntityType)
            ElseIf attribute = NAME_VALUETYPE Then
                returnValue = DirectCast([Enum].Parse(GetType(CALObject.ValueType), Reader.Value), CALObject.ValueType)
            ElseIf attribute = NAME_LENGTH Then
                ' CInt throws for a length that is not a number.
                length = CInt(Reader.Value)
            ElseIf attribute = NAME_RETURNNAME Then
                returnValueName = Reader.Value
            ElseIf attribute = NAME_OPTIONAL Then
                returnValueOptional = (Reader.Value = NAME_YES)
            End If
        Next
        ' An empty element has no parameters, so an empty list is used and the reader is moved
        ' past it here.
        If isEmpty Then
            parameters = New References.Parameters
            Reader.Read()
            Reader.Read()
        Else
            ' The attribute loop left the reader on an attribute, so it goes back to the element
            ' before the parameter children are read.
            Reader.MoveToElement()
            parameters = ReadSpecificationSystemFunctionParameters()
        End If
        ' The member is entered under its element name, built from the values gathered above.
        members.AddEntity(name, SystemFunction(name, kind, returnValue, length, returnValueName, returnValueOptional, parameters))
    End Sub

    ''' <summary>
    ''' A parameter: attributes name, valueType, length, repeat (RepeatableType) and var.
    ''' </summary>
    Private Shared Function ReadSpecificationSystemFunctionParameter() As References.Parameter
        Dim parameter As New References.Parameter
        Dim attribute As String
        Dim valueKind As CALObject.ValueType
        Dim length, i As Integer
        For i = 0 To Reader.AttributeCount - 1
            Reader.MoveToAttribute(i)
            attribute = Reader.Name
            If attribute = NAME_NAME Then
                parameter.Name = Reader.Value
            ElseIf attribute = NAME_VALUETYPE Then
                valueKind = DirectCast([Enum].Parse(GetType(CALObject.ValueType), Reader.Value), CALObject.ValueType)
            ElseIf attribute = NAME_LENGTH Then
                length = CInt(Reader.Value)
            ElseIf attribute = NAME_REPEAT Then
                ' An unknown repeat text makes Enum.Parse throw; without the attribute Repeat
                ' keeps its default.
                parameter.Repeat = DirectCast([Enum].Parse(GetType(References.RepeatableType), Reader.Value), References.RepeatableType)
            ElseIf attribute = NAME_VAR Then
                parameter.Variable = (Reader.Value = NAME_YES)
            End If
        Next
        ' The value is built only after all attributes, since valueType and length may come in any
        ' order; without them it gets the enum's zero value and length 0.
        parameter.Value = New CALObject.Value(valueKind, length)
        Reader.Read()
        Reader.Read()
        Return parameter
    End Function
#End Region

End Class
