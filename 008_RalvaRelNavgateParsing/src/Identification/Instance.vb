' Pairs a name with an optional entity; its text form prefers the entity's type and name over the
' plain name.
Imports RalvaRel.Navgate.Parsing.References.Entities

Namespace Identification
Public NotInheritable Class Instance
    Public Sub New()

    End Sub
    Public Property Entity As IEntity

    Public Property Name As String

    Public Overrides Function ToString() As String
        If Me.Entity IsNot Nothing Then Return Me.Entity.EntityType & "." & Me.Entity.Name
        ' In VB a Nothing name equals "", so a missing name also returns empty.
        If Me.Name = "" Then
            Return ""
        Else
            Return Me.Name
        End If
    End Function


End Class
End Namespace
