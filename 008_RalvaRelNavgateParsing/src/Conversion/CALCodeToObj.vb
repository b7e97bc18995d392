Imports System.Collections.ObjectModel
Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace Conversion

    ''' <summary>
    ''' Reads C/AL object text into the object model: object headers, object properties,
    ''' properties, the sections and elements of the specification, and the code (globals,
    ''' procedures, triggers, documentation).
    ''' </summary>
    ''' <remarks>
    ''' Layout read: "OBJECT type no name", then a braced body holding OBJECT-PROPERTIES (Name=value;
    ''' lines), the properties (under the word SectionType keeps for them), a section per key of the
    ''' object type's specification (one element a line: "{ column ;column ;... ;Name=value;" with
    ''' more properties on the next lines and a closing brace) and CODE: VAR blocks, procedure
    ''' headers (Name@Id(parameters), after their attribute lines) with their body as Procedure
    ''' reads it, and the braced documentation.
    ''' </remarks>
    Public NotInheritable Class CALCodeToObj

        ' Words of the format that no literal of the code stands for.
        Private Const ObjectWord As String = "OBJECT"
        Private Const ObjectPropertiesWord As String = "OBJECT-PROPERTIES"
        Private Const CodeWord As String = "CODE"
        ' The words Procedure reads for a VAR block, an event header, a local procedure and an
        ' attribute line; the words before a procedure's name end at ChrW(31), as it writes them.
        Private Const VarWord As String = "i~m"
        Private Const EventWord As String = "zizqk"
        Private Const LocalWord As String = "sp|~s"
        Private Const AttributeMark As String = "d"

        Private Const ExpectedOpenBrace As String = "Expected '{'."
        Private Const ExpectedCloseBrace As String = "Expected '}'."
        Private Const ExpectedSemicolon As String = "Expected ';'."
        Private Const UnknownWord As String = "Unknown word: {0}"
        Private Const EndOfText As String = "Unexpected end of the text."

        Private mParseError As String
        Private mReader As ObjReader

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Why reading stopped, or Nothing when the whole text was read.
        ''' </summary>
        Public Property ParseError As String
            Get
                Return mParseError
            End Get
            Set(value As String)
                mParseError = value
            End Set
        End Property

        ''' <summary>
        ''' The objects in the text of reader. When reading stops at a fault, ParseError tells why,
        ''' the reader's CurrentLocation tells where, and the objects read so far are returned.
        ''' </summary>
        Public Function Objs(reader As ObjReader) As Collection(Of Obj)
            Dim result As New Collection(Of Obj)
            mReader = reader
            Try
                SkipBlank()
                Do Until AtEnd()
                    Dim obj As New Obj
                    result.Add(obj)
                    ReadObject(obj)
                    SkipBlank()
                Loop
            Catch ex As ReadError
            Catch ex As IndexOutOfRangeException
                ParseError = EndOfText
                reader.OffSet = reader.CALCode.Length
                reader.CurrentLocation = reader.Location
            End Try
            Return result
        End Function

#Region "Objects"

        Private Sub ReadObject(obj As Obj)
            obj.Range.StartLocation = mReader.Location
            obj.HeaderRange.StartLocation = obj.Range.StartLocation
            ReadWord(ObjectWord)
            Dim start As Location = mReader.Location
            Dim word As String = mReader.ReadTill(32, -1)
            Dim definition As ObjectDefinition = ObjectType.GetByKey(word)
            If definition Is Nothing Then Fail(UnknownWord, start, word)
            obj.ObjectType = definition.Id
            mReader.SkipSpace()
            start = mReader.Location
            word = mReader.ReadTill(32, -1)
            If Not Integer.TryParse(word, obj.ObjectNo) Then Fail(UnknownWord, start, word)
            obj.Name = Trim(mReader.ReadTill(-1))
            obj.Location = mReader.Location
            obj.HeaderRange.EndLocation = obj.Location

            obj.BodyRange.StartLocation = Open()
            Do
                SkipBlank()
                If mReader.ActiveCharacter() = 125 Then Exit Do
                start = mReader.Location
                ' The word of the properties is the one SectionType keeps for them; where it is
                ' empty the block follows at once.
                word = If(mReader.ActiveCharacter() = 123, "", Trim(mReader.ReadLine()))
                Select Case word
                    Case ObjectPropertiesWord
                        ReadObjectProperties(obj)
                    Case SectionType.GetById(SectionType.Properties)
                        Open()
                        ReadProperties(obj)
                    Case CodeWord
                        ReadCode(obj, start)
                    Case Else
                        Dim sectionDefinition As SectionDefinition = definition.Sections.GetByXmlName(word)
                        If sectionDefinition Is Nothing Then Fail(UnknownWord, start, word)
                        obj.Sections.Add(ReadSection(obj, sectionDefinition, start))
                End Select
            Loop
            mReader.OffSet += 1
            obj.BodyRange.EndLocation = mReader.Location
            obj.Range.EndLocation = obj.BodyRange.EndLocation
        End Sub

        ''' <summary>
        ''' Name=value lines, the names given by the specification: the date (dd.MM.yy), the time
        ''' (HH:mm:ss), Modified (Yes) and the others as the property grid takes them.
        ''' </summary>
        Private Sub ReadObjectProperties(obj As Obj)
            Dim name As String = Nothing
            Dim value As String = Nothing
            Open()
            Do
                SkipBlank()
                If mReader.ActiveCharacter() = 125 Then Exit Do
                mReader.ReadAttribute(name, value, 59)
                Dim propertyId As Integer = PropertyType.GetPropertyId(obj, name)
                Select Case propertyId
                    Case PropertyType.Date
                        Date.TryParseExact(value, "dd\.MM\.yy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, obj.ObjectDate)
                    Case PropertyType.Time
                        Date.TryParseExact(value, "HH\:mm\:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, obj.ObjectTime)
                    Case PropertyType.Modified
                        obj.Modified = (value = "Yes")
                    Case Else
                        ' An empty value ("VersionList=;") is read as Nothing.
                        obj.SetPropertyGridValue(propertyId, If(value, ""))
                End Select
                If mReader.ActiveCharacter() = 59 Then mReader.OffSet += 1
            Loop
            mReader.OffSet += 1
        End Sub

#End Region

#Region "Properties"

        ''' <summary>   Properties up to the closing brace of their block, and past it.   </summary>
        Private Sub ReadProperties(container As IPropertyContainer)
            Do
                SkipBlank()
                If mReader.ActiveCharacter() = 125 Then Exit Do
                ReadProperty(container)
                If mReader.ActiveCharacter() = 59 Then mReader.OffSet += 1
            Loop
            mReader.OffSet += 1
        End Sub

        ''' <summary>
        ''' One Name=value property; the name picks the property class through the specification.
        ''' The reader stops on the ';' after the value, before the closing brace, or after a
        ''' trigger's last line.
        ''' </summary>
        Private Sub ReadProperty(container As IPropertyContainer)
            Dim start As Location = mReader.Location
            ' A trigger's name is followed by the separator PropertyProcedure writes (ChrW(2)).
            Dim name As String = mReader.ReadTill(61, 2, -1)
            If mReader.ActiveCharacter() <> 61 AndAlso mReader.ActiveCharacter() <> 2 Then Fail(UnknownWord, start, name)
            mReader.OffSet += 1
            Dim propertyId As Integer = PropertyType.GetPropertyId(container, name)
            Dim prop As IProperty = PropertyType.CreateNew(container, propertyId)
            If propertyId = PropertyType.Unknown Then DirectCast(prop, PropertyUnknown).SetPropertyName(name)
            prop.Range.StartLocation = start
            prop.ValueRange.StartLocation = mReader.Location

            Dim trigger As PropertyProcedure = TryCast(prop, PropertyProcedure)
            Dim sections As PropertyContainer = TryCast(prop, PropertyContainer)
            If trigger IsNot Nothing Then
                trigger.Procedure = New Procedure(prop)
                trigger.Procedure.Range.StartLocation = start
                prop.Read(mReader)
                trigger.Procedure.Range.EndLocation = mReader.Location
            ElseIf sections IsNot Nothing Then
                Dim keyStart As Location = mReader.Location
                Dim key As String = Trim(mReader.ReadLine())
                Dim sectionDefinition As SectionDefinition = PropertyType.GetById(propertyId).Sections.GetByXmlName(key)
                If sectionDefinition Is Nothing Then Fail(UnknownWord, keyStart, key)
                sections.Sections = New Collection(Of ISection)
                sections.Sections.Add(ReadSection(sections, sectionDefinition, keyStart))
            Else
                prop.Read(mReader)
            End If
            If prop.ValueRange.EndLocation Is Nothing Then prop.ValueRange.EndLocation = mReader.Location
            prop.Range.EndLocation = mReader.Location
            container.Properties.Add(prop)
        End Sub

#End Region

#Region "Sections and elements"

        Private Function ReadSection(container As ISectionContainer, definition As SectionDefinition, start As Location) As SectionBase
            Dim section As New SectionBase(container)
            section.SectionId = definition.SectionId
            section.SectionDefinition = definition
            section.Range.StartLocation = start
            ' The column of the section's brace, which ObjToCALCode writes its elements from.
            section.StartPos = Open().Position.Character
            Do
                SkipBlank()
                If mReader.ActiveCharacter() = 125 Then Exit Do
                If definition.MainType <> SectionMainType.Elements Then
                    mReader.SkipLineEnding()
                ElseIf mReader.ActiveCharacter() = 123 Then
                    section.Elements.Add(ReadElement(section, definition))
                Else
                    Fail(ExpectedOpenBrace, mReader.Location)
                End If
            Loop
            mReader.OffSet += 1
            section.Range.EndLocation = mReader.Location
            Return section
        End Function

        ''' <summary>
        ''' One element: the columns the element definition places its promoted properties in, each
        ''' closed by ';' (the last one may close the element), then its properties.
        ''' </summary>
        Private Function ReadElement(section As SectionBase, definition As SectionDefinition) As IElement
            Dim element As IElement = definition.CreateElement(section)
            element.Range.StartLocation = mReader.Location
            mReader.OffSet += 1

            Dim columns As Integer = 0
            For Each location As PropertyLocation In element.ElementDefinition.Properties
                columns = Math.Max(columns, location.Position + 1)
            Next
            For column As Integer = 0 To columns - 1
                Dim start As Integer = mReader.OffSet
                Do Until mReader.ActiveCharacter() = 59 OrElse mReader.ActiveCharacter() = 125
                    If mReader.AtLineEnd() Then Fail(ExpectedCloseBrace, mReader.Location)
                    mReader.OffSet += 1
                Loop
                If mReader.ActiveCharacter() = 125 AndAlso column < columns - 1 Then Fail(ExpectedSemicolon, mReader.Location)
                ReadColumn(element, column, start)
                If mReader.ActiveCharacter() = 59 Then mReader.OffSet += 1
            Next

            ReadProperties(element)
            element.Range.EndLocation = mReader.Location
            Return element
        End Function

        ''' <summary>
        ''' Gives the column's text (from start up to the reader) to the properties placed in it: the
        ''' id, the name, the field type (split into type and length) or a promoted property.
        ''' </summary>
        Private Sub ReadColumn(element As IElement, column As Integer, start As Integer)
            Dim text As String = Encoding.Default.GetString(mReader.CALCode, start, mReader.OffSet - start)
            Dim value As String = Trim(text)
            Dim last As Integer = mReader.OffSet
            Dim first As Integer = start + (Len(text) - Len(LTrim(text)))
            mReader.OffSet = first
            Dim range As New Range(mReader.Location, Nothing)
            mReader.OffSet = first + Len(value)
            range.EndLocation = mReader.Location
            mReader.OffSet = last

            For Each location As PropertyLocation In element.ElementDefinition.Properties
                If location.Position <> column Then Continue For
                If location.PropertyId = PropertyType.Id Then
                    Integer.TryParse(value, element.Id)
                    element.IdRange = range
                ElseIf location.PropertyId = PropertyType.Name Then
                    element.Name = value
                    element.NameRange = range
                ElseIf location.PropertyId = PropertyType.FieldType Then
                    Dim typeEnd As Integer = Len(value)
                    Do While typeEnd > 1 AndAlso Char.IsDigit(value, typeEnd - 1)
                        typeEnd -= 1
                    Loop
                    AddPromoted(element, PropertyType.DataType, Left(value, typeEnd), range)
                    AddPromoted(element, PropertyType.DataLength, Mid(value, typeEnd + 1), range)
                Else
                    AddPromoted(element, location.PropertyId, value, range)
                End If
            Next
        End Sub

        Private Shared Sub AddPromoted(element As IElement, propertyId As Integer, value As String, range As Range)
            If value = "" Then Return
            Dim prop As IProperty = PropertyType.CreateNew(element, propertyId)
            prop.Range = range
            prop.ValueRange = New Range(range.StartLocation, range.EndLocation)
            prop.ReadPromoted(value)
            element.Properties.Add(prop)
        End Sub

#End Region

#Region "Code"

        ''' <summary>
        ''' VAR blocks, procedures and the documentation. Other lines (the words around the
        ''' documentation) are passed over.
        ''' </summary>
        Private Sub ReadCode(obj As Obj, start As Location)
            obj.CodeRange.StartLocation = start
            Open()
            Do
                SkipBlank()
                Select Case mReader.ActiveCharacter()
                    Case 125
                        Exit Do
                    Case 123
                        ReadDocumentation(obj)
                        Continue Do
                End Select

                Dim lineStart As Location = mReader.Location
                Dim column As Integer = mReader.Character
                Dim nameStart As Location = Nothing
                Dim word As String = ReadHeaderWord(mReader, nameStart)
                If word = VarWord AndAlso mReader.AtLineEnd() Then
                    Do
                        mReader.SkipLineEnding()
                        SkipBlank()
                        If mReader.Character <= column Then Exit Do
                        PropertyProcedure.AddVariable(mReader, obj, VariableType.GlobalVariable)
                    Loop
                ElseIf word = EventWord OrElse word = LocalWord OrElse Left(word, 1) = AttributeMark OrElse mReader.ActiveCharacter() = 64 Then
                    Dim procedure As New Procedure(obj)
                    procedure.Range.StartLocation = lineStart
                    ReadLocalWord(mReader, procedure, word, nameStart)
                    procedure.ParseHeader(mReader, word)
                    If procedure.ProcedureNameRange.StartLocation Is Nothing Then procedure.ProcedureNameRange.StartLocation = nameStart
                    procedure.Range.EndLocation = mReader.Location
                    obj.Procedures.Add(procedure)
                Else
                    mReader.SkipLineEnding()
                End If
            Loop
            mReader.OffSet += 1
            obj.CodeRange.EndLocation = mReader.Location
        End Sub

        ''' <summary>   The braced documentation, its lines without the block's indentation.   </summary>
        Private Sub ReadDocumentation(obj As Obj)
            Dim indent As Integer = mReader.Character + 2
            Dim text As New StringBuilder
            obj.DocumentationRange.StartLocation = mReader.Location
            mReader.SkipLineEnding()
            Dim first As Boolean = True
            Do
                Dim line As String = mReader.ReadLine()
                If Trim(line) = "}" Then Exit Do
                If Not first Then text.AppendLine()
                first = False
                If Len(line) - Len(LTrim(line)) >= indent Then
                    text.Append(Mid(line, indent + 1))
                Else
                    text.Append(LTrim(line))
                End If
            Loop
            obj.DocumentationRange.EndLocation = mReader.Location
            obj.Documentation = text.ToString()
        End Sub

        ''' <summary>
        ''' The first word of a procedure header line, passing over the words before the name that
        ''' the header reader of Procedure does not take (it takes the event and local words and
        ''' attribute lines). start is where the word begins; the reader stops after it.
        ''' </summary>
        Friend Shared Function ReadHeaderWord(reader As ObjReader, ByRef start As Location) As String
            start = reader.Location
            Dim word As String = reader.GetEscaped(34, 64, 32, 40, -1, 31)
            Do While reader.ActiveCharacter() = 32 AndAlso word <> EventWord AndAlso word <> LocalWord AndAlso Left(word, 1) <> AttributeMark
                reader.SkipSpace()
                start = reader.Location
                word = reader.GetEscaped(34, 64, 32, 40, -1, 31)
            Loop
            Return word
        End Function

        ''' <summary>
        ''' Passes over the local word that Procedure writes before the name of a local procedure,
        ''' marking it local; word and start then hold the word after it.
        ''' </summary>
        Friend Shared Sub ReadLocalWord(reader As ObjReader, procedure As Procedure, ByRef word As String, ByRef start As Location)
            If word <> LocalWord Then Return
            procedure.Local = True
            reader.OffSet += 1
            word = ReadHeaderWord(reader, start)
        End Sub

#End Region

#Region "Reading"

        Private Function AtEnd() As Boolean
            Return mReader.OffSet >= mReader.CALCode.Length
        End Function

        ''' <summary>   Passes over spaces, tabs and line breaks.   </summary>
        Private Sub SkipBlank()
            Do Until AtEnd()
                Select Case mReader.ActiveCharacter()
                    Case 9, 10, 13, 32
                        mReader.OffSet += 1
                    Case Else
                        Exit Do
                End Select
            Loop
        End Sub

        ''' <summary>   The word expected at the reader, then the space after it.   </summary>
        Private Sub ReadWord(word As String)
            Dim start As Location = mReader.Location
            Dim text As String = mReader.ReadTill(32, -1)
            If text <> word Then Fail(UnknownWord, start, text)
            mReader.SkipSpace()
        End Sub

        ''' <summary>   The opening brace of a block, on its own line; returns where it stands.   </summary>
        Private Function Open() As Location
            SkipBlank()
            Dim start As Location = mReader.Location
            If AtEnd() OrElse mReader.ActiveCharacter() <> 123 Then Fail(ExpectedOpenBrace, start)
            mReader.OffSet += 1
            Return start
        End Function

        ''' <summary>   Stops reading with the message at the location.   </summary>
        Private Sub Fail(message As String, location As Location, ParamArray values As Object())
            ParseError = If(values.Length = 0, message, String.Format(message, values))
            mReader.CurrentLocation = location
            Throw New ReadError
        End Sub

        Private NotInheritable Class ReadError
            Inherits Exception
        End Class

#End Region

    End Class

End Namespace
