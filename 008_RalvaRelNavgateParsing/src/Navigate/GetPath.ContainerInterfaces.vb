Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Namespace Navigate
Partial Public NotInheritable Class GetPath

    ''' <summary>
    ''' The path of a section container: an object, an element or a container property.
    ''' </summary>
    Private Shared Function ContainerPath(ByVal CurObj As ISectionContainer) As String
        If TypeOf CurObj Is CALObject.Elements.IElement Then Return ElementPath(DirectCast(CurObj, CALObject.Elements.IElement))
        If TypeOf CurObj Is PropertyContainer Then Return PropertyPath(DirectCast(CurObj, IProperty))
        Return ContainerPath(DirectCast(CurObj, CALObject.Obj))
    End Function

    ''' <summary>
    ''' The path of a property container: an object, an element, a procedure or a variable.
    ''' </summary>
    Private Shared Function ContainerPath(ByVal CurObj As IPropertyContainer) As String
        If TypeOf CurObj Is CALObject.Elements.IElement Then Return ElementPath(DirectCast(CurObj, CALObject.Elements.IElement))
        If TypeOf CurObj Is CALObject.Procedure Then Return ProcedurePath(DirectCast(CurObj, CALObject.Procedure))
        If TypeOf CurObj Is Variable Then Return VariablePath(DirectCast(CurObj, Variable))
        Return ContainerPath(DirectCast(CurObj, CALObject.Obj))
    End Function

    ''' <summary>
    ''' The path of a variable container: an object or a procedure.
    ''' </summary>
    Private Shared Function ContainerPath(ByVal CurObj As IVariableContainer) As String
        If TypeOf CurObj Is CALObject.Procedure Then Return ProcedurePath(DirectCast(CurObj, CALObject.Procedure))
        Return ContainerPath(DirectCast(CurObj, CALObject.Obj))
    End Function

End Class
End Namespace
