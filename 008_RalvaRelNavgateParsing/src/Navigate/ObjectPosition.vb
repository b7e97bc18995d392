' Tags a Position with two integers, ObjectType and ObjectNo, which tie a place in the source to a
' numbered object of a given kind.
Namespace Navigate

    Public NotInheritable Class ObjectPosition
        Public Property ObjectType As Integer
        Public Property ObjectNo As Integer
        Public Property Position As Position

        Public Sub New(objectType As Integer,
                       objectNo As Integer,
                       location As Location)
            Me.ObjectType = objectType
            Me.ObjectNo = objectNo
            ' A Nothing location leaves Position as Nothing instead of throwing.
            If location IsNot Nothing Then
                Me.Position = location.Position
            End If
        End Sub

        Public Sub New(objectType As Integer,
                       objectNo As Integer,
                       position As Position)
            Me.ObjectType = objectType
            Me.ObjectNo = objectNo
            Me.Position = position
        End Sub

    End Class

End Namespace
