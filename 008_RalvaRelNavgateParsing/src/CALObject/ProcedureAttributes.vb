Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace CALObject
''' <summary>   The bracketed attribute lines written before a procedure header.   </summary>
Friend NotInheritable Class ProcedureAttributes

    Private Sub New()
    End Sub

    ''' <summary>   Writes the attribute lines of the procedure's properties.   </summary>
    Friend Shared Sub WriteProcedureAttributes(procedure As Procedure, codeBuilder As CodeBuilder)
        ' One line a property, opened as the reader expects ("d"), then the header at the column of
        ' the procedures.
        For Each item As Properties.IProperty In procedure.Properties
            codeBuilder.Code.Append("d" & DirectCast(item, Properties.PropertyBase).PropertyName)
            If Not String.IsNullOrEmpty(item.Text) Then
                codeBuilder.Code.Append("(" & item.PromotedCALCode() & ")")
            End If
            codeBuilder.Code.AppendLine("]")
            codeBuilder.Code.Append(Space(4))
        Next
    End Sub

    ''' <summary>
    ''' Reads the attribute lines into the procedure's properties and leaves text and start at the
    ''' first word of the header after them.
    ''' </summary>
    Friend Shared Sub ParseProcedureParameters(reader As ObjReader, procedure As Procedure, ByRef text As String, ByRef start As Location)
        Throw New NotImplementedException("[P2]")
    End Sub

End Class
End Namespace
