Imports ActiproSoftware.Text
Imports System.Windows.Controls

Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.CALObject

Public NotInheritable Partial Class Tabber
    ''' <summary>
    ''' Any exception from InsertTabCore is swallowed and reported as False, so a failed tab
    ''' never interrupts editing.
    ''' </summary>
    Public Shared Function InsertTab(ByVal snapshotRange As TextSnapshotRange) As Boolean
        Try
            Return InsertTabCore(snapshotRange)
        Catch ex As Exception
        End Try
        Return False
    End Function

End Class
