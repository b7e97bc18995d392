Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Namespace Navigate
Partial Public NotInheritable Class GetObj

    ''' <summary>
    ''' The object a section container belongs to: an object, an element or a container property.
    ''' </summary>
    Private Shared Function FromContainer(ByVal CurObj As ISectionContainer) As CALObject.Obj
        If TypeOf CurObj Is CALObject.Elements.IElement Then Return FromElement(DirectCast(CurObj, CALObject.Elements.IElement))
        If TypeOf CurObj Is PropertyContainer Then Return FromProperty(DirectCast(CurObj, IProperty))
        Return DirectCast(CurObj, CALObject.Obj)
    End Function

    ''' <summary>
    ''' The object a property container belongs to: an object, an element, a procedure or a variable.
    ''' </summary>
    Private Shared Function FromContainer(ByVal CurObj As IPropertyContainer) As CALObject.Obj
        If TypeOf CurObj Is CALObject.Elements.IElement Then Return FromElement(DirectCast(CurObj, CALObject.Elements.IElement))
        If TypeOf CurObj Is CALObject.Procedure Then Return FromProcedure(DirectCast(CurObj, CALObject.Procedure))
        If TypeOf CurObj Is Variable Then Return FromVariable(DirectCast(CurObj, Variable))
        Return DirectCast(CurObj, CALObject.Obj)
    End Function

    ''' <summary>
    ''' The object a variable container belongs to: an object or a procedure.
    ''' </summary>
    Private Shared Function FromContainer(ByVal CurObj As IVariableContainer) As CALObject.Obj
        If TypeOf CurObj Is CALObject.Procedure Then Return FromProcedure(DirectCast(CurObj, CALObject.Procedure))
        Return DirectCast(CurObj, CALObject.Obj)
    End Function

End Class
End Namespace
