Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing
Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.Parsing.Navigate
Partial Friend NotInheritable Class IndentProvider
    Private Shared Function GetProcedureIndent(ByVal procedure As Procedure, ByVal defaultAmount As Int32) As Int32
        If procedure.CompileUnit Is Nothing Then Return defaultAmount
        Return GetCompileUnitIndent(procedure.CompileUnit, defaultAmount)
    End Function
    ''' <summary>
    ''' With Parsing.Settings.ErrorHandling on, a failure is logged and defaultAmount is returned instead of throwing.
    ''' </summary>
    Public Shared Function GetIndentAmount(ByVal snapshotOffset As TextSnapshotOffset, ByVal defaultAmount As Int32) As Int32
        If Parsing.Settings.ErrorHandling Then
            Return GetIndentAmountSafe(snapshotOffset, defaultAmount)
        End If
        Return CalculateIndentAmount(snapshotOffset, defaultAmount)
    End Function
    ''' <summary>
    ''' On any exception, the caller's defaultAmount is the result.
    ''' </summary>
    Private Shared Function GetIndentAmountSafe(ByVal snapshotOffset As TextSnapshotOffset, ByVal defaultAmount As Int32) As Int32
        Try
            Return CalculateIndentAmount(snapshotOffset, defaultAmount)
        Catch ex As Exception
            ErrorDisplay.Display(ex)
            Return defaultAmount
        End Try
    End Function

    ''' <summary>
    ''' The result never falls below the procedure's indent (Procedure.Indent). With indent 8: defaultAmount=4
    ''' gives 8, defaultAmount=12 gives 12.
    ''' </summary>
    Private Shared Function GetCompileUnitIndent(ByVal compileUnit As CompileUnit, ByVal defaultAmount As Int32) As Int32
        If defaultAmount >= compileUnit.Procedure.Indent() Then Return defaultAmount
        Return compileUnit.Procedure.Indent()
    End Function
End Class
