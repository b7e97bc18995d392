Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Namespace Navigate
Partial Public NotInheritable Class GetPath

    ''' <summary>
    ''' The path of a section container: an object, an element or a container property.
    ''' </summary>
    Private Shared Function ContainerPath(ByVal CurObj As ISectionContainer) As String
        Throw New NotImplementedException("[P5]")
    End Function

    ''' <summary>
    ''' The path of a property container: an object, an element, a procedure or a variable.
    ''' </summary>
    Private Shared Function ContainerPath(ByVal CurObj As IPropertyContainer) As String
        Throw New NotImplementedException("[P5]")
    End Function

    ''' <summary>
    ''' The path of a variable container: an object or a procedure.
    ''' </summary>
    Private Shared Function ContainerPath(ByVal CurObj As IVariableContainer) As String
        Throw New NotImplementedException("[P5]")
    End Function

End Class
End Namespace
