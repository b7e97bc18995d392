Namespace References

    Partial Public NotInheritable Class ReferenceManager

        ''' <summary>
        ''' Takes a number written as a quoted string: strips the surrounding quotes and, when the
        ''' rest is numeric, sets objectNo to it. Other input leaves objectNo unchanged.
        ''' </summary>
        Private Shared Sub SetObjectNoAndQuoteString(objectName As String, ByRef objectNo As Integer)

            If objectName Is Nothing OrElse objectName.Length < 2 Then Return
            If Not (objectName.StartsWith("""") AndAlso objectName.EndsWith("""")) Then Return

            Dim unquoted As String = objectName.Substring(1, objectName.Length - 2)
            If IsNumeric(unquoted) Then objectNo = CInt(unquoted)

        End Sub

    End Class

End Namespace
