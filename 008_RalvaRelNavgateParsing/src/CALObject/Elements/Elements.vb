Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.References.Entities

Namespace CALObject.Elements

' Summary:
'     Represent a QueryElement tag <querylement></querylement>
Partial Public NotInheritable Class ElementQueryElement
    Inherits ElementBase

    ''' <summary>
    ''' Identifier Name referenced in code
    ''' </summary>
    ''' <remarks></remarks>
    Private _IdentifierName As String

    ''' <summary>
    ''' Element type string 
    ''' </summary>
    ''' <remarks></remarks>
    Private _ElementTypeText As String

    Private _DataItemTable As Nullable(Of Integer)

    Private _ReturnValue As Value

#Region "Constructor(s)"

    Public Sub New(ByVal parent As IElementContainer)
        MyBase.New(parent)
    End Sub

#End Region ' Constructor(s)


    ''' <summary>
    ''' Collection of select options for Enum
    ''' </summary>
    ''' <remarks></remarks>
    Private _SelectOptions As System.Collections.ObjectModel.Collection(Of String)

#Region "Public Properties"

    ''' <summary>
    ''' Get or Set the querylement options
    ''' </summary>
    ''' <value>A callection of strings.</value>
    ''' <returns>The select options for the querylement</returns>
    Public Property Options() As System.Collections.ObjectModel.Collection(Of String)
        Get
            Return _SelectOptions
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of String))
            _SelectOptions = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the name we use to reference the QueryElement Source table
    ''' </summary>
    ''' <value>Use the name field of element tag to preside name value string</value>
    ''' <returns>Returns string value if name field, or given name</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ColumnName() As String
        Get
            If IsNothing(_IdentifierName) Then
                If IsNothing(Me.Name) Then
                    _IdentifierName = CreateColumnName()
                Else
                    _IdentifierName = Me.Name
                End If
            End If
            Return _IdentifierName
        End Get
    End Property

    ''' <summary>
    ''' Returns the QueryElementType Property Value as string
    ''' </summary>
    ''' <value>ElementTypeText</value>
    ''' <returns>ElementTypeText</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property QueryElementType() As String
        Get
            If IsNothing(_ElementTypeText) Then
                _ElementTypeText = GetPropertyValue(PropertyType.QueryElementType).ToString
            End If

            Return _ElementTypeText
        End Get
    End Property

    Public ReadOnly Property DataItemTableNo() As Integer
        Get
            If _DataItemTable Is Nothing Then
                Dim dataitem As IProperty = GetPropertyByPropertyType(PropertyType.DataItemTable)
                If Not dataitem Is Nothing Then
                    Dim prop As TableReferenceProperty = CType(dataitem, TableReferenceProperty)
                    _DataItemTable = prop.TableNo
                End If
                If _DataItemTable Is Nothing Then _DataItemTable = 0
            End If
            Return CInt(_DataItemTable)
        End Get
    End Property

    ''' <summary>
    ''' Get a queryelement return value
    ''' </summary>
    ''' <param name="tableNo"></param>
    ''' <value></value>
    ''' <returns>Returns a value object </returns>
    Default Public ReadOnly Property ReturnValue(ByVal tableNo As Integer) As Value
        Get
            Dim entity As IEntity = Nothing
            If IsNothing(Me._ReturnValue) Then
                If tableNo <> 0 Then

                    ' schema source
                    Dim tableMembers As Members = ReferenceManager.GetPublicMembers(ObjectType.Table, tableNo)
                    Dim srcPro As IProperty = GetPropertyByPropertyType(PropertyType.DataSource)
                    If Not srcPro Is Nothing Then
                        If Not IsNothing(tableMembers) Then
                            entity = tableMembers.FindEntity(Trim(srcPro.Text))
                        End If

                        If Not IsNothing(entity) Then
                            Me._ReturnValue = entity.ReturnValue
                            If entity.ReturnValue.ValueType = ValueType.Option AndAlso entity.EntityType = EntityType.Field Then
                                Dim fld As FieldEntity = CType(entity, FieldEntity)
                                Me.Options = fld.Options
                            End If
                        End If
                    End If

                    Dim sourcePro As IProperty = GetPropertyByPropertyType(PropertyType.bcZ)
                    If Not sourcePro Is Nothing Then
                        If sourcePro.Text = "|PJQK" Then
                            Me._ReturnValue = New Value(ValueType.Integer)
                        End If
                    End If
                End If
            End If

            If IsNothing(Me._ReturnValue) Then
                Me._ReturnValue = New Value(ValueType.Value)
            End If
            Return Me._ReturnValue
        End Get
    End Property

#End Region ' Public Properties

#Region "Private Methods"

    ''' <summary>
    ''' Create a meningful varible name for this elements Query Control
    ''' </summary>
    ''' <returns>Column name for queryelement</returns>
    ''' <remarks>The column name is built from the queryelement return value reference and its datasource</remarks>
    Private Function CreateColumnName() As String
        Dim sb As New System.Text.StringBuilder()
        Dim separated As Boolean = True
        Dim rval As String = Nothing

        ' Do return value field reference
        Dim sourcePro As IProperty = GetPropertyByPropertyType(PropertyType.bcZ)
        If Not IsNothing(sourcePro) Then
            rval = sourcePro.Text
        End If

        ' Do data item
        Dim dataSource As IProperty = GetPropertyByPropertyType(PropertyType.DataSource)
        If IsNothing(dataSource) Then
            Return ""
        End If

        If IsNothing(rval) Then
            rval = dataSource.Text
        Else
            rval = Replace(rval, "`", dataSource.Text)
        End If

        ' Build the name, collapsing separators
        For pos As Integer = 1 To Len(rval)
            Dim ch As String = Mid(rval, pos, 1)
            Select Case ch
                Case ChrW(&H1F), ChrW(&H11), ChrW(&H17), ChrW(&H16), "`", ChrW(&H12), ChrW(&H10)
                    If Not separated Then
                        sb.Append("`")
                        separated = True
                    End If
                Case Else
                    sb.Append(ch)
                    separated = False
            End Select
        Next

        If Not separated Then
            Return sb.ToString()
        End If

        ' Remove trailing separators
        rval = sb.ToString()
        While Right(rval, 1) = "`"
            rval = Mid(rval, 1, Len(rval) - 1)
        End While

        Return rval
    End Function

#End Region ' Private Methods
End Class

End Namespace

Friend NotInheritable Class PageLinkElement
    Inherits ElementBase

#Region "Constructor(s)"

    ''' <summary>
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parent As IElementContainer)
        MyBase.New(parent)
    End Sub

#End Region ' Constructor(s)

#Region "Public Methods"

    ''' <summary>
    ''' Get table id the element relates to 
    ''' </summary>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Overrides Function RelatedTableNo() As Integer
        Dim relationProp As IProperty = GetPropertyByPropertyType(PropertyType.bcO)

        If relationProp IsNot Nothing Then
            Dim pageProperty As PageNoProperty = DirectCast(relationProp, PageNoProperty)
            Return ReferenceManager.ResolveTableNo(ObjectType.Page, pageProperty.PageNo)
        End If

        ' Else return calling tables tableno
        Return MyBase.RelatedTableNo()
    End Function

    ''' <summary>
    ''' The filter table
    ''' </summary>
    ''' <value>
    ''' if related object is valid IRelationProvider return related tableNo, else the related table of this element
    ''' </value>
    ''' <returns>IRelationProvider.RelatedTableNo</returns>
    ''' <remarks></remarks>
    Public Overrides Function FilterTableNo() As Integer
        Dim filterProp As IProperty = GetPropertyByPropertyType(PropertyType.bcR)

        If filterProp IsNot Nothing AndAlso IsNumeric(filterProp.Text) Then
            Dim ref As IElement = Me.Parent.GetElementById(CInt(filterProp.Text))
            If Not IsNothing(ref) Then
                Dim rp As IRelationProvider = ref
                If Not rp Is Nothing Then
                    Return rp.RelatedTableNo
                End If
            End If
        End If

        Return MyBase.RelatedTableNo
    End Function


#End Region ' Public Methods

End Class

Friend NotInheritable Class TableLinkElement
    Inherits ElementBase

#Region "Constructor(s)"

    ''' <summary>
    ''' </summary>
    ''' <param name="parent"></param>
    Public Sub New(ByVal parent As IElementContainer)
        MyBase.New(parent)

    End Sub

#End Region ' Constructor(s)

#Region "Public Methods"

    ''' <summary>
    ''' Get table id the element relates to 
    ''' </summary>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Overrides Function RelatedTableNo() As Integer
        Dim dataSource As IProperty = GetPropertyByPropertyType(PropertyType.bcG)

        If dataSource IsNot Nothing Then
            Dim dsp As TableReferenceProperty = CType(dataSource, TableReferenceProperty)
            Return dsp.TableNo
        End If

        Return MyBase.RelatedTableNo
    End Function


#End Region ' Public Methods

End Class
