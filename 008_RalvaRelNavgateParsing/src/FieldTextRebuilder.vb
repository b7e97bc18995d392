' Appends each field's escaped name to a StringBuilder in order, adding a separator between
' consecutive names but not before the first.
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Parsing

Friend NotInheritable Class FieldTextRebuilder

    ''' <summary>
    ''' startPos is ByRef and grows by each value AppendSb returns, so the caller's position moves
    ''' by the sum of those values; when fields is Nothing, nothing is appended and startPos is
    ''' unchanged.
    ''' </summary>
    Public Shared Sub RebuildText(ByVal calCode As System.Text.StringBuilder, ByVal fields As IEnumerable(Of Field), ByRef startPos As Integer)
        Dim first = True

        If fields IsNot Nothing Then
            For Each obj In fields
                If first = False Then
                    startPos += ParseFunctions.AppendSb(calCode, "")
                End If
                startPos += ParseFunctions.AppendSb(calCode, ParseFunctions.Escape(obj.Name, ""))
                first = False
            Next
        End If
    End Sub

End Class
