' Walks up from a section, element, property, procedure or variable to the object that owns it.
' Each overload passes its item's parent to the overload for that parent's type, and the chain
' ends at the Obj overload, which returns the object itself.
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Namespace Navigate
Partial Public NotInheritable Class GetObj
    Public Sub New()

    End Sub
    Private Shared Function FromContainer(ByVal CurObj As CALObject.Obj) As CALObject.Obj
        ' This is where the recursion ends: an object is its own container.
        Return CurObj
    End Function

    Private Shared Function FromContainer(ByVal CurObj As CALObject.Sections.ISection) As CALObject.Obj
        Return FromContainer(CurObj.Parent)
    End Function

    Friend Shared Function FromElement(ByVal CurObj As CALObject.Elements.IElement) As CALObject.Obj
        Return FromContainer(CurObj.Parent)
    End Function

    Private Shared Function FromProperty(ByVal CurObj As CALObject.Properties.IProperty) As CALObject.Obj
        Return FromContainer(CurObj.Parent)
    End Function

    Friend Shared Function FromProcedure(CurObj As CALObject.Procedure) As CALObject.Obj
        ' A procedure attached to a property climbs through that property's parent instead of
        ' through its Obj field.
        If CurObj.ParentProperty IsNot Nothing Then
            Return FromProperty(CurObj.ParentProperty)
        Else
            Return FromContainer(CurObj.Obj)
        End If
    End Function

    Private Shared Function FromVariable(CurObj As CALObject.Variables.Variable) As CALObject.Obj
        Return FromContainer(CurObj.Parent)
    End Function

    Private Shared Function FromContainer(ByVal CurObj As CALObject.Elements.IElementContainer) As CALObject.Obj
        ' The cast sends the call to the section overload, and DirectCast throws
        ' InvalidCastException if the container is not also a section.
        Dim SecObj As CALObject.Sections.ISection = DirectCast(CurObj, CALObject.Sections.ISection)
        Return FromContainer(SecObj)
    End Function
End Class
End Namespace
