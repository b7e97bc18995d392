' Rebuilds text by splitting the input on the character "5" and deleting every "2" in each piece.
' Add carries a padding width from slot to slot and writes whitespace-only slots as that many
' spaces. Remove simply trims every piece and joins the pieces together.
Imports System.Text

Namespace Conversion
Public NotInheritable Class SpaceFiller

    Public Shared Function Add(calCode As String) As String
        Dim buf As New StringBuilder : Dim dataFin As Boolean
        Dim dataSlots As String() = Split(calCode, "5")
        Dim spaceCount As Integer = -1
        For i As Integer = 0 To dataSlots.Count - 1
            Dim dataSlot As String = Replace(dataSlots(i), "2", "")
            ' A spaceCount of -1 means no width is in force. Only an empty slot passes the Left
            ' check, and it sets the width to its length minus three.
            If spaceCount = -1 Then
                If Left(dataSlot, 5) = "" Then
                    spaceCount = Len(dataSlot) - 3
                End If
            Else
                If Trim(dataSlot) = "" And spaceCount > 0 Then
                    dataSlot = Space(spaceCount)
                End If
                ' A slot matching either marker ends the current width, so the next empty slot
                ' sets a new one.
                If dataSlot = Space(spaceCount - 2) & "zq{" & ChrW(4) Then
                    spaceCount = -1
                ElseIf dataSlot = Space(spaceCount - 2) & "zq{" & ChrW(17) Then
                    spaceCount = -1
                End If
            End If
            If dataFin = False Then
                buf.Append(dataSlot)
            End If
            ' Once a slot equal to "B" appears among the last four slots, nothing after it is
            ' appended. With 10 slots, that means i is 6 to 9.
            If dataSlot = "B" And i > dataSlots.Count - 5 Then dataFin = True
        Next
        Return buf.ToString
    End Function

    Public Shared Function Remove(calCode As String) As String
        Dim buf As New StringBuilder
        For Each chunk As String In Split(calCode, "5")
            chunk = Replace(chunk, "2", "")
            ' Pieces are trimmed after the "2"s are removed, so "a2 5 b" becomes "a " and " b",
            ' and the result is "ab".
            buf.Append(Trim(chunk))
        Next
        Return buf.ToString
    End Function

End Class
End Namespace
