Imports System.Collections.ObjectModel
Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Parsing

Namespace CALObject.Variables
''' <summary>
''' One variable, parameter or return value of an <see cref="IVariableContainer"/>. Its
''' properties (captions, options and the like) make it an <see cref="IPropertyContainer"/>.
''' </summary>
Public NotInheritable Class Variable
    Implements IPropertyContainer

#Region "Properties"

    Public Property Id As Integer
    Public Property Name As String
    Public Property Parent As IVariableContainer
    Public Property VariableType As VariableType
    Public Property Value As Value
    Public Property Range As New Range Implements IPropertyContainer.Range
    Public Property NameRange As New Range
    Public Property Captions As Captions
    Public Property Options As Collection(Of String)
    Public Property Properties As New Collection(Of IProperty) Implements IPropertyContainer.Properties

#End Region

#Region "Reading and writing"

    ''' <summary>   Reads one declaration of container from the C/AL text at the reader.   </summary>
    Friend Sub Parse(container As IVariableContainer, reader As ObjReader)
        Throw New NotImplementedException("[P2]")
    End Sub

    ''' <summary>   Checks the types the declaration refers to.   </summary>
    Friend Sub Parse(parser As Parser)
        Throw New NotImplementedException("[P3]")
    End Sub

    ''' <summary>   Writes the declaration, indented by startPos.   </summary>
    Friend Sub AppendDefinition(sb As StringBuilder, startPos As Integer)
        sb.Append(Space(startPos))
        ' A return value without a name is written as its type alone.
        If Not String.IsNullOrEmpty(Name) Then
            sb.Append(ParseFunctions.EscapeName(Name) & "@" & Id & " ")
        End If
        sb.Append(": ")
        If Value Is Nothing Then
            Return
        End If
        If Value.Dimensions IsNot Nothing Then
            sb.Append("ARRAY [" & String.Join(",", Value.Dimensions) & "] OF ")
        End If
        If Value.ValueType = ValueType.Option AndAlso Options IsNot Nothing AndAlso Options.Count > 0 Then
            sb.Append("'" & Replace(String.Join(",", Options), "'", "''") & "'")
            Return
        End If
        sb.Append(Value.ValueType.ToString())
        If Value.ObjectNo <> 0 Then
            sb.Append(" " & Value.ObjectNo)
        ElseIf Value.Length > 0 Then
            sb.Append("[" & Value.Length & "]")
        End If
        If Captions IsNot Nothing AndAlso Captions.Items.Count > 0 Then
            Dim texts As New List(Of String)
            For Each item As Caption In Captions.Items
                texts.Add(item.LanguageCode & ObjCode.colSep2 & item.Value)
            Next
            sb.Append(" '" & Replace(String.Join(";", texts), "'", "''") & "'")
        End If
    End Sub

#End Region

#Region "IPropertyContainer Members"

    Public ReadOnly Property PropertyPrefix As String Implements IPropertyContainer.PropertyPrefix
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' The definition of the variable's value type; mainType gives the full one, otherwise the one
    ''' without the properties a variable does not show.
    ''' </summary>
    Public ReadOnly Property PropertyContainerDefinition(mainType As Boolean) As PropertyContainerDefinition Implements IPropertyContainer.PropertyContainerDefinition
        Get
            Dim containers = If(mainType, Specifications.ValueTypeContainers, Specifications.ContainersByValueType)
            If Value IsNot Nothing AndAlso containers.ContainsKey(Value.ValueType) Then
                Return containers(Value.ValueType)
            End If
            Return Specifications.SecondaryContainer
        End Get
    End Property

    Public Function GetPropertyByPropertyType(propertyId As Integer) As IProperty Implements IPropertyContainer.GetPropertyByPropertyType
        Select Case propertyId
            Case PropertyType.Id
                Return PropertyType.CreateNew(Me, propertyId, CStr(Id))
            Case PropertyType.Name
                Return PropertyType.CreateNew(Me, propertyId, Name)
        End Select
        If Properties IsNot Nothing Then
            For Each p As IProperty In Properties
                If p.PropertyId = propertyId Then
                    Return p
                End If
            Next
        End If
        Return Nothing
    End Function

    Public Function PropertyVisible(propertyId As Integer) As Boolean Implements IPropertyContainer.PropertyVisible
        Return True
    End Function

    Public Function ValidPropertyGridValue(propertyId As Integer, propertyValue As Object) As Boolean Implements IPropertyContainer.ValidPropertyGridValue
        Return PropertyFunctions.PropertyInContainerDefinition(Me, propertyId)
    End Function

    Public Sub SetPropertyGridValue(propertyId As Integer, propertyValue As Object) Implements IPropertyContainer.SetPropertyGridValue
        Select Case propertyId
            Case PropertyType.Id
                Id = CInt(propertyValue)
            Case PropertyType.Name
                Name = propertyValue.ToString()
            Case Else
                Dim gridProperty As IProperty = GetPropertyByPropertyType(propertyId)
                If gridProperty Is Nothing Then
                    PropertyFunctions.InsertProperty(Me, propertyId, propertyValue)
                Else
                    gridProperty.PropertyGridValue = propertyValue
                End If
        End Select
    End Sub

    Public Function GetCal() As String Implements IPropertyContainer.GetCal
        Dim sb As New StringBuilder
        AppendDefinition(sb, 0)
        Return sb.ToString()
    End Function

    Public Function DefaultValue(propertyId As Integer) As Object Implements IPropertyContainer.DefaultValue
        Return CALObject.Properties.PropertyContainerDefinition.ResolveDefaultValue(Me, propertyId)
    End Function

    Public Function CanResetProperty(propertyId As Integer) As Boolean Implements IPropertyContainer.CanResetProperty
        Return CALObject.Properties.PropertyContainerDefinition.IsPropertyVisibleFor(Me, propertyId)
    End Function

#End Region

End Class
End Namespace
