' Spans two Locations and tests absolute offsets against their offsets.
Namespace Navigate

    Public NotInheritable Class Range
        Public Property StartLocation As Location
        Public Property EndLocation As Location

        ''' <summary>
        ''' Leaves both ends Nothing, and they must be set before OffsetInRange is called.
        ''' </summary>
        Public Sub New()
        End Sub


        Public Sub New(startLocation As Location, endLocation As Location)
            Me.StartLocation = startLocation
            Me.EndLocation = endLocation
        End Sub

        ''' <summary>
        ''' Both ends are inclusive: with offsets 10 and 20, both 10 and 20 are in range but 21 is
        ''' not.
        ''' </summary>
        Public Function OffsetInRange(offset As Integer) As Boolean
            Return StartLocation.Offset <= offset And Not EndLocation.Offset < offset
        End Function


        Public Overrides Function ToString() As String
            Return "" & Convert.ToString(Me.StartLocation) & ":" & Convert.ToString(EndLocation)
        End Function

    End Class

End Namespace
