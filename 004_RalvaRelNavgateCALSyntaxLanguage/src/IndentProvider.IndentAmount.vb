Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing
Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.Parsing.Navigate
Partial Friend NotInheritable Class IndentProvider
    Private Shared Function GetProcedureIndent(ByVal e As Procedure, ByVal o As Int32) As Int32
        If e.CompileUnit Is Nothing Then Return o
        Return GetCompileUnitIndent(e.CompileUnit, o)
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
    ''' On any exception, o, the caller's default amount, is the result.
    ''' </summary>
    Private Shared Function GetIndentAmountSafe(ByVal e As TextSnapshotOffset, ByVal o As Int32) As Int32
        Try
            Return CalculateIndentAmount(e, o)
        Catch ex As Exception
            ErrorDisplay.Display(ex)
            Return o
        End Try
    End Function

    ''' <summary>
    ''' The result never falls below the procedure's indent (Procedure.Indent). With indent 8: o=4
    ''' gives 8, o=12 gives 12.
    ''' </summary>
    Private Shared Function GetCompileUnitIndent(ByVal e As CompileUnit, ByVal o As Int32) As Int32
        If o >= e.Procedure.Indent() Then Return o
        Return e.Procedure.Indent()
    End Function
End Class
