Namespace CALObject.Properties
''' <summary>
''' Base of every property class. A plain property keeps its value in Text; derived classes parse
''' Text into their own members (ParseText) and write them back (RebuildText).
''' </summary>
Public MustInherit Class PropertyBase
    Implements IProperty

#Region "Private Variables"
    Private mParent As IPropertyContainer
    Private mRange As New Navigate.Range
    Private mValueRange As New Navigate.Range
    Private mPropertyId As Integer
    Private mText As String
#End Region

#Region "Public Properties"
    Public Property Parent() As IPropertyContainer Implements IProperty.Parent
        Get
            Return mParent
        End Get
        Set(ByVal value As IPropertyContainer)
            mParent = value
        End Set
    End Property

    Public Property Range() As Navigate.Range Implements IProperty.Range
        Get
            Return mRange
        End Get
        Set(ByVal value As Navigate.Range)
            mRange = value
        End Set
    End Property

    Public Property ValueRange() As Navigate.Range Implements IProperty.ValueRange
        Get
            Return mValueRange
        End Get
        Set(ByVal value As Navigate.Range)
            mValueRange = value
        End Set
    End Property

    Public Property PropertyId() As Integer Implements IProperty.PropertyId
        Get
            Return mPropertyId
        End Get
        Set(ByVal value As Integer)
            mPropertyId = value
        End Set
    End Property

    Friend Overridable Property Text() As String Implements IProperty.Text
        Get
            Return mText
        End Get
        Set(ByVal value As String)
            mText = value
        End Set
    End Property

    ''' <summary>
    ''' Text by default. Setting it stores the value as Text and parses it again.
    ''' </summary>
    Friend Overridable Property PropertyGridValue() As Object Implements IProperty.PropertyGridValue
        Get
            Return Text
        End Get
        Set(ByVal value As Object)
            If value Is Nothing Then
                Text = Nothing
            Else
                Text = value.ToString()
            End If
            ParseText()
        End Set
    End Property

    Friend Overridable ReadOnly Property ErrorMessage() As String Implements IProperty.ErrorMessage
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>   The name given by the specification for PropertyId.   </summary>
    Friend Overridable ReadOnly Property PropertyName() As String
        Get
            Dim definition As PropertyDefinition = PropertyType.GetById(PropertyId)
            If definition Is Nothing Then
                Return Nothing
            End If
            Return definition.Name
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>   Nothing to parse for a plain text value.   </summary>
    Friend Overridable Sub ParseText() Implements IProperty.ParseText
    End Sub

    ''' <summary>   Nothing to rebuild for a plain text value: Text is the value.   </summary>
    Friend Overridable Sub RebuildText() Implements IProperty.RebuildText
    End Sub

    ''' <summary>
    ''' Reads the value at the reader (up to the ';' or the space before the closing brace, over
    ''' several lines where it goes on) into Text, and parses it.
    ''' </summary>
    Friend Overridable Sub Read(ByVal reader As Conversion.ObjReader) Implements IProperty.Read
        ValueRange.StartLocation = reader.Location
        Text = reader.ReadReference()
        ValueRange.EndLocation = reader.Location
        ParseText()
    End Sub

    ''' <summary>
    ''' Writes "Name=value;" and ends the line. With afterPromoted the line is left open, with no
    ''' ';' or line end, for the element that holds the property to close.
    ''' </summary>
    Friend Overridable Sub Write(ByVal codeBuilder As Conversion.CodeBuilder, ByVal startPos As Integer, ByVal afterPromoted As Boolean, ByVal addSpaces As Boolean) Implements IProperty.Write
        If addSpaces Then
            codeBuilder.Code.Append(Space(startPos))
        End If
        codeBuilder.Code.Append(PropertyName & ObjCode.colSep & PromotedCALCode())
        If afterPromoted Then
            Return
        End If
        codeBuilder.Code.AppendLine(";")
    End Sub

    ''' <summary>   Takes the value of an element column as Text, and parses it.   </summary>
    Friend Overridable Sub ReadPromoted(ByVal propValue As String) Implements IProperty.ReadPromoted
        Text = propValue
        ParseText()
    End Sub

    ''' <summary>   The value as written in C/AL, as a property or in a column of its element.   </summary>
    Friend Overridable Function PromotedCALCode() As String Implements IProperty.PromotedCALCode
        Return Text
    End Function

    ''' <summary>   A plain property refers to no object.   </summary>
    Friend Overridable Sub GetReferences(ByVal existingReferences As System.Collections.Specialized.StringCollection, ByVal references As System.Collections.ObjectModel.Collection(Of Global.RalvaRel.Navgate.Parsing.References.Reference)) Implements IProperty.GetReferences
    End Sub

    ''' <summary>   Reports ErrorMessage on the value when the value is not valid.   </summary>
    Friend Overridable Sub Parse(ByVal parser As Parsing.Parser) Implements IProperty.Parse
        If Not Valid() Then
            parser.CodeMessages.Add(ValueRange, ErrorMessage, parser.ActiveParseObject.Obj)
        End If
    End Sub

    Friend Overridable Function ValidPropertyGridValue(ByVal propertyValue As Object) As Boolean Implements IProperty.ValidPropertyGridValue
        Return True
    End Function

    ''' <summary>
    ''' True when the definition of the parent allows this property. An unknown property is always
    ''' parsed, so that it is reported.
    ''' </summary>
    Friend Overridable Function PropertyInContainer(ByVal parser As Parsing.Parser) As Boolean Implements IProperty.PropertyInContainer
        If PropertyId = PropertyType.Unknown OrElse Parent Is Nothing Then
            Return True
        End If
        If Parent(False) Is Nothing Then
            Return True
        End If
        Return PropertyFunctions.PropertyInContainerDefinition(Parent, PropertyId)
    End Function
#End Region

#Region "Protected Methods"
    Protected Overridable Function Valid() As Boolean
        Return True
    End Function

    ''' <summary>   Adds a reference to the object once; existingReferences holds the keys added.   </summary>
    Protected Sub SaveReference(ByVal existingReferences As System.Collections.Specialized.StringCollection, ByVal references As System.Collections.ObjectModel.Collection(Of Global.RalvaRel.Navgate.Parsing.References.Reference), ByVal objectType As Integer, ByVal objectNo As Integer, ByVal name As String, ByVal isExternal As Boolean)
        Dim key As String = String.Format("{0}:{1}:{2}", objectType, objectNo, UCase(name))
        If existingReferences.Contains(key) Then
            Exit Sub
        End If
        existingReferences.Add(key)
        Dim reference As New Global.RalvaRel.Navgate.Parsing.References.Reference
        reference.ObjectType = objectType
        reference.ObjectNo = objectNo
        reference.ObjectName = name
        reference.IsExternal = isExternal
        references.Add(reference)
    End Sub

    Protected Function ParentRelatedTableNo() As Integer
        Dim provider As IRelationProvider = TryCast(Parent, IRelationProvider)
        If provider Is Nothing Then
            Return 0
        End If
        Return provider.RelatedTableNo()
    End Function

    Protected Function ParentFilterTableNo() As Integer
        Dim provider As IRelationProvider = TryCast(Parent, IRelationProvider)
        If provider Is Nothing Then
            Return 0
        End If
        Return provider.FilterTableNo()
    End Function

    ''' <summary>
    ''' Writes Text as the value of a trigger that holds no procedure, then ';' and the line end.
    ''' Each later line of the text is indented to startPos + 2, the column after "Name=".
    ''' </summary>
    Protected Sub AddCALCodeProperty(ByVal sb As System.Text.StringBuilder, ByVal startPos As Integer)
        Dim lines As String() = Split(Replace(Text & "", vbCrLf, vbLf), vbLf)
        For index As Integer = 0 To lines.Length - 1
            If index > 0 Then
                sb.AppendLine()
                sb.Append(Space(startPos + 2))
            End If
            sb.Append(lines(index))
        Next
        sb.AppendLine(";")
    End Sub

    ''' <summary>
    ''' The object type whose name stands for a numeric grid value, taken from the value kind of
    ''' the property; 0 when the value is no object number.
    ''' </summary>
    Protected Function GridValueObjectType() As Integer
        Dim definition As PropertyDefinition = PropertyType.GetById(PropertyId)
        If definition Is Nothing Then
            Return 0
        End If
        Select Case definition.PropertyValueType
            Case PropertyValueType.TableNo, PropertyValueType.TableInteger
                Return ObjectType.Table
            Case PropertyValueType.PageNo, PropertyValueType.PageName
                Return ObjectType.Page
            Case PropertyValueType.FormNo
                Return ObjectType.Form
        End Select
        Return 0
    End Function
#End Region

End Class
End Namespace
