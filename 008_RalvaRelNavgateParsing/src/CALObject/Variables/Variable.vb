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

    ''' <summary>
    ''' Reads one declaration of container from the C/AL text at the reader: Name@Id : Type, after
    ''' any words before the name (such as the by-reference mark), or ": Type" for an unnamed return
    ''' value. The type runs up to ';', ')' (or ChrW(4), ChrW(22), as Procedure writes them) or the
    ''' line end outside quotes and brackets; the reader stops there, past the ';' of a parameter.
    ''' </summary>
    Friend Sub Parse(container As IVariableContainer, reader As ObjReader)
        Parent = container
        Range.StartLocation = reader.Location
        If reader.ActiveCharacter() <> 58 Then
            Dim nameStart As Location = reader.Location
            Name = reader.GetEscaped(34, 64, 32, 59, 41)
            Do While reader.ActiveCharacter() = 32 AndAlso reader.CALCode(reader.OffSet + 1) <> 58
                AddModifier(Name)
                reader.SkipSpace()
                nameStart = reader.Location
                Name = reader.GetEscaped(34, 64, 32, 59, 41)
            Loop
            NameRange = New Range(nameStart, reader.Location)
            If reader.ActiveCharacter() = 64 Then
                reader.OffSet += 1
                Integer.TryParse(reader.ReadTill(32, 58), Id)
            End If
            reader.ReadTill(58, 59, 41, -1)
        End If

        Dim typeStart As Integer = reader.OffSet
        If reader.ActiveCharacter() = 58 Then
            reader.SkipSpace()
            typeStart = reader.OffSet
            Dim quote As Byte = 0
            Dim depth As Integer = 0
            Do Until reader.AtLineEnd()
                Dim character As Byte = reader.ActiveCharacter()
                If quote <> 0 Then
                    If character = quote Then quote = 0
                ElseIf character = 34 OrElse character = 39 Then
                    quote = character
                ElseIf character = 40 OrElse character = 91 Then
                    depth += 1
                ElseIf character = 41 OrElse character = 93 OrElse character = 22 Then
                    If depth = 0 Then Exit Do
                    depth -= 1
                ElseIf (character = 59 OrElse character = 4) AndAlso depth = 0 Then
                    Exit Do
                End If
                reader.OffSet += 1
            Loop
        End If
        ReadType(Trim(Encoding.Default.GetString(reader.CALCode, typeStart, reader.OffSet - typeStart)))
        Range.EndLocation = reader.Location
        If VariableType = VariableType.Parameter AndAlso (reader.ActiveCharacter() = 59 OrElse reader.ActiveCharacter() = 4) Then reader.OffSet += 1
    End Sub

    ''' <summary>
    ''' The value of a type text: the type word with its [length], object number, option values
    ''' ('a,b'), text constant ('ENU=...') or array dimensions (ARRAY [n] OF type); the words after it
    ''' that the specification names become properties.
    ''' </summary>
    Private Sub ReadType(text As String)
        If text.StartsWith("'") Then
            Value = New Value(ValueType.Option)
            Options = New Collection(Of String)
            For Each item As String In Split(Replace(Mid(text, 2, Len(text) - 2), "''", "'"), ",")
                Options.Add(item)
            Next
            Return
        End If

        Dim wordEnd As Integer = InStr(text, " ")
        Dim bracket As Integer = InStr(text, "[")
        If bracket > 0 AndAlso (wordEnd = 0 OrElse bracket < wordEnd) Then wordEnd = bracket
        Dim rest As String = If(wordEnd = 0, "", LTrim(Mid(text, wordEnd)))
        Dim kind As ValueType
        If Not [Enum].TryParse(If(wordEnd = 0, text, Left(text, wordEnd - 1)), True, kind) Then kind = ValueType.Unknown
        Value = New Value(kind)

        If rest.StartsWith("[") Then
            Dim dimensions As String = Mid(rest, 2, InStr(rest, "]") - 2)
            rest = LTrim(Mid(rest, InStr(rest, "]") + 1))
            If kind = ValueType.Array Then
                ReadType(Mid(rest, InStr(rest, " ") + 1))
                Value.AddDimensions(dimensions)
                Return
            End If
            Integer.TryParse(dimensions, Value.Length)
        End If

        If rest.StartsWith("'") OrElse rest.StartsWith("""") Then
            Dim quote As String = Left(rest, 1)
            Dim closing As Integer = InStrRev(rest, quote)
            Dim quoted As String = Replace(Mid(rest, 2, closing - 2), quote & quote, quote)
            rest = LTrim(Mid(rest, closing + 1))
            If kind = ValueType.TextConst Then
                Captions = New Captions
                Captions.ParseText(quoted)
            End If
        End If

        For Each word As String In Split(rest, " ")
            If IsNumeric(word) AndAlso Value.ObjectNo = 0 Then
                Value.ObjectNo = CInt(word)
            Else
                AddModifier(word)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A word of the declaration that the specification names as a property (such as the
    ''' by-reference or temporary mark) becomes that property, set to Yes.
    ''' </summary>
    Private Sub AddModifier(word As String)
        Dim definition As PropertyDefinition = PropertyType.GetByKey(word)
        If definition IsNot Nothing Then Properties.Add(PropertyType.CreateNew(Me, definition.Id, "Yes"))
    End Sub

    ''' <summary>
    ''' Checks the types the declaration refers to: an object type with a number must name an
    ''' object that exists.
    ''' </summary>
    Friend Sub Parse(parser As Parser)
        If Value Is Nothing OrElse Value.ObjectNo = 0 OrElse Value.ValueType <= ValueType.None OrElse Value.ValueType >= ValueType.Action Then Return
        If References.ReferenceManager.GetObjectSnapshot(CInt(Value.ValueType), Value.ObjectNo) Is Nothing Then
            parser.CodeMessages.Add(Range, String.Format(Compiler.SyntaxNodes.ErrorLang.UnknownObject, Value.ValueType, Value.ObjectNo), parser.ActiveParseObject.Obj)
        End If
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
                texts.Add(item.LanguageCode & ObjCode.languageSep & item.Value)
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
