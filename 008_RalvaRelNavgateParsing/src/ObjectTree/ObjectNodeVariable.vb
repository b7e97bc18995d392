' Tree node for a variable. Setting Variable copies its range offsets and name onto the node, and
' parsing parses the variable before the base. The variable itself serves as the node's property
' container.
Namespace ObjectTree
''' <summary>
''' A object node variable can be a variable, text constant or property
''' </summary>
Public NotInheritable Class ObjectNodeVariable
    Inherits ObjectNodeBase

    Private _variable As CALObject.Variables.Variable

    Public Overrides ReadOnly Property ObjectNodeType() As RalvaRel.Navgate.Parsing.ObjectTree.ObjectNodeType
        Get
            Return ObjectTree.ObjectNodeType.Variable
        End Get
    End Property

    Public Property [Variable]() As CALObject.Variables.Variable
        Get
            Return Me._variable
        End Get
        Set(ByVal value As CALObject.Variables.Variable)
            Me._variable = value

            'Set the startoffset
            If Not IsNothing(value.Range.StartLocation) Then
                Me.StartOffset = value.Range.StartLocation.Offset
            End If

            'Set the endoffset 
            If Not IsNothing(value.Range.EndLocation) Then
                Me.EndOffset = value.Range.EndLocation.Offset
            Else
                ' Without an end location the node spans zero characters, e.g. start 120 gives end
                ' 120, while a missing start location leaves StartOffset at its earlier value.
                Me.EndOffset = Me.StartOffset
            End If

            Name = value.Name

        End Set
    End Property

    Friend Overrides Sub Parse(ByVal parser As RalvaRel.Navgate.Parsing.Parsing.Parser)

        ' Parsing of the variable is skipped when none has been set, but the base parse still
        ' runs.
        If Not IsNothing(Me._variable) Then
            Me._variable.Parse(parser)
        End If

        MyBase.Parse(parser)
    End Sub

    ''' <summary>
    ''' Assignments are ignored, so the container always follows Variable.
    ''' </summary>
    Friend Overrides Property PropertyContainer() As CALObject.Properties.IPropertyContainer
        Get
            Return Me._variable
        End Get
        Set(ByVal value As CALObject.Properties.IPropertyContainer)
            'Do nothing
        End Set
    End Property
End Class
End Namespace
