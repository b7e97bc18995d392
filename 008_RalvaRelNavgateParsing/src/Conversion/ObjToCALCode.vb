Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Sections

Namespace Conversion

    ''' <summary>
    ''' Writes the object model as C/AL object text into CodeBuilder.
    ''' </summary>
    Public NotInheritable Class ObjToCALCode

        Private mCodeBuilder As CodeBuilder

        Public Sub New()

        End Sub

        Public Property CodeBuilder As CodeBuilder
            Get
                Return mCodeBuilder
            End Get
            Set(value As CodeBuilder)
                mCodeBuilder = value
            End Set
        End Property

        ''' <summary>
        ''' Writes the whole object.
        ''' </summary>
        Public Sub AddObject(obj As Obj)
            AddObjectHeader(mCodeBuilder, obj)
            AddObjectProperties(mCodeBuilder, obj)
            For Each section As SectionBase In obj.Sections
                AddSection(mCodeBuilder, obj, section.SectionDefinition, 2, True)
            Next
            AddVariables(mCodeBuilder, obj.Variables)
            AddProcedures(mCodeBuilder, obj)
        End Sub

        ''' <summary>
        ''' Writes the object line and opens the object.
        ''' </summary>
        Friend Shared Sub AddObjectHeader(cb As CodeBuilder, obj As Obj)
            cb.Code.AppendLine(String.Format("OBJECT {0} {1} {2}", obj.ObjectTypeName, obj.ObjectNo, obj.Name))
            cb.Code.AppendLine("{")
        End Sub

        ''' <summary>
        ''' Writes the object properties (date, time, modified, version list) and the properties of
        ''' the object.
        ''' </summary>
        Friend Shared Sub AddObjectProperties(cb As CodeBuilder, obj As Obj)
            cb.Code.AppendLine("  OBJECT-PROPERTIES")
            cb.Code.AppendLine("  {")
            If obj.ObjectDate <> #1/1/1753# Then
                AddObjectProperty(cb, Properties.PropertyType.Date, obj.ObjectDate.ToString("dd\.MM\.yy"))
                AddObjectProperty(cb, Properties.PropertyType.Time, obj.ObjectTime.ToString("HH\:mm\:ss"))
            End If
            If obj.Modified Then
                AddObjectProperty(cb, Properties.PropertyType.Modified, "Yes")
            End If
            AddObjectProperty(cb, Properties.PropertyType.VersionList, obj.VersionList)
            cb.Code.AppendLine("  }")
            cb.Code.AppendLine("  " & SectionType.GetById(SectionType.Properties))
            cb.Code.AppendLine("  {")
            For Each item As Properties.IProperty In obj.Properties
                item.Write(cb, 4, False, True)
            Next
            cb.Code.AppendLine("  }")
        End Sub

        Private Shared Sub AddObjectProperty(cb As CodeBuilder, propertyId As Integer, value As String)
            cb.Code.AppendLine(Space(4) & Properties.PropertyType.GetById(propertyId).Name & ObjCode.colSep & value & ";")
        End Sub

        ''' <summary>
        ''' Opens the code of the object and writes its global variables.
        ''' </summary>
        Friend Shared Sub AddVariables(cb As CodeBuilder, variables As ObjectModel.Collection(Of CALObject.Variables.Variable))
            cb.Code.AppendLine("  CODE")
            cb.Code.AppendLine("  {")
            If variables.Count = 0 Then
                Return
            End If
            cb.Code.AppendLine(Space(4) & "i~m")
            For Each item As CALObject.Variables.Variable In variables
                item.AppendDefinition(cb.Code, 6)
                cb.Code.AppendLine(";")
            Next
        End Sub

        ''' <summary>
        ''' Writes the procedures and the documentation, and closes the code and the object. The
        ''' documentation stands between braces in a body of its own, its lines as code lines.
        ''' </summary>
        Friend Shared Sub AddProcedures(cb As CodeBuilder, obj As Obj)
            For Each item As Procedure In obj.Procedures
                cb.Code.AppendLine()
                cb.Code.Append(Space(4))
                item.BuildCode(item, cb)
            Next
            cb.Code.AppendLine()
            cb.Code.AppendLine(Space(4))
            If Not String.IsNullOrEmpty(obj.Documentation) Then
                cb.Code.AppendLine(Space(4) & "{")
                Parsing.ParseFunctions.WriteCode(cb, obj.Documentation, 4)
                cb.Code.AppendLine(Space(4) & "}")
            End If
            cb.Code.AppendLine(Space(4) & "zq{" & ChrW(17))
            cb.Code.AppendLine("  }")
            cb.Code.AppendLine("}")
        End Sub

        ''' <summary>
        ''' Writes one element of the section, two columns in from the section: "{ " and the
        ''' columns of its sequence, then its other properties from the column the definition
        ''' gives, then "}".
        ''' </summary>
        Public Shared Sub AddElement(cb As CodeBuilder, section As ISection, element As IElement)
            Dim definition As ElementDefinition = element.ElementDefinition
            Dim sectionStartPos As Integer = DirectCast(section, SectionBase).StartPos
            Dim column As Integer = definition.PropertiesPosition(sectionStartPos)
            Dim lineStart As Integer = cb.Code.Length - (sectionStartPos + 2)
            Dim promoted As New List(Of Integer)
            Dim columns As New List(Of String)

            For Each location As PropertyLocation In definition.Properties
                promoted.Add(location.PropertyId)
                ' The field type column is made of the type and length properties.
                If location.PropertyId = Properties.PropertyType.FieldType Then
                    promoted.Add(Properties.PropertyType.DataType)
                    promoted.Add(Properties.PropertyType.DataLength)
                End If
                Do While columns.Count <= location.Position
                    columns.Add("")
                Loop
                Dim item As Properties.IProperty = element.GetPropertyByPropertyType(location.PropertyId)
                If item IsNot Nothing Then
                    columns(location.Position) = item.PromotedCALCode()
                End If
            Next
            cb.Code.Append("{ " & String.Join(" ;", columns))

            Dim first As Boolean = True
            For Each item As Properties.IProperty In element.Properties
                If promoted.Contains(item.PropertyId) Then
                    Continue For
                End If
                If first Then
                    ' The first property follows the columns, at the column of the properties
                    ' when the columns leave room.
                    cb.Code.Append(" ;")
                    column = Math.Max(column, cb.Code.Length - lineStart)
                    cb.Code.Append(Space(column - (cb.Code.Length - lineStart)))
                Else
                    If Not EndsWithLine(cb) Then
                        cb.Code.AppendLine(";")
                    End If
                    cb.Code.Append(Space(column))
                End If
                item.Write(cb, column, True, False)
                first = False
            Next

            If EndsWithLine(cb) Then
                cb.Code.Append(Space(column) & "}")
            Else
                cb.Code.Append(" }")
            End If
        End Sub

        Private Shared Function EndsWithLine(cb As CodeBuilder) As Boolean
            Return cb.Code.Length > 0 AndAlso cb.Code(cb.Code.Length - 1) = ChrW(10)
        End Function

        ''' <summary>
        ''' Writes the section of container that def describes, indented by startPos: its name, then
        ''' its elements between braces. With addSpaces False the name follows the text before it on
        ''' the same line.
        ''' </summary>
        Public Shared Sub AddSection(cb As CodeBuilder, container As ISectionContainer, def As SectionDefinition, startPos As Integer, addSpaces As Boolean)
            Dim section As SectionBase = container.GetSectionBySectionType(def.SectionId)
            If section Is Nothing OrElse (def.SkipIfEmpty AndAlso section.Elements.Count = 0) Then
                Return
            End If
            section.StartPos = startPos
            If addSpaces Then
                cb.Code.Append(Space(startPos))
            End If
            cb.Code.AppendLine(def.Key)
            cb.Code.AppendLine(Space(startPos) & "{")
            For Each element As IElement In section.Elements
                cb.Code.Append(Space(startPos + 2))
                AddElement(cb, section, element)
                cb.Code.AppendLine()
            Next
            cb.Code.AppendLine(Space(startPos) & "}")
        End Sub

    End Class

End Namespace
