Imports RalvaRel.Navgate.Parsing.Conversion
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace CALObject
''' <summary>   The bracketed attribute lines written before a procedure header.   </summary>
Friend NotInheritable Class ProcedureAttributes

    Private Sub New()
    End Sub

    ''' <summary>   Writes the attribute lines of the procedure's properties.   </summary>
    Friend Shared Sub WriteProcedureAttributes(procedure As Procedure, codeBuilder As CodeBuilder)
        ' One line a property, opened as the reader expects ("d"), then the header at the column of
        ' the procedures.
        For Each item As Properties.IProperty In procedure.Properties
            codeBuilder.Code.Append("d" & DirectCast(item, Properties.PropertyBase).PropertyName)
            If Not String.IsNullOrEmpty(item.Text) Then
                codeBuilder.Code.Append("(" & item.PromotedCALCode() & ")")
            End If
            codeBuilder.Code.AppendLine("]")
            codeBuilder.Code.Append(Space(4))
        Next
    End Sub

    ''' <summary>
    ''' Reads the attribute lines into the procedure's properties and leaves text and start at the
    ''' first word of the header after them.
    ''' </summary>
    ''' <remarks>
    ''' Each line is one attribute, Name or Name(arguments) between its opening and closing mark;
    ''' it becomes the procedure property of that name (through the specification), with the
    ''' arguments as its text. text holds the first word of the first line, the reader stands after
    ''' it; every following line that opens with the same mark is an attribute too.
    ''' </remarks>
    Friend Shared Sub ParseProcedureAttributes(reader As ObjReader, procedure As Procedure, ByRef text As String, ByRef start As Location)
        Dim mark As String = Left(text, 1)
        If procedure.Properties Is Nothing Then procedure.Properties = New Collection(Of IProperty)
        Do While Left(text, 1) = mark
            Dim lineStart As Location = reader.Location - Len(text)
            Dim line As String = Trim(text & reader.ReadTill(-1))
            Dim attribute As String = Mid(line, 2, Len(line) - 2)
            Dim arguments As String = ""
            Dim open As Integer = InStr(attribute, "(")
            If open > 0 Then
                arguments = Mid(attribute, open + 1, Len(attribute) - open - 1)
                attribute = Left(attribute, open - 1)
            End If
            Dim propertyId As Integer = PropertyType.GetPropertyId(procedure, attribute)
            Dim prop As IProperty = PropertyType.CreateNew(procedure, propertyId, arguments)
            If propertyId = PropertyType.Unknown Then DirectCast(prop, PropertyUnknown).SetPropertyName(attribute)
            prop.Range = New Range(lineStart, reader.Location)
            prop.ValueRange = New Range(lineStart, reader.Location)
            procedure.Properties.Add(prop)
            reader.GotoFirstCharacter()
            text = Conversion.CALCodeToObj.ReadHeaderWord(reader, start)
        Loop
        Conversion.CALCodeToObj.ReadLocalWord(reader, procedure, text, start)
    End Sub

End Class
End Namespace
