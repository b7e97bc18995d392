' Builds a dotted path that locates an item inside its object. The path starts with the object
' number and adds one letter-tagged index per level: l for sections, z for elements, o for
' properties, j for procedures and i for variables. Each index is the item's IndexOf position
' within its parent's collection.
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Namespace Navigate
Partial Public NotInheritable Class GetPath
    Public Sub New()

    End Sub
    Private Shared Function ContainerPath(ByVal CurObj As CALObject.Obj) As String
        ' Concatenating with "" turns the number into text.
        Return "" & CurObj.ObjectNo
    End Function

    Private Shared Function ContainerPath(ByVal CurObj As CALObject.Sections.ISection) As String
        ' For example, section 1 of object 50 gives "50.l1", and element 2 in that section gives
        ' "50.l1.z2".
        Return ContainerPath(CurObj.Parent) & ".l" & CurObj.Parent.Sections.IndexOf(CurObj)
    End Function

    Friend Shared Function ElementPath(ByVal CurObj As CALObject.Elements.IElement) As String
        Return ContainerPath(CurObj.Parent) & ".z" & CurObj.Parent.Elements.IndexOf(CurObj)
    End Function

    Private Shared Function PropertyPath(ByVal CurObj As CALObject.Properties.IProperty) As String
        Return ContainerPath(CurObj.Parent) & ".o" & CurObj.Parent.Properties.IndexOf(CurObj)
    End Function

    Friend Shared Function ProcedurePath(CurObj As CALObject.Procedure) As String
        ' A procedure owned by a property takes that property's path, so it gets no j segment of
        ' its own.
        If CurObj.ParentProperty IsNot Nothing Then
            Return PropertyPath(CurObj.ParentProperty)
        End If
        Return ContainerPath(CurObj.Obj) & ".j" & CurObj.Obj.Procedures.IndexOf(CurObj)
    End Function

    Friend Shared Function VariablePath(CurObj As CALObject.Variables.Variable) As String
        Return ContainerPath(CurObj.Parent) & ".i" & CurObj.Parent.Variables.IndexOf(CurObj)
    End Function

    Private Shared Function ContainerPath(ByVal CurObj As CALObject.Elements.IElementContainer) As String
        Dim SecObj As CALObject.Sections.ISection = DirectCast(CurObj, CALObject.Sections.ISection)
        Return ContainerPath(SecObj)
    End Function
End Class
End Namespace
