Namespace References

    Partial Public NotInheritable Class ReferenceManager

        ''' <summary>
        ''' Takes a number written as a quoted string: strips the surrounding quotes and, when the
        ''' rest is numeric, sets objectNo to it (0 when it is no whole number of Integer's range).
        ''' Other input leaves objectNo unchanged.
        ''' </summary>
        Private Shared Sub SetObjectNoFromQuotedNumber(objectName As String, ByRef objectNo As Integer)

            If objectName Is Nothing OrElse objectName.Length < 2 Then Return
            If Not (objectName.StartsWith("""") AndAlso objectName.EndsWith("""")) Then Return

            Dim unquoted As String = objectName.Substring(1, objectName.Length - 2)
            If IsNumeric(unquoted) Then Integer.TryParse(unquoted, objectNo)

        End Sub

    End Class

End Namespace
