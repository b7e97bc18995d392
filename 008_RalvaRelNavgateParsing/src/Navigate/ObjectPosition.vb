Namespace Navigate

    Public NotInheritable Class ObjectPosition
        Public Property ObjectType As Integer
        Public Property ObjectNo As Integer
        Public Property Position As Position

        Public Sub New(objectType2 As Integer,
                       objectNo2 As Integer,
                       location1 As Location)
            Me.ObjectType = objectType2
            Me.ObjectNo = objectNo2
            If location1 IsNot Nothing Then
                Me.Position = location1.Position
            End If
        End Sub

        Public Sub New(objectType2 As Integer,
                       objectNo2 As Integer,
                       position2 As Position)
            Me.ObjectType = objectType2
            Me.ObjectNo = objectNo2
            Me.Position = position2
        End Sub

    End Class

End Namespace
