#Region " Imports "

Imports ActiproSoftware.Windows.Controls.SyntaxEditor

#End Region

''' <summary>
''' Represents a class that can provide indenting at insert time for a specific language.
''' </summary>
Partial Friend NotInheritable Class IndentProvider
    Implements ActiproSoftware.Windows.Controls.SyntaxEditor.IIndentProvider

    Public ReadOnly Property Mode As IndentMode Implements IIndentProvider.Mode
        Get
            Return IndentMode.Smart
        End Get
    End Property

    ''' <summary>
    ''' The service call; the work is done by the Shared GetIndentAmount.
    ''' </summary>
    Private Function GetIndentAmountOfOffset(ByVal snapshotOffset As ActiproSoftware.Text.TextSnapshotOffset, ByVal defaultAmount As Integer) As Integer Implements IIndentProvider.GetIndentAmount
        Return GetIndentAmount(snapshotOffset, defaultAmount)
    End Function

    ''' <summary>
    ''' Inside a procedure the new line is indented at least to the procedure's code column;
    ''' anywhere else the editor's default amount stays.
    ''' </summary>
    Private Shared Function CalculateIndentAmount(ByVal snapshotOffset As ActiproSoftware.Text.TextSnapshotOffset, ByVal defaultAmount As Integer) As Integer
        Dim procedure As RalvaRel.Navgate.Parsing.CALObject.Procedure = GetProcedure.ProcedureAt(snapshotOffset.Snapshot, snapshotOffset.Offset)
        If procedure Is Nothing Then
            Return defaultAmount
        End If
        Return GetProcedureIndent(procedure, defaultAmount)
    End Function

End Class
