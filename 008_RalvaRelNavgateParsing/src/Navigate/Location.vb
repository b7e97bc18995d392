' Pairs a line/character Position with an absolute Offset and shifts both together; adding or
' subtracting an integer moves the character and the offset by the same amount, so 2:3:10 + 4
' gives 2:7:14.
Namespace Navigate

    Public NotInheritable Class Location
        Public Property Position As Position
        Public Property Offset As Integer

        ''' <summary>
        ''' Defaults to position 0:0 with offset 0.
        ''' </summary>
        Public Sub New()
            Me.Position = New Position(0, 0)
            Me.Offset = 0
        End Sub

        Public Sub New(position As Position,
                       offset As Integer)
            Me.Position = position
            Me.Offset = offset
        End Sub

        Public Shared Operator +(location1 As Location, int As Integer) As Location
            Return New Location(New Position(location1.Position + int), location1.Offset + int)
        End Operator

        Public Shared Operator -(location1 As Location, int As Integer) As Location
            Return New Location(New Position(location1.Position - int), location1.Offset - int)
        End Operator

        ''' <summary>
        ''' Lines and characters add separately, and the offset is both offsets plus (location2
        ''' character - 1) times location1 line, so 2:3:10 + 1:4:5 gives 3:7 with offset 10 + 5 + 3
        ''' * 2 = 21.
        ''' </summary>
        Public Shared Operator +(location1 As Location, location2 As Location) As Location
            Return New Location(New Position(location1.Position + location2.Position), location2.Offset + location1.Offset + (location2.Position.Character - 1) * location1.Position.Line)
        End Operator

        Public Overrides Function ToString() As String
            Return "" & Me.Position.Line & ":" & Me.Position.Character & ":" & Offset
        End Function

    End Class

End Namespace
