Namespace AddElement
''' <summary>
''' A menu entry that adds a new procedure to an object and places it after the procedure at the
''' menu offset.
''' </summary>
Public NotInheritable Class AddElementProcedure
    Inherits AddElementBase

    Sub New(ByVal obj2 As CALObject.Obj)
        Obj = obj2
    End Sub

    Private Property Obj As CALObject.Obj

    Public Overrides ReadOnly Property Header As String
        Get
            ' The same text serves as the menu header and as the base name of the new procedure.
            Return Specifications.ElementContainer.Name
        End Get
    End Property

    Private Property CreatedProcedure As CALObject.Procedure

    Public Overrides Function Execute() As Object
        CreatedProcedure = New CALObject.Procedure(Obj)
        ' The id and name are chosen before the procedure joins the list, so they are checked only
        ' against the existing procedures.
        CreatedProcedure.Id = NewId()
        CreatedProcedure.Name = NewName(Obj, Header)

        ' The first procedure whose range holds Offset gets the new one right after it; if none
        ' does, including when the object has no procedures, it goes last.
        For i As Integer = 0 To Obj.Procedures.Count - 1
            If Obj.Procedures(i).Range.OffsetInRange(Offset) Then
                Obj.Procedures.Insert(i + 1, CreatedProcedure)
                Return Obj
            End If
        Next
        Obj.Procedures.Add(CreatedProcedure)
        Return Obj
    End Function

    Public Overrides ReadOnly Property Path As String
        Get
            ' Only meaningful after Execute, which sets CreatedProcedure.
            Return Navigate.GetPath.ProcedurePath(CreatedProcedure)
        End Get
    End Property

    ''' <summary>
    ''' baseName when no procedure of the object has that name (case ignored), else baseName
    ''' followed by the first counter from 2 up that makes it unused.
    ''' </summary>
    Public Shared Function NewName(ByVal obj As CALObject.Obj, ByVal baseName As String) As String
        ' Counter 1 stands for the bare base name, so the first suffixed name ends in 2; for
        ' example, base "Proc" with "Proc" and "proc2" present gives "Proc3".
        Dim newCounter As Integer = 1
        Do While NameExists(obj, NewName(baseName, newCounter))
            newCounter += 1
        Loop
        Return NewName(baseName, newCounter)
    End Function

    Private Shared Function NewName(ByVal baseName As String, ByVal counter As Integer) As String
        If counter = 1 Then Return baseName

        ' The counter is appended with no separator, so counter 2 gives baseName & "2".
        Return baseName & CStr(counter)
    End Function

    Private Shared Function NameExists(ByVal obj As CALObject.Obj, ByVal name As String) As Boolean
        For Each child As CALObject.Procedure In obj.Procedures
            ' Names are compared ordinally with case ignored, so "PROC" blocks "Proc".
            If String.Equals(child.Name, name, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The first free id of the object's procedures.
    ''' </summary>
    Public Function NewId() As Integer
        ' Works the same way as the element id, but over the object's procedures: with ids 1000
        ' and 1001 taken and UIDOffset below 1000, the new id is 1002.
        Return FirstFreeId(Obj.Procedures.Select(Function(child) child.Id))
    End Function

End Class
End Namespace
