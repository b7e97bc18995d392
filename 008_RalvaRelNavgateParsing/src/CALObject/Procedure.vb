' Represents one procedure with its flags, id, name, event binding, parameters, local variables
' and raw body text, plus the source ranges each came from. ParseHeader reads the header from an
' ObjReader and hands over to ParseCode, which gathers local variables and the body lines into
' Code. Parse later builds a CompileUnit over that body and checks the variables for duplicate ids
' and names. BuildCode and its helpers write the pieces back in header, parameters, return type,
' locals, body order, and GetCal returns that text. Property values are read through
' GetPropertyValue, which PropertyVisible uses to show or hide entries.
Option Strict On
Option Explicit On
Imports System.Collections.ObjectModel
Imports System.Text
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.Language
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace CALObject

    Partial Public NotInheritable Class Procedure
        Implements IVariableContainer, IPropertyContainer

        Public Property Id() As Integer
        Public Property Name() As String
        ''' <summary>
        ''' Parameters and local variables share this one collection in source order; VariableType
        ''' tells them apart, and every writer and checker filters or scans by it.
        ''' </summary>
        Public Property Variables() As Collection(Of Variable) = New Collection(Of Variable) Implements IVariableContainer.Variables
        Public Property Local() As Boolean
        Public Property IsEvent() As Boolean
        ''' <summary>
        ''' Body text as collected by ParseCode, one line per source line with indentation kept
        ''' relative to the body's base column.
        ''' </summary>
        Friend Property Code() As String
        ''' <summary>
        ''' Either a numeric variable id, or an event name and the text read after it joined by
        ''' ChrW(127), as ParseHeader stores it and BuildCode splits it.
        ''' </summary>
        Public Property EventId() As String
        Public Property Range() As Range = New Range Implements IPropertyContainer.Range
        Public Property ProcedureNameRange() As Range = New Range
        Public Property CodeRange() As Range = New Range
        Public Property CompileUnit() As CompileUnit
        Friend Property ExitValue() As Variable
        Public Property Obj() As Obj
        Public Property ParentProperty() As IProperty

        'This constructor is used for Object Procedures
        Public Sub New(obj As Obj)
            MyBase.New()
            ' ParentProperty stays Nothing here, just as Obj stays Nothing in the other
            ' constructor.
            Me.Obj = obj
        End Sub
        'This Constructor used for Other Procedures (Property Procedures)
        Public Sub New(parentProperty As IProperty)
            MyBase.New()
            Me.ParentProperty = parentProperty
        End Sub

        ''' <summary>
        ''' Writes only locals and body at a caller-chosen indent, with no header or parameters,
        ''' unlike BuildCode, which always uses indent 4.
        ''' </summary>
        Friend Sub WriteProcedureCode(codeBuilder As CodeBuilder, startPos As Integer)
            WriteLocalVariableCode(codeBuilder.Code, startPos)
            WriteCode(codeBuilder, startPos)
        End Sub

        Friend Sub BuildCode(procedure As Procedure, NavCodeBuilder As CodeBuilder)
            If procedure.Properties Is Nothing = False Then
                ProcedureAttributes.WriteProcedureAttributes(procedure, NavCodeBuilder)
            End If
            If Local = True Then
                NavCodeBuilder.Code.Append("sp|~s" & ChrW(31))
            End If
            If IsEvent = True Then
                If IsNumeric(Me.EventId) Then
                    ' This lookup expects Obj to hold a variable with this id, because its name
                    ' and id go into the header.
                    Dim variableId As Integer = CInt(Me.EventId)
                    Dim eventVariable As Variable = Me.Obj.GetVariableById(variableId)
                    NavCodeBuilder.Code.Append(String.Format("", ParseFunctions.EscapeName(eventVariable.Name), eventVariable.Id, ParseFunctions.EscapeName(Me.Name), Me.Id))
                ElseIf InStr(Me.EventId, ChrW(127), CompareMethod.Binary) > 0 Then
                    ' The suffix keeps the separator itself because Mid starts at its position:
                    ' for "Ab" & ChrW(127) & "7", InStr gives 3, the name is "Ab" and the suffix
                    ' is ChrW(127) & "7".
                    Dim eventName As String = Mid(Me.EventId, 1, InStr(Me.EventId, ChrW(127), CompareMethod.Binary) - 1)
                    Dim eventSuffix As String = Mid(Me.EventId, InStr(Me.EventId, ChrW(127), CompareMethod.Binary))
                    NavCodeBuilder.Code.Append(String.Format(NavText.Procedure.EventHeader, ParseFunctions.EscapeName(eventName), eventSuffix, ParseFunctions.EscapeName(Me.Name), Me.Id))
                Else
                    NavCodeBuilder.Code.Append(String.Format(NavText.Procedure.EventHeader, ParseFunctions.EscapeName(Me.EventId), "", ParseFunctions.EscapeName(Me.Name), Me.Id))
                End If
            Else
                NavCodeBuilder.Code.Append(String.Format(NavText.Procedure.MethodHeaderNew, ParseFunctions.EscapeName(Me.Name), Me.Id))
            End If
            WriteParameterCode(NavCodeBuilder)
        End Sub
        ''' <summary>
        ''' Order matters for re-reading: parameters, then ChrW(22), which ParseHeader accepts as
        ''' the parameter end, then the return type, then locals and body at indent 4.
        ''' </summary>
        Private Sub WriteParameterCode(NavCodeBuilder As CodeBuilder)
            WriteParameterCode(NavCodeBuilder.Code)
            NavCodeBuilder.Code.Append(ChrW(22))
            Me.WriteReturnTypeCode(NavCodeBuilder.Code)
            NavCodeBuilder.Code.AppendLine(ChrW(4))
            NavCodeBuilder.Code.Append("")
            WriteLocalVariableCode(NavCodeBuilder.Code, 4)
            WriteCode(NavCodeBuilder, 4)
        End Sub
        ''' <summary>
        ''' The "i~m" line is emitted only once, before the first local. Each local goes at startPos
        ''' + 2 on its own ChrW(4) line. When at least one local is written, startPos spaces follow
        ''' so the next text lines up; with no locals nothing is written.
        ''' </summary>
        Private Sub WriteLocalVariableCode(code As StringBuilder, startPos As Integer)

            Dim noVariables As Boolean = True

            For Each item As Variable In Me.Variables
                If item.VariableType = VariableType.LocalVariable Then
                    If noVariables = True Then
                        code.AppendLine("i~m")
                    End If
                    item.AppendDefinition(code, startPos + 2)
                    code.AppendLine(ChrW(4))
                    noVariables = False
                End If
            Next

            If noVariables = False Then code.Append(Space(startPos))

        End Sub

        ''' <summary>
        ''' Puts ChrW(4) between parameters, never before the first or after the last, so one
        ''' parameter writes no separator at all.
        ''' </summary>
        Private Sub WriteParameterCode(code As StringBuilder)

            Dim firstParameter As Boolean = True

            For Each item As Variable In Me.Variables
                If item.VariableType = VariableType.Parameter Then
                    If firstParameter = False Then
                        code.Append(ChrW(4))
                    End If
                    item.AppendDefinition(code, 0)
                    firstParameter = False
                End If
            Next

        End Sub

        Private Sub WriteCode(codeBuilder As CodeBuilder, startPos As Integer)
            codeBuilder.Code.AppendLine("")
            ' The closing line below goes at the same indent as the body's base so ParseCode sees
            ' it as the body end.
            ParseFunctions.WriteCode(codeBuilder, Code, startPos)
            codeBuilder.Code.AppendLine(Space(startPos) & "zq{" & ChrW(4))
        End Sub

        Friend Sub ParseHeader(reader As ObjReader, ByRef text As String)

            Dim startLocation As Location = Nothing

            If Left(text, 1) = "d" Then
                ProcedureAttributes.ParseProcedureAttributes(reader, Me, text, startLocation)
            End If

            ' Each pass consumes one modifier word, sets its flag, and reads the next word, so
            ' modifiers may come in any number before the name.
            Do While text = "" Or text = "" Or text = "zizqk"
                Select Case text
                    Case ""
                        Me.Local = True
                    Case "zizqk"
                        Me.IsEvent = True
                End Select
                reader.OffSet += 1
                startLocation = reader.Location
                text = reader.GetEscaped(34, 64, 32, 40)
            Loop

            If Me.IsEvent = True Then
                reader.OffSet += 1
                Me.EventId = reader.ReadTill(58)
                ' Non-numeric ids, and ids starting with ChrW(18), are stored joined to the word
                ' read before them, giving the form that BuildCode splits on ChrW(127).
                If IsNumeric(Me.EventId) = False Or Left(Me.EventId, 1) = ChrW(18) Then
                    Me.EventId = text & ChrW(127) & Me.EventId
                End If
                reader.OffSet += 2
                startLocation = reader.Location
                text = reader.GetEscaped(34, 64, 32, 40)
            End If

            Me.Name = text
            Me.ProcedureNameRange.StartLocation = startLocation
            Me.ProcedureNameRange.EndLocation = reader.Location

            ' When the marker with code 64 is absent, or the text after it is not numeric, Id
            ' keeps its current value.
            If reader.ActiveCharacter() = 64 Then
                reader.OffSet += 1
                text = reader.ReadTill(40)
                If IsNumeric(text) Then
                    Me.Id = CInt(text)
                End If
            End If

            reader.OffSet += 1
            ' The parameters close as the program writes them (ChrW(22)) or with ')'.
            Do While reader.ActiveCharacter() <> 41 AndAlso reader.ActiveCharacter() <> 22
                ParseParameter(reader, VariableType.Parameter)
            Loop
            reader.OffSet += 1
            If reader.ActiveCharacter() = 32 Then ParseReturnType(reader)
            If reader.ActiveCharacter() = 59 OrElse reader.ActiveCharacter() = 4 Then reader.SkipLineEnding()
            'Set the position back to start of line
            reader.GotoFirstCharacter()

            ' text is passed on by reference because ParseCode may replace it with the next line
            ' when the procedure has no body.
            ParseCode(reader, text)
        End Sub

        ''' <summary>
        ''' Returns False when the procedure has no body; Code and CodeRange are then left unchanged
        ''' and text holds the line that was read. Returns True after collecting the body.
        ''' </summary>
        Friend Function ParseCode(reader As ObjReader, ByRef text As String) As Boolean

            Dim finished As Boolean
            Dim codeText As New StringBuilder
            ' The words of the body stand at the column of the header. The program writes the
            ' first word of the body as no word at all: a first line further in, or one after that
            ' empty line, is the body itself (an empty body is its last word alone).
            Dim startCharacter As Integer = Me.Indent() - 2
            Dim line As String = ""
            ' When the current line is already indented past the header, or lies more than one
            ' line below the name, no marker line is read and parsing starts from column 0 of the
            ' current line.
            If reader.Character > startCharacter OrElse reader.Location.Position.Line > Me.ProcedureNameRange.EndLocation.Position.Line + 1 Then
                reader.Character = 0
            Else
                line = reader.ReadLine()
            End If

            Select Case line
                Case "i~m"
                    ParseParameter(reader, startCharacter + 2, VariableType.LocalVariable)
                    reader.SkipLineEnding()
                Case ""
                Case Else
                    text = line
                    ' Moves the reader back over the end of the read line and trims one trailing
                    ' character after code 59, or two after code 125.
                    reader.OffSet -= 3
                    Select Case reader.ActiveCharacter()
                        Case 59
                            text = Mid(line, 1, Len(line) - 1)
                        Case 125
                            reader.OffSet -= 1
                            text = Mid(line, 1, Len(line) - 2)
                    End Select
                    Return False
            End Select

            Me.CodeRange.StartLocation = reader.Location
            Do
                If reader.AtLineEnd() Then
                    codeText.AppendLine("")
                    reader.SkipLineEnding()
                Else
                    reader.SkipSpace()
                    ' A line whose first word is at or left of the header column closes the body;
                    ' CodeRange ends one before it.
                    If reader.Character <= startCharacter Then
                        finished = True
                        Me.CodeRange.EndLocation = reader.Location - 1
                        reader.SkipLineEnding()
                    Else
                        ' Indentation deeper than the body's base is kept relative to it: with
                        ' startCharacter 2, a word at column 8 is read from column 4, keeping four
                        ' leading spaces.
                        If reader.Character > startCharacter + 2 Then
                            reader.Character = startCharacter + 2
                        End If
                        codeText.AppendLine(reader.ReadLine())
                    End If
                End If
            Loop Until finished

            Me.Code = codeText.ToString()
            Return True

        End Function

        Private Sub ParseParameter(reader As ObjReader, ByRef bodyIndent As Integer, VariableType As VariableType)

            reader.GotoNextCharacter()
            ' Reads one local per line until a line starts at bodyIndent - 2, the header column,
            ' which ends the list.
            Do While reader.Character <> bodyIndent - 2
                ParseParameter(reader, VariableType)
                reader.SkipLineEnding()
                ' Spaces only: the line of the body's first word may hold no word.
                reader.SkipSpace()
            Loop

        End Sub

        Private Sub ParseParameter(reader As ObjReader, VariableType As VariableType)

            Dim newVariable As New Variable
            newVariable.VariableType = VariableType
            ' The type is set before Parse and the variable is added after it, so Variables keeps
            ' the order the definitions were read.
            newVariable.Parse(Me, reader)
            Me.Variables.Add(newVariable)

        End Sub

        Friend Sub Parse(parser As Parser)

            If IsNothing(Me.Name) = False Then
                ' Registers the name as an identification token over its source range and binds it
                ' as a member of the active object, but only when a name was read.
                Dim nameToken As IToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, Me.ProcedureNameRange, Me.Name)
                Identifier.BindInstanceMember(parser.ActiveParseObject.Globals, parser.ActiveParseObject.Obj, nameToken)
            End If
            'The compile unit contains information that is global to the procedure
            Me.CompileUnit = New CompileUnit(Me)
            Me.CompileUnit.ActiveParseObject = parser.ActiveParseObject
            Me.CompileUnit.IdentificationTokens = parser.IdentificationTokens
            Me.CompileUnit.CodeMessages = parser.CodeMessages
            Me.CompileUnit.Cursor = parser.CodeStream
            ' BuildProcedure runs only after all four parser-supplied fields are set, and the
            ' variable check runs after the procedure is built.
            Me.CompileUnit.BuildProcedure()
            ValidateVariables(parser, Me)

        End Sub

        ''' <summary>
        ''' A short one-line label of the markers and name only; parameters, id and body are left
        ''' out.
        ''' </summary>
        Public Function CollapsedContent() As String

            Dim content As New StringBuilder

            If Me.Local = True Then
                content.Append("sp|~s" & ChrW(31))
            End If
            If Me.IsEvent = True Then
                content.Append("zizqk" & ChrW(31))
            Else
                content.Append("")
            End If
            content.Append(Me.Name)
            Return content.ToString()

        End Function

#Region "Find Variable G"

        ''' <summary>
        ''' Linear scan that returns the first match, so with duplicate ids the earlier variable
        ''' wins; returns Nothing when none matches.
        ''' </summary>
        Friend Function GetVariableById(variableId As Integer) As Variable

            For Each item As Variable In Me.Variables
                If item.Id = variableId Then
                    Return item
                End If
            Next
            Return Nothing

        End Function

#End Region

#Region "Properties"

        Friend ReadOnly Property PropertyContainerDefinition(mainType As Boolean) As PropertyContainerDefinition Implements IPropertyContainer.PropertyContainerDefinition
            Get
                ' mainType is ignored; every procedure uses the same definition.
                Return Specifications.ElementContainer
            End Get
        End Property

        Friend Property Properties() As Collection(Of IProperty) Implements IPropertyContainer.Properties

        Public Function DefaultValue(propertyId As Integer) As Object Implements IPropertyContainer.DefaultValue
            Return CALObject.Properties.PropertyContainerDefinition.ResolveDefaultValue(Me, propertyId)
        End Function
        Public Function CanResetProperty(propertyId As Integer) As Boolean Implements IPropertyContainer.CanResetProperty
            Return CALObject.Properties.PropertyContainerDefinition.IsPropertyVisibleFor(Me, propertyId)
        End Function
        ''' <summary>
        ''' Rebuilds the whole text from current state each call, attributes and header included.
        ''' </summary>
        Friend Function GetCal() As String Implements IPropertyContainer.GetCal

            Dim codeBuilder As New CodeBuilder
            Me.BuildCode(Me, codeBuilder)
            Return codeBuilder.ToString
        End Function
        Friend Function PropertyVisible(propertyId As Integer) As Boolean Implements IPropertyContainer.PropertyVisible

            ' The first four cases read Obj's codeunit subtype, so they need a procedure built
            ' with an Obj. The other cases depend on this procedure's own Event property, and ids
            ' not listed are always visible.
            Select Case propertyId
                Case PropertyType.TestType
                    Return Me.Obj.GetPropertyValue(PropertyType.ObjectCodeunitSubtype).ToString = "kZLK"
                Case PropertyType.UpgradeType
                    Return Me.Obj.GetPropertyValue(PropertyType.ObjectCodeunitSubtype).ToString = "jOXM^[Z"
                Case PropertyType.HandlerFunctions
                    Return Me.Obj.GetPropertyValue(PropertyType.ObjectCodeunitSubtype).ToString = "kZLK"
                Case PropertyType.TransactionModel
                    Return Me.Obj.GetPropertyValue(PropertyType.ObjectCodeunitSubtype).ToString = "kZLK"
                Case PropertyType.EventType
                    Return Me.GetPropertyValue(PropertyType.Event).ToString = ""
                Case PropertyType.IncludeSender
                    Return Me.GetPropertyValue(PropertyType.Event).ToString = "oJ]SVLWZM"
                Case PropertyType.GlobalVarAccess
                    ' Both values are read here, since And evaluates both sides.
                    Return GetPropertyValue(PropertyType.Event).ToString = "" And GetPropertyValue(PropertyType.EventType).ToString = "vQKZXM^KVPQ"
                Case PropertyType.EventPublisherObject
                    Return GetPropertyValue(PropertyType.Event).ToString = "lJ]L\MV]ZM"
                Case PropertyType.EventFunction
                    Return Me.GetPropertyValue(PropertyType.Event).ToString = "lJ]L\MV]ZM"
                Case PropertyType.OnMissingLicense
                    Return Me.GetPropertyValue(PropertyType.Event).ToString = "lJ]L\MV]ZM"
                Case PropertyType.OnMissingPermission
                    Return GetPropertyValue(PropertyType.Event).ToString = "lJ]L\MV]ZM"
            End Select

            Return True

        End Function
        ''' <summary>
        ''' Returns the Text of the first property with that id whose Text is set, skipping matches
        ''' without text. Returns "" when Properties is Nothing or nothing matches, so callers can
        ''' call ToString safely.
        ''' </summary>
        Public Function GetPropertyValue(propertyId As Integer) As Object

            If IsNothing(Me.Properties) = False Then
                For Each item As IProperty In Me.Properties
                    If item.PropertyId = propertyId Then
                        If IsNothing(item.Text) = False Then
                            Return item.Text
                        End If
                    End If
                Next
            End If
            Return ""

        End Function

        Friend Sub SetPropertyGridValue(propertyId As Integer, propertyValue As Object) Implements IPropertyContainer.SetPropertyGridValue
            Select Case propertyId
                ' Id, Name and Local live in fields; CInt and CBool throw when the value cannot
                ' convert.
                Case PropertyType.ID
                    Me.Id = CInt(propertyValue)
                Case PropertyType.Name
                    Me.Name = propertyValue.ToString
                Case PropertyType.Local
                    Me.Local = CBool(propertyValue)
                Case Else
                    ' Any other id updates the existing property, or inserts a new one when none
                    ' exists.
                    Dim gridProperty As IProperty = GetPropertyByPropertyType(propertyId)
                    If IsNothing(gridProperty) Then
                        PropertyFunctions.InsertProperty(Me, propertyId, propertyValue)
                    Else
                        gridProperty.PropertyGridValue = propertyValue
                    End If
            End Select
        End Sub
        Friend Function ValidPropertyGridValue(propertyId As Integer, propertyValue As Object) As Boolean Implements IPropertyContainer.ValidPropertyGridValue
            ' Only checks that the id belongs to the container definition; the value itself is not
            ' examined.
            Return PropertyFunctions.PropertyInContainerDefinition(Me, propertyId)
        End Function

#End Region

        Public Function Indent() As Integer

            ' Two columns right of where the procedure starts: a start at column 2 gives 4.
            Return Me.Range.StartLocation.Position.Character + 2

        End Function

        Public ReadOnly Property PropertyPrefix() As String Implements IPropertyContainer.PropertyPrefix
            Get

                Return ""

            End Get
        End Property

        ''' <summary>
        ''' Compares each variable with every earlier one and reports the later one of each pair, so
        ''' three variables sharing a name give three messages. Variables with Id 0 are never
        ''' checked as the later item. Names match ignoring case, and each message carries a
        ''' corrector bound to the later variable.
        ''' </summary>
        Friend Shared Sub ValidateVariables(parser As Parser, variableContainer As IVariableContainer)

            Dim index As Integer
            Dim tempIndex As Integer

            For index = variableContainer.Variables.Count - 1 To 0 Step -1

                If variableContainer.Variables(index).Id <> 0 Then

                    For tempIndex = index - 1 To 0 Step -1

                        If variableContainer.Variables(tempIndex).Id = variableContainer.Variables(index).Id Then
                            parser.CodeMessages.Add(variableContainer.Variables(index).Range _
                                , String.Format("", variableContainer.Variables(tempIndex).Id), parser.ActiveParseObject.Obj, New VariableIdCorrector(variableContainer.Variables(index)))
                        End If

                        If variableContainer.Variables(tempIndex) Is Nothing = False _
                            AndAlso variableContainer.Variables(tempIndex).Name Is Nothing = False Then

                            If String.Compare(variableContainer.Variables(tempIndex).Name, variableContainer.Variables(index).Name, True) = 0 Then
                                parser.CodeMessages.Add(variableContainer.Variables(index).Range _
                                    , String.Format("", variableContainer.Variables(tempIndex).Name), parser.ActiveParseObject.Obj, New VariableNameCorrector(variableContainer.Variables(index)))
                            End If
                        End If
                    Next
                End If
            Next

        End Sub

    End Class

End Namespace
