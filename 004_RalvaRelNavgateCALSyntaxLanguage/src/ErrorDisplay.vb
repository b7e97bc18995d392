''' <summary>
''' The one error sink of the language services: a failure in safe mode is logged and the
''' service yields no result.
''' </summary>
Friend NotInheritable Class ErrorDisplay

    Public Shared Sub Display(ByVal ex As Exception)
        Trace.TraceError(ex.ToString())
    End Sub

End Class
