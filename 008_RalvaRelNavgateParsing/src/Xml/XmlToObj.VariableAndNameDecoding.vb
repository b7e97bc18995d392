Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Namespace Xml
Partial Public NotInheritable Class XmlToObj

    ''' <summary>
    ''' Reads one variable element of the given type and moves the reader past it.
    ''' </summary>
    Private Function ReadVariable(ByVal variableType As CALObject.Variables.VariableType, ByVal depth As Integer) As CALObject.Variables.Variable
        Dim ret As New Variable

        ' Read together, parameters, local variables and the return value are told apart by the
        ' name of their element, the name of their VariableType.
        If variableType = VariableType.ProcedureLocalParams Then
            variableType = DirectCast([Enum].Parse(GetType(VariableType), reader.Name), VariableType)
        End If
        ret.VariableType = variableType
        ret.Value = New CALObject.Value

        ' The data type is read like the type and number of an object.
        For i As Integer = 0 To reader.AttributeCount - 1
            reader.MoveToAttribute(i)
            Select Case reader.Name
                Case StaticInitializer.awo("v{")
                    ret.Id = CInt(reader.Value)

                Case StaticInitializer.awo("q^RZ")
                    ret.Name = reader.Value

                Case StaticInitializer.awo("kFOZ")
                    ret.Value.ValueType = DirectCast([Enum].Parse(GetType(CALObject.ValueType), reader.Value), CALObject.ValueType)

                Case StaticInitializer.awo("qP")
                    ret.Value.ObjectNo = CInt(reader.Value)

                Case Else
                    ret.Properties.Add(ReadProperty(ret))
            End Select
        Next

        ' Captions, then options, are read from the elements named as properties of those kinds.
        reader.Read()
        reader.Read()
        If reader.Depth > depth Then
            If PropertyType.GetById(PropertyType.GetPropertyId(ret, reader.Name)).PropertyValueType = PropertyValueType.Caption Then
                ReadCaptions(ret, reader, reader.Depth)
            End If

            If PropertyType.GetById(PropertyType.GetPropertyId(ret, reader.Name)).PropertyValueType = PropertyValueType.OptionString Then
                ReadOptions(ret, reader, reader.Depth)
            End If
            reader.Read()
            reader.Read()
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Reads the export with the names of its elements and attributes unescaped: a name that XML
    ''' cannot hold stands in the file in XML's name escaping (_xHHHH_, XmlConvert.EncodeName).
    ''' </summary>
    Private NotInheritable Class NameDecodingReader
        Inherits System.Xml.XmlTextReader

        Public Sub New(fileName As String)
            MyBase.New(fileName)
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return System.Xml.XmlConvert.DecodeName(MyBase.Name)
            End Get
        End Property
    End Class

End Class
End Namespace
