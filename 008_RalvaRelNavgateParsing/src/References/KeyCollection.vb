' Wraps an editable list of EntityKey items, which starts empty for each instance.
Imports RalvaRel.Navgate.Parsing.References.Entities

Namespace References

    Public NotInheritable Class KeyCollection

        Public Property Keys As New Collections.ObjectModel.Collection(Of EntityKey)

    End Class

End Namespace
