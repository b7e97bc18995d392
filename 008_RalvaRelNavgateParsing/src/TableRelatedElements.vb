' Works out which table number an element relates to or filters on, for table, form-link and
' object-link elements. TableElement caches the active object's globals during Parse and later
' uses them, or its sibling elements, to find a filter table. The link elements resolve a table
' through ReferenceManager from an object property or a form number, and otherwise use the base
' class.
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.References


Partial Friend NotInheritable Class TableElement : Inherits ElementBase

    Friend Property TableName As String
    Private Property Globals As Instances

    Public Sub New(parent2 As IElementContainer)
        MyBase.New(parent2)
    End Sub

    ''' <summary>
    ''' Parse must run before FilterTableNo reads Globals for a LinkTable property.
    ''' </summary>
    Public Overrides Sub Parse(parser As Parser)
        Globals = parser.ActiveParseObject.Globals
    End Sub

    Public Overrides Function RelatedTableNo() As Integer
        Return TableNo
    End Function

    ''' <summary>
    ''' Without LinkTable it returns only on reaching itself with a table already found; for
    ''' example, siblings A (indent 0, table 18) then Me (indent 1) yield 18, and no earlier match
    ''' ends at 0. With LinkTable, the upper-cased name must be a keyed global whose entity is
    ''' exactly BasicEntity, not a subclass.
    ''' </summary>
    Public Overrides Function FilterTableNo() As Integer
        Dim result As Integer
        Dim currentIndent = Indent
        Dim prop = GetPropertyByPropertyType(PropertyType.LinkTable)

        ' Without LinkTable, the table comes from the nearest earlier sibling one indent level up that
        ' has a table number.
        If IsNothing(prop) Then
            For Each element As TableElement In Parent.Elements.OfType(Of TableElement)()
                If element Is Me AndAlso result <> 0 Then Return result
                If element.TableNo <> 0 AndAlso element.Indent = currentIndent - 1 Then result = element.TableNo
            Next
        ElseIf Globals.KeyedInstances.ContainsKey(UCase(prop.Text)) Then
            Dim entity = Globals.KeyedInstances(UCase(prop.Text)).Entity
            If entity.GetType() Is GetType(BasicEntity) Then Return CType(entity, BasicEntity).TableNo
        End If

        Return 0
    End Function

End Class

Friend NotInheritable Class FormLinkElement : Inherits ElementBase

    Public Sub New(parent2 As IElementContainer)
        MyBase.New(parent2)
    End Sub

    Public Overrides Function RelatedTableNo() As Integer
        ' The bcS object property takes precedence over the bcL form number. CType throws
        ' InvalidCastException if the stored property is of another class.
        Dim prop = GetPropertyByPropertyType(PropertyType.bcS)

        If Not IsNothing(prop) Then
            Dim objectProp As ObjectProperty = CType(prop, ObjectProperty)
            Return ReferenceManager.ResolveTableNo(objectProp.ObjectType, objectProp.ObjectNo)
        End If

        prop = GetPropertyByPropertyType(PropertyType.bcL)

        If Not IsNothing(prop) Then
            Dim refId As FormNoProperty = CType(prop, FormNoProperty)
            Return ReferenceManager.ResolveTableNo(ObjectType.Form, refId.FormNo)
        End If

        Return MyBase.RelatedTableNo()
    End Function

End Class

Friend NotInheritable Class ObjectLinkElement : Inherits ElementBase
    Public Sub New(parent2 As IElementContainer)
        MyBase.New(parent2)
    End Sub

    Public Overrides Function RelatedTableNo() As Integer
        Dim cp = GetPropertyByPropertyType(PropertyType.bcS)

        ' Without a bcS property, the base class's resolution is used.
        If IsNothing(cp) Then Return MyBase.RelatedTableNo()

        Dim objectProp As ObjectProperty = CType(cp, ObjectProperty)
        Return ReferenceManager.ResolveTableNo(objectProp.ObjectType, objectProp.ObjectNo)
    End Function

End Class
