' Keeps one shared observable collection of tasks and prints the tasks one per line.
Imports System.Text

Friend NotInheritable Class ScanResultList
    Public Shared ReadOnly Items As New System.Collections.ObjectModel.ObservableCollection(Of Task)


    Sub New()

    End Sub

    ''' <summary>
    ''' Every instance prints the same shared list; an empty list yields an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim outstr As New StringBuilder()

        For i = 0 To Items.Count - 1
            outstr.AppendLine(Items.ElementAt(i).ToString())
        Next
        Return outstr.ToString()
    End Function

End Class
