Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing
Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.Parsing.Navigate
Partial Public NotInheritable Class IndentProvider
    Private Shared Function GetProcedureIndent(ByVal e As Procedure, ByVal o As Int32) As Int32
        If Equality.IsNull(CompileUnits.GetCompileUnit(e)) Then Return o
        Return GetCompileUnitIndent(CompileUnits.GetCompileUnit(e), o)
    End Function
    ''' <summary>
    ''' With GateSwitch on, a failure is logged and defaultAmount is returned instead of throwing.
    ''' </summary>
    Public Shared Function GetIndentAmount(ByVal snapshotOffset As TextSnapshotOffset, ByVal defaultAmount As Int32) As Int32
        If GateSwitch.Enabled Then
            Return GetIndentAmountSafe(snapshotOffset, defaultAmount)
        End If
        Return CalculateIndentAmount(snapshotOffset, defaultAmount)
    End Function
    ''' <summary>
    ''' On any exception, o, the caller's default amount, is the result.
    ''' </summary>
    Private Shared Function GetIndentAmountSafe(ByVal e As TextSnapshotOffset, ByVal o As Int32) As Int32
        Try
            Return CalculateIndentAmount(e, o)
        Catch ex As Exception
            LogLevels.Failure()
            Return o
        End Try
    End Function

    ''' <summary>
    ''' The result never falls below the procedure's start offset. With start 8: o=4 gives 8, o=12
    ''' gives 12.
    ''' </summary>
    Private Shared Function GetCompileUnitIndent(ByVal e As CompileUnit, ByVal o As Int32) As Int32
        If o >= CodeMessageAccessor.GetStartOffset(ProcedureLocator.GetProcedure(e)) Then Return o
        Return CodeMessageAccessor.GetStartOffset(ProcedureLocator.GetProcedure(e))
    End Function
End Class
