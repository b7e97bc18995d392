' Reads an XML specification file once into shared tables: object and element definitions,
' property container definitions per value type, property options and system function members.
' Initialize calls LoadSpecifications, which opens the shared Reader, hands each top-level section
' to its Read method, and then fills PropertyValueTypeDialog. Every Read method expects Reader on
' its element's start tag and takes two Read calls to reach the first child. It then loops while
' Reader.Depth equals the child depth, and after the loop takes two more Read calls to get past
' the end tag to the next sibling. The pairs assume one whitespace node between tags, so all
' handlers share one reader and run strictly in document order; any exception ends the load with a
' message box and keeps what was stored so far.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Xml
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Partial Public NotInheritable Class Specifications
#Region "Private Variables"
    ''' <summary>
    ''' Guards Initialize so the specification is loaded and the dialog list filled at most once per
    ''' process.
    ''' </summary>
    Private Shared mIsInitialized As Boolean
    Private Shared mPropertyValueTypeDialog As Collection(Of PropertyValueType)
    Private Shared mPrimaryContainer As PropertyContainerDefinition
    Private Shared mSecondaryContainer As PropertyContainerDefinition
    Private Shared mContainersByValueType As Dictionary(Of CALObject.ValueType, PropertyContainerDefinition)
    Private Shared mControlContainer As PropertyContainerDefinition
    Private Shared mExtendedContainersByValueType As Dictionary(Of CALObject.ValueType, PropertyContainerDefinition)
    Private Shared mCalcContainer As PropertyContainerDefinition
    Private Shared mValueTypeContainers As Dictionary(Of CALObject.ValueType, PropertyContainerDefinition)
    Private Shared mElementContainer As PropertyContainerDefinition
    ''' <summary>
    ''' The one reader shared by every Read method during LoadSpecifications; it is Nothing before
    ''' and after a load.
    ''' </summary>
    Private Shared mXml As XmlTextReader
#End Region

    ''' <summary>
    ''' Creates the collections up front so the Add calls made while parsing never meet Nothing; the
    ''' single containers stay Nothing until their elements are read.
    ''' </summary>
    Shared Sub New()
        PropertyValueTypeDialog = New Collection(Of PropertyValueType)
        ContainersByValueType = New Dictionary(Of CALObject.ValueType, PropertyContainerDefinition)
        ExtendedContainersByValueType = New Dictionary(Of CALObject.ValueType, PropertyContainerDefinition)
        ValueTypeContainers = New Dictionary(Of CALObject.ValueType, PropertyContainerDefinition)
    End Sub

#Region "Public Properties"
    Private Shared Property IsInitialized() As Boolean
        Get
            Return mIsInitialized
        End Get
        Set(ByVal value As Boolean)
            mIsInitialized = value
        End Set
    End Property

    Public Shared Property PropertyValueTypeDialog() As Collection(Of PropertyValueType)
        Get
            Return mPropertyValueTypeDialog
        End Get
        Set(ByVal value As Collection(Of PropertyValueType))
            mPropertyValueTypeDialog = value
        End Set
    End Property

    Friend Shared Property PrimaryContainer() As PropertyContainerDefinition
        Get
            Return mPrimaryContainer
        End Get
        Set(ByVal value As PropertyContainerDefinition)
            mPrimaryContainer = value
        End Set
    End Property

    Friend Shared Property SecondaryContainer() As PropertyContainerDefinition
        Get
            Return mSecondaryContainer
        End Get
        Set(ByVal value As PropertyContainerDefinition)
            mSecondaryContainer = value
        End Set
    End Property

    Friend Shared Property ContainersByValueType() As Dictionary(Of CALObject.ValueType, PropertyContainerDefinition)
        Get
            Return mContainersByValueType
        End Get
        Set(ByVal value As Dictionary(Of CALObject.ValueType, PropertyContainerDefinition))
            mContainersByValueType = value
        End Set
    End Property

    Friend Shared Property ControlContainer() As PropertyContainerDefinition
        Get
            Return mControlContainer
        End Get
        Set(ByVal value As PropertyContainerDefinition)
            mControlContainer = value
        End Set
    End Property

    Friend Shared Property ExtendedContainersByValueType() As Dictionary(Of CALObject.ValueType, PropertyContainerDefinition)
        Get
            Return mExtendedContainersByValueType
        End Get
        Set(ByVal value As Dictionary(Of CALObject.ValueType, PropertyContainerDefinition))
            mExtendedContainersByValueType = value
        End Set
    End Property

    Friend Shared Property CalcContainer() As PropertyContainerDefinition
        Get
            Return mCalcContainer
        End Get
        Set(ByVal value As PropertyContainerDefinition)
            mCalcContainer = value
        End Set
    End Property

    Friend Shared Property ValueTypeContainers() As Dictionary(Of CALObject.ValueType, PropertyContainerDefinition)
        Get
            Return mValueTypeContainers
        End Get
        Set(ByVal value As Dictionary(Of CALObject.ValueType, PropertyContainerDefinition))
            mValueTypeContainers = value
        End Set
    End Property

    Friend Shared Property ElementContainer() As PropertyContainerDefinition
        Get
            Return mElementContainer
        End Get
        Set(ByVal value As PropertyContainerDefinition)
            mElementContainer = value
        End Set
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Loads the specifications once.
    ''' </summary>
    Public Shared Sub Initialize()
        ' The flag is set before loading, so a later call does nothing even when the first load
        ' ended in an error.
        If Not IsInitialized Then
            IsInitialized = True
            LoadSpecifications(Settings.SpecificationFile)
            InitializePropertyValueTypeDialog()
        End If
    End Sub
#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Initializes the PropertyValueTypeDialog.
    ''' </summary>
    Private Shared Sub InitializePropertyValueTypeDialog()
        ' Fixed list of ten value types; it is filled only once because Initialize runs this just
        ' a single time.
        PropertyValueTypeDialog.Add(PropertyValueType.Trigger)
        PropertyValueTypeDialog.Add(PropertyValueType.Relation)
        PropertyValueTypeDialog.Add(PropertyValueType.Caption)
        PropertyValueTypeDialog.Add(PropertyValueType.CalcFormula)
        PropertyValueTypeDialog.Add(PropertyValueType.View)
        PropertyValueTypeDialog.Add(PropertyValueType.Link)
        PropertyValueTypeDialog.Add(PropertyValueType.Permissions)
        PropertyValueTypeDialog.Add(PropertyValueType.FieldList)
        PropertyValueTypeDialog.Add(PropertyValueType.AccessByPermission)
        PropertyValueTypeDialog.Add(PropertyValueType.XmlNamespace)
    End Sub

    Private Shared Property Reader() As XmlTextReader
        Get
            Return mXml
        End Get
        Set(ByVal value As XmlTextReader)
            mXml = value
        End Set
    End Property

#Region "Specifications"
    Private Shared Sub LoadSpecifications(ByVal file As String)
        Dim name As String
        Try
            ' Any failure from here on, whether bad XML, a failed CInt, CDbl or Enum.Parse, a
            ' duplicate dictionary key or ReadUnknown, jumps to the Catch and stops the load.
            Reader = New XmlTextReader(file)
            ' Without a resolver the reader does not fetch external resources such as a DTD named
            ' in the file.
            Reader.XmlResolver = Nothing
            ' These three reads are meant to step over the prolog and the whitespace after it,
            ' leaving the reader on the root element.
            Reader.Read()
            Reader.Read()
            Reader.Read()
            ' The root must carry the specification name; any other root throws through
            ' ReadUnknown.
            If mXml.Name <> NAME_SPECIFICATION Then ReadUnknown()
            ' CDbl on the version attribute throws if the attribute is missing or not numeric,
            ' which aborts the load.
            Settings.VersionNo = CDbl(Reader.GetAttribute(NAME_VERSION))
            Reader.Read()
            ' After these two reads the reader sits on the root's first child at depth 1.
            Reader.Read()

            ' Each handler returns with the reader on the next depth 1 sibling; the loop ends at
            ' the root's end tag or end of file, where Depth drops to 0.
            Do While Reader.Depth = 1
                name = Reader.Name
                If name = NAME_OBJECTS Then
                    ReadSpecificationObjects()
                ElseIf name = NAME_ELEMENTS Then
                    ReadSpecificationElements()
                ElseIf name = NAME_PROPERTIES Then
                    ReadSpecificationProperties()
                ElseIf name = NAME_ELEMENTCONTAINER Then
                    ReadSpecificationElementContainer()
                ElseIf name = NAME_CONTAINERS Then
                    ReadSpecificationContainers()
                ElseIf name = NAME_PROPERTYOPTIONS Then
                    ReadSpecificationPropertyOptions()
                ElseIf name = NAME_SYSTEMFUNCTIONS Then
                    ReadSpecificationSystemFunctions()
                ElseIf name = NAME_DEFINITIONS Then
                    ReadSpecificationDefinitions()
                ElseIf name = NAME_VALUETYPEMEMBERS Then
                    ReadSpecificationValueTypeMembers()
                Else
                    ReadUnknown()
                End If
            Loop
        Catch ex As System.Exception
            ' Reports the file, the exception text and the reader's current line, so the message
            ' points at the element being parsed when the error occurred.
            MsgBox(Msg(302) & file & Msg(303) & ex.Message & Msg(304) & CStr(Reader.LineNumber), MsgBoxStyle.OkOnly)
        End Try
        ' Runs on success and on error alike, so the file handle is released and Reader is reset
        ' to Nothing.
        If Reader IsNot Nothing Then
            Reader.Close()
            Reader = Nothing
        End If
    End Sub
#Region "SpecificationDefinitions"
    Private Shared Sub ReadSpecificationDefinitions()
        ' Same section pattern as the other depth 2 readers; each definition is handed to
        ' ReadSpecificationDefinition.
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 2
            ReadSpecificationDefinition()
        Loop
        ' Moves from the section's end tag, through the whitespace after it, to the next depth 1
        ' section.
        Reader.Read()
        Reader.Read()
    End Sub
#End Region
#Region "Properties"
    Private Shared Sub ReadSpecificationProperties()
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 2
            ReadSpecificationProperty()
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' Reads one container element, with optional name and value attributes, whose children each
    ''' name a property; it works at any depth because the depth is taken from the reader.
    ''' </summary>
    Private Shared Function ReadContainerDefinition() As PropertyContainerDefinition
        Dim rtrn As PropertyContainerDefinition
        Dim name, value, attribute As String
        Dim depth, i As Integer
        name = vbNullString
        value = vbNullString
        ' Depth must be captured before the attribute loop, because once the reader sits on an
        ' attribute node its Depth is one more than the element's.
        depth = Reader.Depth
        For i = 0 To Reader.AttributeCount - 1
            Reader.MoveToAttribute(i)
            attribute = Reader.Name
            If attribute = NAME_NAME Then
                name = Reader.Value
            ElseIf attribute = NAME_VALUE Then
                value = Reader.Value
            End If
        Next
        ' A missing name or value attribute leaves that argument as vbNullString.
        rtrn = New PropertyContainerDefinition(name, value)
        Reader.Read()
        Reader.Read()
        'Read all valid properties
        Do While Reader.Depth = depth + 1
            ReadContainerDefinitionProperty(rtrn)
        Loop
        ' Leaves the reader on the sibling after the container, as the calling loop expects.
        Reader.Read()
        Reader.Read()
        Return rtrn
    End Function

    ''' <summary>
    ''' The element's own name is the property type name; the default, hidden and most-used
    ''' attributes tune how the property is added to the container.
    ''' </summary>
    Private Shared Sub ReadContainerDefinitionProperty(ByVal container As PropertyContainerDefinition)
        Dim expression, attribute As String
        Dim property_id, i As Integer
        Dim isMostUsed, isHidden As Boolean
        expression = vbNullString
        ' Reader.Name is read before the attribute loop moves the reader off the element.
        property_id = PropertyType.Add(Reader.Name).Id
        For i = 0 To Reader.AttributeCount - 1
            Reader.MoveToAttribute(i)
            attribute = Reader.Name
            If attribute = NAME_DEFAULT Then
                expression = Reader.Value
            ElseIf attribute = NAME_HIDDEN Then
                isHidden = (Reader.Value = NAME_YES)
            ElseIf attribute = NAME_MOSTUSED Then
                isMostUsed = (Reader.Value = NAME_YES)
            End If
        Next
        Call container.AddProperty(property_id, expression)
        ' A hidden property is recorded in both lists, so it also counts as most used.
        If isHidden Then
            container.HiddenProperties.Add(property_id)
            container.MostUsedProperties.Add(property_id)
        End If
        ' The Contains check stops a property marked both hidden and most used from being added to
        ' MostUsedProperties twice.
        If isMostUsed AndAlso Not container.MostUsedProperties.Contains(property_id) Then Call container.MostUsedProperties.Add(property_id)
        ' Properties are expected to be leaf elements, so two reads reach the next sibling.
        Reader.Read()
        Reader.Read()
    End Sub
#End Region
#Region "Containers"
    Private Shared Sub ReadSpecificationElementContainer()
        ElementContainer = ReadContainerDefinition()
    End Sub

    ''' <summary>
    ''' The one child named by NAME_CONTROL supplies both the secondary container and an extended
    ''' copy of it for controls; every other child is a per-value-type container.
    ''' </summary>
    Private Shared Sub ReadSpecificationContainers()
        Dim container As PropertyContainerDefinition
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 2
            If Reader.Name = NAME_CONTROL Then
                container = ReadContainerDefinition()
                SecondaryContainer = container
                ControlContainer = CreateExtendedContainer(SecondaryContainer)
            Else
                ' Any other child name must parse as a CALObject.ValueType.
                ReadSpecificationValueTypeContainer()
            End If
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    Private Shared Sub ReadSpecificationValueTypeContainer()
        Dim valueKind As CALObject.ValueType
        Dim container As PropertyContainerDefinition
        ' Enum.Parse throws on a name that is not a ValueType member, and the Add calls below
        ' throw on a value type listed twice; either case stops the load.
        valueKind = DirectCast([Enum].Parse(GetType(CALObject.ValueType), Reader.Name), CALObject.ValueType)
        container = ReadContainerDefinition()
        ValueTypeContainers.Add(valueKind, container)
        ' Each value type is kept in three forms under the same key: as read, with dxh removed,
        ' and with bcz replaced by cYP and bcy removed.
        ContainersByValueType.Add(valueKind, CreateValueTypeContainer(container))
        ExtendedContainersByValueType.Add(valueKind, CreateExtendedContainer(container))
    End Sub

    ''' <summary>
    ''' Returns a DeepCopy with the property dxh removed; only the last occurrence is found and
    ''' removed, e.g. [a, dxh, b] gives [a, b].
    ''' </summary>
    Private Shared Function CreateValueTypeContainer(ByVal container As PropertyContainerDefinition) As PropertyContainerDefinition
        Dim copy As PropertyContainerDefinition
        Dim removeIndex, i As Integer
        removeIndex = -1
        copy = container.DeepCopy()
        For i = 0 To copy.Properties.Count - 1
            If copy.Properties(i) = PropertyType.dxh Then
                removeIndex = i
            End If
        Next
        ' Removing after the scan keeps the loop's indexes valid; if dxh is absent the copy is
        ' returned unchanged.
        If removeIndex <> -1 Then copy.Properties.RemoveAt(removeIndex)
        Return copy
    End Function

    ''' <summary>
    ''' Returns a DeepCopy in which the last bcz becomes cYP and the last bcy is dropped, e.g. [bcy,
    ''' a, bcz] gives [a, cYP].
    ''' </summary>
    Private Shared Function CreateExtendedContainer(ByVal container As PropertyContainerDefinition) As PropertyContainerDefinition
        Dim copy As PropertyContainerDefinition
        Dim replaceIndex, removeIndex, propertyId, i As Integer
        replaceIndex = -1
        removeIndex = -1
        copy = container.DeepCopy()
        For i = 0 To copy.Properties.Count - 1
            propertyId = copy.Properties(i)
            If propertyId = PropertyType.bcz Then
                replaceIndex = i
            ElseIf propertyId = PropertyType.bcy Then
                removeIndex = i
            End If
        Next
        ' The replace must run before the remove: removing first would shift a later replaceIndex
        ' onto the wrong entry.
        If replaceIndex <> -1 Then copy.Properties(replaceIndex) = PropertyType.cYP
        If removeIndex <> -1 Then copy.Properties.RemoveAt(removeIndex)
        Return copy
    End Function
#End Region
#Region "Objects"
    ''' <summary>
    ''' The NAME_OBJECTHEADER child becomes PrimaryContainer; every other child defines one object
    ''' type.
    ''' </summary>
    Private Shared Sub ReadSpecificationObjects()
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 2
            ' Any other child here is taken as an object type; its element name becomes the type
            ' name.
            If Reader.Name = NAME_OBJECTHEADER Then
                PrimaryContainer = ReadContainerDefinition()
            Else
                ReadSpecificationObject()
            End If
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' Registers an object type from its element name and id attribute, then reads its depth 3
    ''' children: sections, property container and system function members.
    ''' </summary>
    Private Shared Sub ReadSpecificationObject()
        Dim obj As ObjectDefinition
        Dim name As String
        ' CInt throws if the id attribute is missing or not numeric.
        obj = CALObject.ObjectType.Add(CInt(Reader.GetAttribute(NAME_ID)), Reader.Name)
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 3
            name = Reader.Name
            If name = NAME_SECTIONS Then
                obj.Sections = New CALObject.Sections.SectionDefinitions
                ReadSpecificationSections(obj.Sections)
                ' An object counts as loaded only when its sections include the NAME_LOADEDSECTION
                ' key.
                obj.IsLoaded = obj.Sections.ContainsKey(NAME_LOADEDSECTION)
            ElseIf name = NAME_OBJECTPROPERTIES Then
                obj.PropertyContainerDefinition = ReadContainerDefinition()
            ElseIf name = NAME_SYSTEMFUNCTIONS Then
                ' Reader.Depth here is the depth of the system functions element, so its members
                ' are read one level below it.
                References.SystemFunctionManager.ObjectMembers.Add(obj.Id, ReadSpecificationMembers(Reader.Depth))
            Else
                ReadUnknown()
            End If
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' Reads the section children one level below the current element into the given definitions,
    ''' so objects and elements can share it.
    ''' </summary>
    Private Shared Sub ReadSpecificationSections(ByVal definitions As CALObject.Sections.SectionDefinitions)
        Dim depth As Integer
        depth = Reader.Depth
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = depth + 1
            ReadSpecificationSection(definitions)
        Loop
        Reader.Read()
        Reader.Read()
    End Sub
#End Region
#Region "Element Reader"
    Private Shared Sub ReadSpecificationElements()
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 2
            ReadSpecificationElementDefinition()
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' Registers an element type from its element name, applies the numeric and flag attributes,
    ''' then reads its depth 3 child groups.
    ''' </summary>
    Private Shared Sub ReadSpecificationElementDefinition()
        Dim element As ElementDefinition
        Dim attribute, name As String
        Dim i As Integer
        element = ElementType.Add(Reader.Name)
        For i = 0 To Reader.AttributeCount - 1
            Reader.MoveToAttribute(i)
            attribute = Reader.Name
            If attribute = NAME_PROPERTYOFFSET Then
                element.PropertyOffset = CInt(Reader.Value)
            ElseIf attribute = NAME_LENGTH Then
                element.Length = CInt(Reader.Value)
            ElseIf attribute = NAME_ISHIDDEN Then
                element.IsHidden = (Reader.Value = NAME_YES)
            ElseIf attribute = NAME_VALUEPROPERTY Then
                ' The value property attribute names a property type, which is turned into its id
                ' through PropertyType.Add.
                element.ContainerPropertyId = PropertyType.Add(Reader.Value).Id
            End If
        Next
        Reader.Read()
        Reader.Read()
        ' Children at depth 3 are the element's groups; any unknown group name throws and stops
        ' the load.
        Do While Reader.Depth = 3
            name = Reader.Name
            If name = NAME_SEQUENCE Then
                ReadSpecificationElementsSequence(element)
            ElseIf name = NAME_PROPERTIES Then
                element.PropertyContainerDefinition = ReadContainerDefinition()
            ElseIf name = NAME_SYSTEMFUNCTIONS Then
                References.SystemFunctionManager.TypeMembers.Add(element.Id, ReadSpecificationMembers(Reader.Depth))
            ElseIf name = NAME_ELEMENTCONTAINERS Then
                ReadSpecificationElementContainers(element)
            ElseIf name = NAME_SECTIONS Then
                element.Sections = New CALObject.Sections.SectionDefinitions
                ReadSpecificationSections(element.Sections)
            Else
                ReadUnknown()
            End If
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' Each depth 4 child adds one property location to the element, in document order.
    ''' </summary>
    Private Shared Sub ReadSpecificationElementsSequence(ByVal element As ElementDefinition)
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 4
            ReadSpecificationElementSequence(element)
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' The child's element name gives the property id and its position attribute the position.
    ''' </summary>
    Private Shared Sub ReadSpecificationElementSequence(ByVal element As ElementDefinition)
        Dim location As New PropertyLocation
        Dim name As String
        Dim i As Integer
        name = Reader.Name
        location.PropertyId = PropertyType.Add(name).Id
        For i = 0 To Reader.AttributeCount - 1
            Reader.MoveToAttribute(i)
            If Reader.Name = NAME_POSITION Then
                location.Position = CInt(Reader.Value)
            End If
        Next
        ' Locations are appended in document order; nothing here sorts them by Position.
        element.Properties.Add(location)
        Reader.Read()
        Reader.Read()
    End Sub

    Private Shared Sub ReadSpecificationElementContainers(ByVal element As ElementDefinition)
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 4
            ' VB evaluates arguments left to right, so the child's name is taken as the key before
            ' ReadContainerDefinition moves the reader on.
            element.PropertyContainers.Add(Reader.Name, ReadContainerDefinition())
        Loop
        Reader.Read()
        Reader.Read()
    End Sub
#End Region
#Region "Property Options"
    ''' <summary>
    ''' Each depth 2 child is an option set for one property.
    ''' </summary>
    Private Shared Sub ReadSpecificationPropertyOptions()
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 2
            ReadSpecificationPropertyOptionSet()
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    Private Shared Sub ReadSpecificationPropertyOptionSet()
        Dim propertyId As Integer
        Dim value As String
        ' Mid from position 6 drops the first five characters of the element name and keeps the
        ' rest as the property id, e.g. "Xxxxx37" gives 37; CInt throws if the rest is not
        ' numeric.
        propertyId = CInt(Mid(Reader.Name, 6))
        ' The first attribute's value is passed unchanged to every option read from this set.
        value = mXml.GetAttribute(0)
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 3
            ReadSpecificationPropertyOption(propertyId, value)
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' Splits the option string on NAME_OPTIONSEPARATOR into two parallel lists, one as written and
    ''' one upper-cased, so index i means the same option in both; e.g. "Yes", separator, "No" gives
    ''' [Yes, No] and [YES, NO].
    ''' </summary>
    Private Shared Sub SetPropertyOptions(ByVal propertyId As Integer, ByVal options As String)
        Dim values As New StringCollection
        Dim upperValues As New StringCollection
        Dim value As String
        For Each value In Split(options, NAME_OPTIONSEPARATOR)
            values.Add(value)
            upperValues.Add(value.ToUpper())
        Next
        ' Each call replaces any options the property already had, rather than adding to them.
        PropertyType.GetById(propertyId).Options = values
        PropertyType.GetById(propertyId).UpperOptions = upperValues
    End Sub
#End Region
#Region "System Functions"
    ''' <summary>
    ''' depth is the depth of the parent element; members are its children one level below, read
    ''' until the parent's end tag.
    ''' </summary>
    Private Shared Function ReadSpecificationMembers(ByVal depth As Integer) As References.Members
        Dim members As New References.Members
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = depth + 1
            ReadSpecificationMember(members)
        Loop
        Reader.Read()
        Reader.Read()
        Return members
    End Function

#Region "InstanceSystemFunctions"
    ''' <summary>
    ''' Creates a new system function.
    ''' </summary>
    ''' <param name="name">The name of the system function.</param>
    ''' <param name="entityType">The enity type needed before the system function 
    ''' can be accessed.</param>
    ''' <param name="returnValue">The value type of the function.</param>
    ''' <param name="length">The length should the value be a text type.</param>
    ''' <param name="returnValueName">The name of the return value.</param>
    ''' <param name="returnValueOptional">Determines if a return value can exist or not.</param>
    ''' <param name="parameters">The parameters of the function.</param>
    ''' <returns>A system function entity.</returns>
    Private Shared Function SystemFunction(ByVal name As String, _
                                           ByVal entityType As References.Entities.EntityType, _
                                           ByVal returnValue As CALObject.ValueType, _
                                           ByVal length As Integer, _
                                           ByVal returnValueName As String, _
                                           ByVal returnValueOptional As Boolean, _
                                           ByVal parameters As References.Parameters _
                                           ) As References.Entities.EntitySystemFunction

        Dim value As New References.Entities.EntitySystemFunction
        With value
            .EntityType = entityType
            .Name = name
            ' The return value is stored as a Value built from the value type and the text length.
            .ReturnValue = New CALObject.Value(returnValue, length)
            .ReturnValueName = returnValueName
            .ReturnValueOptional = returnValueOptional
            .Parameters = parameters
        End With
        Return value
    End Function

#End Region
    ''' <summary>
    ''' Takes the depth from the current element and adds each child, in order, as one parameter.
    ''' </summary>
    Private Shared Function ReadSpecificationSystemFunctionParameters() As References.Parameters
        Dim parameters As New References.Parameters
        Dim depth As Integer
        depth = Reader.Depth
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = depth + 1
            Call parameters.ParameterList.Add(ReadSpecificationSystemFunctionParameter())
        Loop
        Reader.Read()
        Reader.Read()
        Return parameters
    End Function

    Private Shared Sub ReadSpecificationSystemFunctions()
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 2
            ReadSpecificationSystemFunction()
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    ''' <summary>
    ''' Builds a system group entity named after the element and registers it in the in-scope or the
    ''' general function list, according to the in-scope attribute.
    ''' </summary>
    Private Shared Sub ReadSpecificationSystemFunction()
        Dim name, attribute As String
        Dim inScope As Boolean
        Dim objectTypeId, i As Integer
        Dim entity As SystemGroupEntity
        Dim functionInstance As Identification.Instance
        name = Reader.Name
        For i = 0 To Reader.AttributeCount - 1
            Reader.MoveToAttribute(i)
            attribute = Reader.Name
            If attribute = NAME_INSCOPE Then
                inScope = (Reader.Value = NAME_YES)
            ElseIf attribute = NAME_OBJECTTYPE Then
                ' GetByKey resolves the object type attribute to an id; without that attribute
                ' objectTypeId stays 0.
                objectTypeId = CALObject.ObjectType.GetByKey(Reader.Value).Id
            End If
        Next
        entity = New SystemGroupEntity
        entity.EntityType = References.Entities.EntityType.SystemGroup
        entity.Name = name
        ' An id of 0 means no object type, so the entity's ObjectType is left as it is.
        If objectTypeId <> 0 Then entity.ObjectType = objectTypeId
        functionInstance = New Identification.Instance
        functionInstance.Name = name
        functionInstance.Entity = entity
        ' The depth is passed as 2, the depth of this group element, rather than Reader.Depth,
        ' since after the attribute loop the reader may sit on an attribute node one level deeper.
        functionInstance.Entity.SystemMembers = ReadSpecificationMembers(2)
        ' The instance is keyed by its name in the chosen list.
        If inScope Then
            References.SystemFunctionManager.SystemFunctionsInScope.KeyedInstances.Add(name, functionInstance)
        Else
            References.SystemFunctionManager.SystemFunctions.KeyedInstances.Add(name, functionInstance)
        End If
    End Sub

    Private Shared Sub ReadSpecificationValueTypeMembers()
        Reader.Read()
        Reader.Read()
        Do While Reader.Depth = 2
            ReadSpecificationValueTypeMember()
        Loop
        Reader.Read()
        Reader.Read()
    End Sub

    Private Shared Sub ReadSpecificationValueTypeMember()
        Dim valueKind As CALObject.ValueType
        ' The child's element name must parse as a ValueType; its members are then keyed by that
        ' value type.
        valueKind = DirectCast([Enum].Parse(GetType(CALObject.ValueType), Reader.Name), CALObject.ValueType)
        References.SystemFunctionManager.MembersByValueType.Add(valueKind, ReadSpecificationMembers(Reader.Depth))
    End Sub
#End Region
#End Region
#Region "Read Methods"
    ''' <summary>
    ''' Throws on purpose so LoadSpecifications stops at the first unexpected element and reports
    ''' its line, instead of skipping it.
    ''' </summary>
    Private Shared Sub ReadUnknown()
        Throw New Exception(Msg(305))
    End Sub
#End Region
#End Region
End Class
