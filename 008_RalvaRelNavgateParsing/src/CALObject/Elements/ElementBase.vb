' Provides the shared behaviour for a parsed element that sits inside a container and holds its
' own properties and sections. Id and Name are kept as plain fields but are answered through the
' same property-id lookup as stored properties, so property-grid reads, validation and writes all
' go through GetPropertyByPropertyType. Metadata such as the property container definition and the
' property prefix come from ElementType.GetById(ElementId), so ElementId must be set before those
' are read. Relation table numbers and CAL code generation both defer to Parent.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Parsing

Namespace CALObject.Elements
    Public MustInherit Class ElementBase
        Implements IElement


        Public Property Parent() As IElementContainer Implements IElement.Parent

        Public Sub New(ByVal parent As IElementContainer)
            Me.Parent = parent
        End Sub

        Public Property ElementId() As Integer Implements IElement.ElementId

        Public Property Id() As Integer Implements IElement.Id

        Public Property Name() As String Implements IElement.Name

        ''' <summary>
        ''' Holds only stored properties; Id and Name never live here, so IsEmpty does not count
        ''' them.
        ''' </summary>
        Public Property Properties() As Collections.ObjectModel.Collection(Of IProperty) = New Collections.ObjectModel.Collection(Of IProperty)() Implements IPropertyContainer.Properties

        Public Property Range() As Range = New Range() Implements IPropertyContainer.Range

        Public Property ElementDefinition() As ElementDefinition Implements IElement.ElementDefinition

        ''' <summary>
        ''' True only when there is no stored property and every section, if Sections is set, is
        ''' itself empty; an element carrying just an Id and a Name therefore counts as empty.
        ''' </summary>
        Public Function IsEmpty() As Boolean Implements IElement.IsEmpty
            If Properties.Count > 0 Then
                Return False
            End If
            If Sections IsNot Nothing Then
                For Each s As SectionBase In Sections
                    If Not s.IsEmpty Then
                        Return False
                    End If
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' Has no initializer, unlike Properties, so it may be Nothing; every reader in this class
        ''' checks for that first.
        ''' </summary>
        Public Property Sections() As Collections.ObjectModel.Collection(Of ISection) Implements ISectionContainer.Sections

        ''' <summary>
        ''' Matches on SectionId and returns the first matching section, or Nothing when there is no
        ''' match or Sections is unset.
        ''' </summary>
        Public Function GetSectionBySectionType(ByVal sectionId As Integer) As SectionBase Implements ISectionContainer.GetSectionBySectionType
            If Sections IsNot Nothing Then
                For Each s As SectionBase In Sections
                    If s.SectionId = sectionId Then
                        Return s
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Id and Name are answered with a property newly created from the current field value on
        ''' each call; any other id returns the first stored property with that id, or Nothing.
        ''' </summary>
        Public Overridable Function GetPropertyByPropertyType(ByVal propertyId As Integer) As IProperty Implements IPropertyContainer.GetPropertyByPropertyType
            If propertyId = PropertyType.Id Then
                Return PropertyType.CreateNew(Me, propertyId, CStr(Id))
            End If

            If propertyId = PropertyType.Name Then
                Return PropertyType.CreateNew(Me, propertyId, Name)
            End If

            If Properties IsNot Nothing Then
                For Each p As IProperty In Properties
                    If p.PropertyId = propertyId Then
                        Return p
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Unlike GetPropertyByPropertyType, this scans only stored properties, so Id and Name are
        ''' never found here. A match whose Text is Nothing is skipped and the scan goes on; when
        ''' nothing usable is found, the result is an empty string rather than Nothing.
        ''' </summary>
        Public Function GetPropertyValue(ByVal propertyId As Integer) As Object
            If Properties IsNot Nothing Then
                For Each p As IProperty In Properties
                    If p.PropertyId = propertyId Then
                        If p.Text IsNot Nothing Then
                            Return p.Text
                        End If
                    End If
                Next
            End If

            Return ""
        End Function

        Public Overridable Function CollapsedContent() As String Implements IElement.CollapsedContent
            Return String.Format("", ElementType.GetById(ElementId), Id, Name)
        End Function


        ''' <summary>
        ''' CAL text is produced only when Parent is a section; otherwise the builder is left
        ''' untouched and its empty text is returned.
        ''' </summary>
        Public Function GetCal() As String Implements IPropertyContainer.GetCal
            Dim cb As New CodeBuilder
            Dim s As ISection = TryCast(Me.Parent, ISection)
            If s IsNot Nothing Then
                ObjToCALCode.AddElement(cb, s, Me)
            End If

            Return cb.Code.ToString
        End Function

        ''' <summary>
        ''' With mainType set, the element type's default definition is returned. Otherwise the Text
        ''' of the property named by ElementDefinition.ContainerPropertyId picks a specific
        ''' definition from the type's PropertyContainers. For example, if that Text is a key in
        ''' PropertyContainers, that entry is returned; a missing property or an unknown key falls
        ''' back to the default.
        ''' </summary>
        Public ReadOnly Property PropertyContainerDefinition(ByVal mainType As Boolean) As RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyContainerDefinition Implements IPropertyContainer.PropertyContainerDefinition
            Get
                If mainType Then
                    With Me
                        Return ElementType.GetById(.ElementId).PropertyContainerDefinition
                    End With
                End If

                ' ElementDefinition is dereferenced here, so it must be set whenever mainType is
                ' False.
                Dim p As IProperty = GetPropertyByPropertyType(Me.ElementDefinition.ContainerPropertyId)
                If p IsNot Nothing Then
                    With ElementType.GetById(Me.ElementId).PropertyContainers
                        If .ContainsKey(p.Text) Then
                            Return ElementType.GetById(Me.ElementId).PropertyContainers(p.Text)
                        End If
                    End With

                End If

                Return ElementType.GetById(ElementId).PropertyContainerDefinition
            End Get
        End Property

        ''' <summary>
        ''' An existing property validates the value itself. Otherwise a temporary property is
        ''' created only when the container definition allows the id, and it is dropped after
        ''' validating. Ids outside the definition are rejected.
        ''' </summary>
        Public Function ValidPropertyGridValue(ByVal propertyId As Integer, ByVal propertyValue As Object) As Boolean Implements IPropertyContainer.ValidPropertyGridValue
            Dim existingProperty = GetPropertyByPropertyType(propertyId)
            If existingProperty IsNot Nothing Then
                Return existingProperty.ValidPropertyGridValue(CStr(propertyValue))
            Else
                If PropertyFunctions.PropertyInContainerDefinition(Me, propertyId) Then
                    Dim newProperty = PropertyType.CreateNew(Me, propertyId)
                    Return newProperty.ValidPropertyGridValue(CStr(propertyValue))

                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Id and Name go straight to the fields, with Id converted by CInt, so a non-numeric value
        ''' throws. Any other id updates the existing property, or inserts a new one when none
        ''' exists.
        ''' </summary>
        Public Sub SetPropertyGridValue(ByVal propertyId As Integer, ByVal propertyValue As Object) Implements IPropertyContainer.SetPropertyGridValue
            Select Case propertyId
                Case PropertyType.Id
                    Id = CInt(propertyValue)
                Case PropertyType.Name
                    Name = propertyValue.ToString
                Case Else
                    Dim prp As IProperty = GetPropertyByPropertyType(propertyId)
                    If prp IsNot Nothing Then
                        prp.PropertyGridValue = CStr(propertyValue)
                    Else
                        PropertyFunctions.InsertProperty(Me, propertyId, CStr(propertyValue))
                    End If
            End Select

            ' Setting KeyHasOption also keeps KeyHasOptionByte in step. The upper-cased value is
            ' compared with two fixed texts, each mapped to a fixed two-character value, and any
            ' other value clears it. The nested call uses a different id, so it passes through
            ' Case Else once and does not recurse further.
            If propertyId = PropertyType.KeyHasOption Then
                Dim s As String = propertyValue.ToString.ToUpper
                If s = "KZGK" Then
                    SetPropertyGridValue(PropertyType.KeyHasOptionByte, ChrW(12) & ChrW(15))
                    Return
                End If
                If s = "\P[Z" Then
                    SetPropertyGridValue(PropertyType.KeyHasOptionByte, vbCr & ChrW(15))
                    Return
                End If
                SetPropertyGridValue(PropertyType.KeyHasOptionByte, "")
            End If

        End Sub

        ''' <summary>
        ''' Does nothing here; subclasses that read element text override it.
        ''' </summary>
        Public Overridable Sub Parse(ByVal parser As Parser) Implements IElement.Parse
        End Sub

        Public Property NameRange() As Range = New Range() Implements IElement.NameRange

        Public Property IdRange() As Range = New Range() Implements IElement.IdRange

        ''' <summary>
        ''' Both delegate to the shared definition helpers with this element; whether a property can
        ''' be reset is decided by its visibility.
        ''' </summary>
        Public Function DefaultValue(ByVal propertyId As Integer) As Object Implements IPropertyContainer.DefaultValue
            Return RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyContainerDefinition.ResolveDefaultValue(Me, propertyId)
        End Function

        Public Function CanResetProperty(ByVal propertyId As Integer) As Boolean Implements IPropertyContainer.CanResetProperty
            Return RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyContainerDefinition.IsPropertyVisibleFor(Me, propertyId)
        End Function

        Public Overridable Function PropertyVisible(ByVal propertyId As Integer) As Boolean Implements IPropertyContainer.PropertyVisible
            Return True
        End Function

        ''' <summary>
        ''' The parent's answer is returned, and that answer may itself defer further up the tree;
        ''' the result is 0 when Parent is not a relation provider. RelatedTableNo below follows the
        ''' same rule.
        ''' </summary>
        Public Overridable Function FilterTableNo() As Integer Implements IRelationProvider.FilterTableNo
            Dim p = TryCast(Parent, IRelationProvider)
            If p IsNot Nothing Then
                Return p.FilterTableNo
            End If

            Return 0
        End Function

        Public Overridable Function RelatedTableNo() As Integer Implements IRelationProvider.RelatedTableNo
            Dim p = TryCast(Parent, IRelationProvider)
            If p IsNot Nothing Then
                Return p.RelatedTableNo
            End If

            Return 0
        End Function

        ''' <summary>
        ''' The prefix is the element type's name, so it changes with ElementId.
        ''' </summary>
        Public ReadOnly Property PropertyPrefix() As String Implements IPropertyContainer.PropertyPrefix
            Get
                Return ElementType.GetById(ElementId).Name
            End Get
        End Property


    End Class
End Namespace
