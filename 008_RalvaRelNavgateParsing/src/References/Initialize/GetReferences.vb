' Collects the references of one parsed object by walking its properties, sections, object-level
' variables and procedures, in that order. Everything found goes into a collection kept on the
' instance. Properties are handled by their value type: trigger properties lead to their
' procedure's variables, container properties lead back into section walking, and all others add
' their own references. Sections hand their elements on for the same property-and-section walk, so
' nested containers recurse.
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Variables


Namespace References.Initialize
Partial Public NotInheritable Class GetReferences
    Private Property Obj As Obj
    Private Property Files As New System.Collections.Specialized.StringCollection
    ''' <summary>
    ''' Files and References belong to the instance and are not cleared here, so repeated calls on
    ''' one instance keep adding to the same collections.
    ''' </summary>
    Private Property References As New Collection(Of Reference)
    Public Function CollectReferences(obj As Obj) As Collection(Of Reference)
        Me.Obj = obj
        ProcessObject()
        Return References
    End Function
    Private Sub ProcessObject()
        ' With no object, nothing is collected and CollectReferences returns References as it
        ' already stands.
        If Obj Is Nothing Then Exit Sub
        Me.ProcessProperties(Obj)
        Me.ProcessSections(Obj)
        If Obj.Variables IsNot Nothing Then
            Me.ProcessVariables(Obj.Variables)
        End If
        Me.ProcessProcedures(Obj)
    End Sub
    Private Sub ProcessProperties(ByVal container As IPropertyContainer)
        If container IsNot Nothing Then
            If container.Properties IsNot Nothing Then
                For Each prop In container.Properties
                    ' The property's kind is looked up by its id, and that kind decides which cast
                    ' below is made.
                    Select Case PropertyType.GetById(prop.PropertyId).PropertyValueType
                        Case PropertyValueType.Trigger
                            Me.ProcessProcedure(CType(prop, PropertyProcedure))
                        Case PropertyValueType.Container
                            Me.ProcessSections(CType(prop, ISectionContainer))
                        Case Else
                            ' Every other property adds its own references, and the same Files
                            ' collection is shared across all properties of the walk.
                            prop.GetReferences(Files, Me.References)
                    End Select
                Next
            End If
        End If
    End Sub
    Private Sub ProcessSections(ByVal container As ISectionContainer)
        If container IsNot Nothing Then
            If container.Sections IsNot Nothing Then
                For Each section As SectionBase In container.Sections
                    Me.AddSection(section)
                Next
            End If
        End If
    End Sub
    Private Sub AddSection(section As IElementContainer)
        Me.AddElements(section)
    End Sub
    ''' <summary>
    ''' Properties are walked before sections, and container properties inside can reach
    ''' ProcessSections again, so the walk goes depth first.
    ''' </summary>
    Private Sub ProcessElement(ByVal element As IElement)
        Me.ProcessProperties(element)
        Me.ProcessSections(element)
    End Sub
    Private Sub ProcessProcedure(procedureProperty As PropertyProcedure)
        If procedureProperty.Procedure IsNot Nothing Then
            Me.ProcessVariableContainer(procedureProperty.Procedure)
        End If
    End Sub
    Private Sub ProcessVariables(ByVal variableList As IReadOnlyCollection(Of Variable))
        If variableList.Count > 0 Then
            For Each item In variableList
                ' Only values whose type lies strictly between None and Action in the enum's order
                ' are saved, with their object number and an empty third argument.
                If item.Value.ValueType > ValueType.None And item.Value.ValueType < ValueType.Action Then
                    Me.SaveReference(item.Value.ValueType, item.Value.ObjectNo, "")
                End If
            Next
        End If
    End Sub
    Private Sub ProcessProcedures(ByVal obj As Obj)
        If obj.Procedures.Count > 0 Then
            For Each item In obj.Procedures
                Me.ProcessProcedureVariables(item)
            Next
        End If
    End Sub
    Private Sub ProcessProcedureVariables(container As IVariableContainer)
        Me.ProcessVariableContainer(container)
    End Sub
    Private Sub ProcessVariableContainer(container As IVariableContainer)
        Me.ProcessVariables(container.Variables)
    End Sub
End Class
End Namespace
