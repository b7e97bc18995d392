Namespace CALObject.Properties
''' <summary>
''' Registry of the property kinds. The ids used by the code are fixed here; the specification gives
''' each its name (and value kind) and adds the kinds the code does not name.
''' </summary>
Public NotInheritable Class PropertyType

#Region "Declarations"
    ''' <summary>
    ''' Both maps hold the same definition objects. The id map is sorted by id, and the name map
    ''' compares names ignoring case.
    ''' </summary>
    Private Shared Property DefinitionsById As SortedDictionary(Of Integer, PropertyDefinition) = New SortedDictionary(Of Integer, PropertyDefinition)

    Private Shared Property DefinitionsByKey As Dictionary(Of String, PropertyDefinition) = New Dictionary(Of String, PropertyDefinition)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' 55 is the highest fixed id below (Enabled). Names added without an id therefore get 56, 57
    ''' and so on.
    ''' </summary>
    Private Shared Property LastPropertyId As Integer = 55
#End Region

#Region "Property ids"
    ''' <summary>
    ''' These ids are fixed in code. A definition exists for one only after the specification
    ''' registers a name under it, so GetById can still return Nothing for a fixed id.
    ''' </summary>
    Public Shared Property Id As Integer = 1
    Public Shared Property Name As Integer = 2
    Public Shared Property ObjectType As Integer = 3
    Public Shared Property ObjectNo As Integer = 4
    Public Shared Property [Date] As Integer = 5
    Public Shared Property Time As Integer = 6
    Public Shared Property Modified As Integer = 7
    Public Shared Property VersionList As Integer = 8
    ''' <summary>
    ''' GetPropertyId falls back to this id for unregistered names, and CreateNew always makes a
    ''' PropertyUnknown for it.
    ''' </summary>
    Public Shared Property Unknown As Integer = 9
    Public Shared Property [Event] As Integer = 10
    Public Shared Property EventType As Integer = 11
    Public Shared Property ObjectCodeunitSubtype As Integer = 12
    Public Shared Property KeyHasOption As Integer = 13
    Public Shared Property KeyHasOptionByte As Integer = 14
    Public Shared Property DataSource As Integer = 15
    Public Shared Property UpgradeType As Integer = 16
    Public Shared Property TransactionModel As Integer = 17
    Public Shared Property TestType As Integer = 18
    Public Shared Property SourceExpression As Integer = 19
    Public Shared Property Sections As Integer = 20
    Public Shared Property RowType As Integer = 21
    Public Shared Property QueryElementType As Integer = 22
    Public Shared Property OnMissingPermission As Integer = 23
    Public Shared Property OnMissingLicense As Integer = 24
    Public Shared Property Local As Integer = 25
    Public Shared Property IncludeSender As Integer = 26
    Public Shared Property HandlerFunctions As Integer = 27
    Public Shared Property GlobalVarAccess As Integer = 28
    Public Shared Property FieldType As Integer = 29
    Public Shared Property FieldClass As Integer = 30
    Public Shared Property EventPublisherObject As Integer = 31
    Public Shared Property EventFunction As Integer = 32
    Public Shared Property CalcFormula As Integer = 33
    Friend Shared Property bcG As Integer = 34
    Friend Shared Property bcJ As Integer = 35
    Friend Shared Property bcK As Integer = 36
    Friend Shared Property bcL As Integer = 37
    Friend Shared Property bcN As Integer = 38
    Friend Shared Property bcO As Integer = 39
    Friend Shared Property bcR As Integer = 40
    Friend Shared Property bcS As Integer = 41
    Friend Shared Property bcT As Integer = 42
    Friend Shared Property bcU As Integer = 43
    Friend Shared Property bcX As Integer = 44
    Friend Shared Property bcy As Integer = 45
    Friend Shared Property bcZ As Integer = 46
    Friend Shared Property bdd As Integer = 47
    Friend Shared Property DataLength As Integer = 48
    Friend Shared Property DataType As Integer = 49
    Friend Shared Property LinkTable As Integer = 50
    Friend Shared Property bdq As Integer = 51
    Friend Shared Property DataItemTable As Integer = 52
    Friend Shared Property cYP As Integer = 53
    Friend Shared Property dxh As Integer = 54
    Friend Shared Property Enabled As Integer = 55
#End Region

#Region "Methods"
    ''' <summary>   The definition of the id, or Nothing when the specification has none.   </summary>
    Public Shared ReadOnly Property GetById(ByVal propertyId As Integer) As PropertyDefinition
        Get
            ' Any id the specification did not register gives Nothing, which PropertyName and
            ' CreateNew turn into Nothing and PropertyUnknown.
            If DefinitionsById.ContainsKey(propertyId) Then
                Return DefinitionsById(propertyId)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>   The definition of the name, or Nothing.   </summary>
    Public Shared ReadOnly Property GetByKey(ByVal name As String) As PropertyDefinition
        Get
            ' A Nothing name is checked first, since Dictionary.ContainsKey raises
            ' ArgumentNullException for a null key.
            If name IsNot Nothing AndAlso DefinitionsByKey.ContainsKey(name) Then
                Return DefinitionsByKey(name)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>   Returns the definition of the name, adding it with a new id when missing.   </summary>
    Friend Shared Function Add(ByVal name As String) As PropertyDefinition
        ' An existing name, in any case, returns its old definition and id. Only a new name takes
        ' the next free id.
        If DefinitionsByKey.ContainsKey(name) Then
            Return DefinitionsByKey(name)
        End If
        Return Add(LastPropertyId + 1, name)
    End Function

    ''' <summary>   Returns the definition of the name, adding it under the given id when missing.   </summary>
    Friend Shared Function Add(ByVal propertyId As Integer, ByVal name As String) As PropertyDefinition
        ' The name is looked up first, so a name already registered keeps its old id even when a
        ' different id is passed. A Nothing name raises ArgumentNullException here. An id already
        ' held by another name makes DefinitionsById.Add raise ArgumentException before the name
        ' map changes.
        If DefinitionsByKey.ContainsKey(name) Then
            Return DefinitionsByKey(name)
        End If
        Dim definition As New PropertyDefinition(propertyId, name)
        DefinitionsById.Add(propertyId, definition)
        DefinitionsByKey.Add(name, definition)
        ' LastPropertyId stays the largest id seen, so Add(name) never reuses an explicit id.
        ' Example: Add(70, "A") then Add("B") gives B the id 71.
        If propertyId > LastPropertyId Then
            LastPropertyId = propertyId
        End If
        Return definition
    End Function

    ''' <summary>
    ''' This is true when the specification registered the name, compared ignoring case.
    ''' </summary>
    Friend Shared Function HasProperty(ByVal container As IPropertyContainer, ByVal xmlName As String) As Boolean
        Return GetByKey(xmlName) IsNot Nothing
    End Function

    ''' <summary>   The id of the name, or Unknown.   </summary>
    Friend Shared Function GetPropertyId(ByVal container As IPropertyContainer, ByVal xmlName As String) As Integer
        ' Example: an attribute name that ProcedureAttributes reads and the specification lacks
        ' gives Unknown (9). That caller then stores the name on the PropertyUnknown itself.
        Dim definition As PropertyDefinition = GetByKey(xmlName)
        If definition Is Nothing Then
            Return Unknown
        End If
        Return definition.Id
    End Function

    ''' <summary>
    ''' Creates the property class that fits the value kind of the id, in the container. With text
    ''' the property takes it as its value and parses it.
    ''' </summary>
    Friend Shared Function CreateNew(ByVal container As IPropertyContainer, ByVal propertyId As Integer, Optional ByVal text As String = Nothing) As IProperty
        ' The value kind stays Unknown when the id has no definition or is Unknown itself. Such
        ' properties become PropertyUnknown, while a defined kind missing from the list below
        ' becomes PropertyText.
        Dim valueKind As PropertyValueType = PropertyValueType.Unknown
        Dim definition As PropertyDefinition = GetById(propertyId)
        ' Even a definition registered under the Unknown id cannot change the class chosen for it.
        If definition IsNot Nothing AndAlso propertyId <> Unknown Then
            valueKind = definition.PropertyValueType
        End If

        Dim result As PropertyBase
        Select Case valueKind
            Case PropertyValueType.YesNo : result = New PropertyYesNo
            Case PropertyValueType.Caption : result = New PropertyCaption
            Case PropertyValueType.CalcFormula : result = New PropertyCalcFormula
            Case PropertyValueType.Trigger : result = New PropertyProcedure
            Case PropertyValueType.Relation : result = New PropertyRelation
            Case PropertyValueType.Container : result = New PropertyContainer
            Case PropertyValueType.View : result = New PropertyView
            Case PropertyValueType.Link : result = New PropertyLink
            Case PropertyValueType.Integer : result = New TryParseValidator
            Case PropertyValueType.FormNo : result = New FormNoProperty
            Case PropertyValueType.Permissions : result = New PropertyPermissions
            Case PropertyValueType.FieldList : result = New PropertyFieldList
            Case PropertyValueType.AccessByPermission : result = New PropertyAccessByPermission
            Case PropertyValueType.XmlNamespace : result = New PropertyNamespace
            Case PropertyValueType.OptionString : result = New PropertyOptionString
            Case PropertyValueType.TableNo : result = New TableReferenceProperty
            Case PropertyValueType.Unknown : result = New PropertyUnknown
            Case PropertyValueType.TableInteger : result = New ObjectReferenceProperty
            Case PropertyValueType.PageNo : result = New PageNoProperty
            Case PropertyValueType.PageName : result = New PageReferenceProperty
            Case PropertyValueType.CharAllowed : result = New PairedLengthValidator
            Case PropertyValueType.ShortCutKey : result = New KeyProperty
            Case PropertyValueType.Object : result = New ObjectProperty
            Case PropertyValueType.Char : result = New SingleItemValidator
            Case PropertyValueType.LinkReference : result = New ObjectHeaderProperty
            Case Else : result = New PropertyText
        End Select

        ' The id and parent are set before the text is parsed, so ParseText sees them.
        ' PropertyName and GridValueObjectType read PropertyId, and ParentRelatedTableNo reads
        ' Parent.
        result.PropertyId = propertyId
        result.Parent = container
        ' Only Nothing skips parsing, leaving the class's initial members. An empty string is
        ' still stored and parsed, so a PropertyFieldList created with "" gets an empty Fields
        ' collection.
        If text IsNot Nothing Then
            result.Text = text
            result.ParseText()
        End If
        Return result
    End Function
#End Region

End Class
End Namespace
