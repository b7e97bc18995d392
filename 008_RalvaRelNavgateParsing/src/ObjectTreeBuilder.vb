Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.ObjectTree

''' <summary>
''' Builds the object tree.
''' </summary>
Friend NotInheritable Class ObjectTreeBuilder

    Private Sub New()

    End Sub

    ''' <summary>
    ''' The tree of the objects with their offsets, in the order they are checked: under each object
    ''' its properties, its sections (elements with their properties and sections), its variables
    ''' and its procedures (with their variables). A trigger property holds its procedure.
    ''' </summary>
    Friend Shared Function Build(objs As Collection(Of Obj)) As ObjectNodeObjects
        Dim root As New ObjectNodeObjects
        For Each obj In objs
            Dim objectNode = Add(root, New ObjectNodeObject With {.Obj = obj})
            AddProperties(objectNode, obj)
            AddSections(objectNode, obj)
            AddVariables(objectNode, obj)
            For Each procedure In obj.Procedures
                AddProcedure(objectNode, procedure)
            Next
        Next
        Return root
    End Function

    Private Shared Function Add(Of T As ObjectNodeBase)(parent As ObjectNodeBase, node As T) As T
        node.Parent = parent
        parent.Children.Add(node)
        Return node
    End Function

    Private Shared Sub AddProperties(parent As ObjectNodeBase, container As IPropertyContainer)
        If container.Properties Is Nothing Then Return
        For Each item In container.Properties
            Dim propertyNode = Add(parent, New ObjectNodeProperty With {.Property = item})
            If TypeOf item Is PropertyProcedure Then AddProcedure(propertyNode, DirectCast(item, PropertyProcedure).Procedure)
            If TypeOf item Is ISectionContainer Then AddSections(propertyNode, DirectCast(item, ISectionContainer))
        Next
    End Sub

    Private Shared Sub AddSections(parent As ObjectNodeBase, container As ISectionContainer)
        If container.Sections Is Nothing Then Return
        For Each section In container.Sections
            Dim sectionNode = Add(parent, New ObjectNodeSection With {.Section = section})
            For Each element In section.Elements
                Dim elementNode = Add(sectionNode, New ObjectNodeElement With {.Element = element})
                AddProperties(elementNode, element)
                AddSections(elementNode, element)
            Next
        Next
    End Sub

    Private Shared Sub AddVariables(parent As ObjectNodeBase, container As IVariableContainer)
        For Each item In container.Variables
            Add(parent, New ObjectNodeVariable With {.Variable = item})
        Next
    End Sub

    ''' <summary>
    ''' A procedure without a range of its own (a trigger) is left out, its variables too.
    ''' </summary>
    Private Shared Sub AddProcedure(parent As ObjectNodeBase, procedure As Procedure)
        If procedure Is Nothing OrElse procedure.Range.StartLocation Is Nothing OrElse procedure.Range.EndLocation Is Nothing Then Return
        AddVariables(Add(parent, New ObjectNodeProcedure With {.Procedure = procedure}), procedure)
    End Sub

End Class
