Namespace Navigate

    Public NotInheritable Class Range
        Public Property StartLocation As Location
        Public Property EndLocation As Location

        Public Sub New()
        End Sub


        Public Sub New(fromLocation2 As Location, tillLocation2 As Location)
            Me.StartLocation = fromLocation2
            Me.EndLocation = tillLocation2
        End Sub

        Public Function OffsetInRange(offset As Integer) As Boolean
            Return StartLocation.Offset <= offset And Not EndLocation.Offset < offset
        End Function


        Public Overrides Function ToString() As String
            Return "" & Convert.ToString(Me.StartLocation) & ":" & Convert.ToString(EndLocation)
        End Function

    End Class

End Namespace
