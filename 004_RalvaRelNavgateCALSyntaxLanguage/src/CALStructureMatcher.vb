Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Analysis

''' <summary>
''' The structure matcher service: highlights the references of the identifier at the caret.
''' </summary>
Friend NotInheritable Class CALStructureMatcher
    Implements IStructureMatcher

    Public Function Match(ByVal snapshotOffset As TextSnapshotOffset, ByVal options As IStructureMatchOptions) As IStructureMatchResultSet Implements IStructureMatcher.Match
        Return StructureMatcher.Match(snapshotOffset)
    End Function

End Class
