' Builds a lookup of named instances, keyed by the upper-cased name, from object snapshots, member
' collections and a procedure's variables. AddInstance and IndexMembers use Dictionary.Add, so a
' name already in the index makes them throw. RebuildIndex clears the index before refilling it,
' but a repeated name within the members still throws. AddProcedureInstances skips names already
' present, so procedure variables never replace entries indexed earlier.
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.References

Namespace Identification
Public NotInheritable Class Instances

    Public Sub New()

    End Sub

    Public Property KeyedInstances As New Dictionary(Of String, Instance)

    Friend Property AlternateInstances As New Dictionary(Of String, Instance)

    Friend Sub AddInstance(ByVal Name As String, ByVal ObjectType As Integer, ByVal ObjectNo As Integer)
        Dim tInst As New Instance
        With tInst
            .Entity = ReferenceManager.GetObjectSnapshot(ObjectType, ObjectNo)
            .Name = Name
        End With
        ' Keys are upper-cased, so "abc" and "ABC" collide and the second Add throws.
        KeyedInstances.Add(tInst.Name.ToUpper, tInst)
    End Sub

    Friend Sub IndexMembers(ByVal Members As Members)
        ' A Nothing collection leaves the index unchanged; entities with a Nothing name are
        ' skipped below.
        If IsNothing(Members) Then Return
        For Each mbr As References.Entities.IEntity In Members.Items.Values
            If Not IsNothing(mbr.Name) Then
                Dim tInst As New Instance
                With tInst
                    .Name = mbr.Name
                    .Entity = mbr
                End With
                KeyedInstances.Add(tInst.Name.ToUpper, tInst)
            End If
        Next
    End Sub

    Friend Sub RebuildIndex(ByVal Members As Members)
        If IsNothing(Members) Then Return
        ' The clear happens only after the null check, so passing Nothing keeps the old index.
        KeyedInstances.Clear()
        For Each mbr As References.Entities.IEntity In Members.Items.Values
            If Not IsNothing(mbr.Name) Then
                Dim tInst As New Instance
                With tInst
                    .Name = mbr.Name
                    .Entity = mbr
                End With
                KeyedInstances.Add(tInst.Name.ToUpper, tInst)
            End If
        Next
    End Sub

    Friend Sub AddProcedureInstances(ByVal Obj As CALObject.Obj, ByVal Procedure As CALObject.Procedure)
        'Add the variables from the procedure
        Dim procEntities As Collection(Of References.Entities.IEntity) = New ObjectEntities().GetEntities(Obj, Procedure)
        If Not IsNothing(procEntities) Then
            For Each var As References.Entities.IEntity In procEntities
                If Not IsNothing(var.Name) Then
                    Dim tInst As New Instance
                    tInst.Name = var.Name
                    tInst.Entity = var
                    ' Existing keys win: a procedure variable whose name matches an entry already
                    ' indexed is dropped, and that entry stays.
                    If KeyedInstances.ContainsKey(tInst.Name.ToUpper) = False Then
                        KeyedInstances.Add(tInst.Name.ToUpper, tInst)
                    End If
                End If
            Next
        End If
    End Sub
End Class
End Namespace
