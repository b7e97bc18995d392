' Builds a tree of parse nodes over the source text: an object node owns element and procedure
' nodes, and each node records the start and end offsets of the range it covers.
' FindDescendantNode walks down this tree to the deepest node whose range contains an offset, and
' GetBestPropertyContainer walks up it to the nearest node that supplies properties. Parse runs
' from the object node down: the object node creates a fresh parse state, and element nodes push
' table scope layers on it while their children are parsed. AddElements runs upward, with each
' node appending its insertable items before passing the collection to its parent.
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.AddElement

Namespace ObjectTree
    Partial Public MustInherit Class ObjectNodeBase
        Implements IObjectNode

        Public Overridable ReadOnly Property ObjectNodeType() As ObjectNodeType Implements IObjectNode.ObjectNodeType
            Get
                ' Returning Nothing here yields the enum's default value, so subclasses override
                ' this to report their real kind.
                Return Nothing
            End Get
        End Property

        Public Overridable Property Name() As String

        Public Property EndOffset() As Nullable(Of Integer) Implements IObjectNode.EndOffset

        Public Property StartOffset() As Nullable(Of Integer) Implements IObjectNode.StartOffset

        Public Property Parent() As IObjectNode Implements IObjectNode.Parent

        Public Property Children() As Collection(Of IObjectNode) = New Collection(Of IObjectNode) Implements IObjectNode.Children

        Friend Overridable Property PropertyContainer() As CALObject.Properties.IPropertyContainer Implements IObjectNode.PropertyContainer
            Get
                Return Nothing
            End Get
            Set(value As CALObject.Properties.IPropertyContainer)
                'Do nothing
            End Set
        End Property

        Public Overridable Function AddToNavigableList() As Boolean
            Return False
        End Function

        Friend Function GetBestPropertyContainer() As CALObject.Properties.IPropertyContainer Implements IObjectNode.GetBestPropertyContainer
            ' When this node has no container, ask the parent, and so on up the tree. A node whose
            ' Parent is not an ObjectNodeBase makes the CType fail with an InvalidCastException.
            If PropertyContainer Is Nothing Then
                If Parent Is Nothing Then
                    Return Nothing
                End If

                Return CType(Parent, ObjectNodeBase).GetBestPropertyContainer()
            End If

            Return PropertyContainer
        End Function

        Public Function FindDescendantNode(offset As Integer) As IObjectNode Implements IObjectNode.FindDescendantNode
            ' Children are checked in order, so the first child whose range contains the offset
            ' wins when ranges overlap. For example, a child covering 10 to 20 and an offset of 15
            ' sends the search into that child.
            For Each node In Children
                ' With Nullable offsets, a missing StartOffset or EndOffset makes the comparison
                ' Nothing, which the If treats as false, so nodes without a full range are
                ' skipped.
                If node.StartOffset <= offset And node.EndOffset >= offset Then
                    Return node.FindDescendantNode(offset)
                End If
            Next

            ' No child matched, so this node is the deepest match if its own range holds the
            ' offset; otherwise the caller receives Nothing.
            If StartOffset <= offset And EndOffset >= offset Then
                Return Me
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' By default a node has nothing of its own to offer and forwards the collection to its
        ''' parent. This needs a non-null Parent somewhere up the chain that overrides this method
        ''' and stops the forwarding.
        ''' </summary>
        Friend Overridable Sub AddElements(ByRef addElementItems As Collection(Of AddElementBase)) Implements IObjectNode.AddElements
            Parent.AddElements(addElementItems)
        End Sub


        Public Overrides Function ToString() As String
            Return "" & ObjectNodeType & ":" & Name
        End Function
    End Class

    Public NotInheritable Class ObjectNodeElement
        Inherits ObjectNodeBase

        Private m_element As CALObject.Elements.IElement

        Public Overrides ReadOnly Property ObjectNodeType() As ObjectNodeType
            Get
                Return ObjectNodeType.Element
            End Get
        End Property

        Public Property Element() As CALObject.Elements.IElement
            Get
                Return m_element
            End Get
            Set(value As CALObject.Elements.IElement)
                m_element = value

                ' Both Range locations must be present. The offsets are copied when the element is
                ' assigned, so a later change to the element's range is not reflected here.
                StartOffset = value.Range.StartLocation.Offset
                EndOffset = value.Range.EndLocation.Offset

                Name = value.Name
            End Set
        End Property


        Public Overrides Function AddToNavigableList() As Boolean
            Dim ElementId As Integer

            ElementId = m_element.ElementId

            ' Only field elements are offered for navigation.
            If ElementId = CALObject.Elements.ElementType.Field Then
                Return True
            End If

            Return False
        End Function

        Friend Overrides Sub Parse(parser As Parsing.Parser)
            Dim childParseResetDone As Boolean
            Dim elementId As Integer
            Dim currentElement As TableElement

            If m_element IsNot Nothing Then
                Element.Parse(parser)

                elementId = Element.ElementId

                ' Trigger and Line elements put their table's instance on the scope while their
                ' children parse. That layer is popped again after the base parse because
                ' childParseResetDone is set.
                If elementId = CALObject.Elements.ElementType.Trigger Then
                    currentElement = CType(Element, TableElement)

                    ' Global instances are looked up by the upper-cased table name.
                    parser.ActiveParseObject.Scope.PushLayer(New Identification.Identity(parser.ActiveParseObject.Globals.Instances(UCase(currentElement.TableName))))

                    parser.ActiveParseObject.DataItemTableNo = currentElement.TableNo

                    childParseResetDone = True
                ElseIf elementId = CALObject.Elements.ElementType.Line Then
                    currentElement = CType(Element, TableElement)

                    parser.ActiveParseObject.Scope.PushLayer(New Identification.Identity(parser.ActiveParseObject.Globals.Instances(UCase(currentElement.TableName))))

                    parser.ActiveParseObject.DataItemTableNo = currentElement.TableNo

                    childParseResetDone = True
                ElseIf elementId = CALObject.Elements.ElementType.Row Then
                    currentElement = CType(Element, TableElement)

                    ' Only rows whose upper-cased row-type property equals this exact value change
                    ' the scope, and their layer is not popped after the children parse.
                    If UCase(currentElement.GetPropertyValue(CALObject.Properties.PropertyType.RowType).ToString()) = "[^K^VKZR" Then
                        ' ReadPosition counts the rows that have pushed a layer, so every matching
                        ' row after the first replaces the previous row's layer. The first row
                        ' finds 0, skips the pop, pushes and leaves 1; the second pops, pushes and
                        ' leaves 2.
                        If parser.ReadPosition > 0 Then
                            parser.ActiveParseObject.Scope.PopLayer()
                        End If

                        parser.ActiveParseObject.Scope.PushLayer(New Identification.Identity(parser.ActiveParseObject.Globals.Instances(UCase(currentElement.TableName))))

                        parser.ActiveParseObject.DataItemTableNo = currentElement.TableNo

                        parser.ReadPosition += 1
                    End If
                End If
            End If

            ' The base parse runs after the push, so any layer pushed above is active while it
            ' runs.
            MyBase.Parse(parser)

            If childParseResetDone = True Then
                parser.ActiveParseObject.Scope.PopLayer()
            End If
        End Sub

        Friend Overrides Property PropertyContainer() As CALObject.Properties.IPropertyContainer
            Get
                Return m_element
            End Get
            Set
                'Do nothing
            End Set
        End Property
    End Class

    Public NotInheritable Class ObjectNodeObject
        Inherits ObjectNodeBase

        Private m_obj As CALObject.Obj

        Public Overrides ReadOnly Property ObjectNodeType() As ObjectNodeType
            Get
                Return ObjectNodeType.Object
            End Get
        End Property

        Public Overrides Property Name() As String
            Get
                ' The getter reads the wrapped object's name, so a value passed to the setter is
                ' stored in the base but not returned here.
                Return m_obj.Name
            End Get
            Set(value As String)
                MyBase.Name = value
            End Set
        End Property

        Public Property Obj() As CALObject.Obj
            Get
                Return m_obj
            End Get
            Set(value As CALObject.Obj)
                m_obj = value
                With value.Range
                    StartOffset = .StartLocation.Offset

                    ' EndOffset is set only when the range has an end location; otherwise it keeps
                    ' its previous value, and a missing end stops FindDescendantNode from matching
                    ' this node.
                    If Not .EndLocation Is Nothing Then
                        EndOffset = .EndLocation.Offset
                    End If

                End With
            End Set
        End Property

        Friend Overrides Sub Parse(parser As Parsing.Parser)
            ' Each object gets a new ParseObject and scope, so scope layers and table numbers from
            ' a previously parsed object are not carried over.
            parser.ActiveParseObject = New Parsing.ParseObject

            parser.ActiveParseObject.Scope = New IndentationCollector

            parser.ActiveParseObject.Obj = Obj

            Sentinel.Prepare(parser, Obj)

            ' If the parser reports itself ready after Prepare, nothing of this object is parsed
            ' and identifiers are not registered.
            If parser.Ready Then
                Return
            End If

            Obj.Parse(parser)

            MyBase.Parse(parser)

            ' Identifiers are registered only after the object and all its child nodes have been
            ' parsed.
            parser.RegisterIdentifiers()
        End Sub

        Friend Overrides Property PropertyContainer() As CALObject.Properties.IPropertyContainer
            Get
                Return m_obj
            End Get
            Set
                'Do nothing
            End Set
        End Property

        ''' <summary>
        ''' This ends the upward AddElements chain: it adds global variables and procedures and does
        ''' not call the base.
        ''' </summary>
        Friend Overrides Sub AddElements(ByRef addElementItems As Collection(Of AddElementBase))
            addElementItems.Add(New AddElementVariable(Obj, VariableType.GlobalVariable))
            addElementItems.Add(New AddElementProcedure(Obj))
        End Sub
    End Class

    Public NotInheritable Class ObjectNodeObjects
        Inherits ObjectNodeBase

        Public Overrides ReadOnly Property ObjectNodeType() As ObjectNodeType
            Get
                Return ObjectNodeType.Objects
            End Get
        End Property
    End Class

    Public NotInheritable Class ObjectNodeProcedure
        Inherits ObjectNodeBase

        Private m_procedure As CALObject.Procedure

        Public Overrides ReadOnly Property ObjectNodeType() As ObjectNodeType
            Get
                Return ObjectNodeType.Procedure
            End Get
        End Property

        Public Property Procedure() As CALObject.Procedure
            Get
                Return m_procedure
            End Get
            Set(value As CALObject.Procedure)
                m_procedure = value

                StartOffset = value.Range.StartLocation.Offset
                EndOffset = value.Range.EndLocation.Offset

                Name = value.Name
            End Set
        End Property

        Public Overrides Function AddToNavigableList() As Boolean

            ' Procedures that belong to a property are left out of the navigable list.
            Return (Procedure.ParentProperty Is Nothing)
        End Function

        Friend Overrides Sub Parse(parser As Parsing.Parser)
            If m_procedure IsNot Nothing Then
                ' The exact type is compared, so only a parent of type ObjectNodeProperty itself
                ' skips this procedure's own parse; the child nodes are still parsed by the base
                ' call.
                If Not Parent.GetType Is GetType(ObjectNodeProperty) Then
                    m_procedure.Parse(parser)
                End If
            End If

            MyBase.Parse(parser)

        End Sub

        Friend Overrides Property PropertyContainer() As CALObject.Properties.IPropertyContainer
            Get

                ' Returning Nothing for a property's procedure makes GetBestPropertyContainer
                ' continue upward to the parent node.
                If m_procedure.ParentProperty Is Nothing Then
                    Return m_procedure
                Else
                    Return Nothing
                End If
            End Get
            Set
                'Do nothing
            End Set
        End Property

        Friend Overrides Sub AddElements(ByRef addElementItems As Collection(Of AddElementBase))
            ' An exit value counts as present if the procedure has an ExitValue or any of its
            ' variables has the ExitValue type.
            Dim foundExitValue As Boolean = Procedure.ExitValue IsNot Nothing
            Dim Variable As CALObject.Variables.Variable

            ' Items are appended in this order: local variable, then parameter and exit value for
            ' standalone procedures, then whatever the parent chain adds.
            addElementItems.Add(New AddElementVariable(Procedure, VariableType.LocalVariable))

            If Procedure.ParentProperty Is Nothing Then
                addElementItems.Add(New AddElementVariable(Procedure, VariableType.Parameter))

                For Each Variable In Procedure.Variables
                    If Variable.VariableType = VariableType.ExitValue Then
                        foundExitValue = True
                    End If
                Next

                If foundExitValue = False Then
                    addElementItems.Add(New AddElementVariable(Procedure, VariableType.ExitValue))
                End If
            End If

            ' Forwarding to the base passes the same collection to the parent, so an enclosing
            ' object node appends its global variable and procedure items after these.
            MyBase.AddElements(addElementItems)
        End Sub
    End Class
End Namespace
