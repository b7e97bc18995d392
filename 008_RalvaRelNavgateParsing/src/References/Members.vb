' Holds entities by name, ignoring case. Adding keeps the first entity stored under a name, and
' lookup returns Nothing for unknown names.
Namespace References
Public NotInheritable Class Members
    Public Property Items As New Dictionary(Of String, Entities.IEntity)(StringComparer.OrdinalIgnoreCase)
    Friend Sub AddEntity(name As String, ByVal entity As Entities.IEntity)
        If Not Items.ContainsKey(name) Then Items.Add(name, entity)
    End Sub
    Friend Function FindEntity(name As String) As Entities.IEntity
        Dim entity As Entities.IEntity = Nothing
        Items.TryGetValue(name, entity)
        Return entity
    End Function
End Class


End Namespace
