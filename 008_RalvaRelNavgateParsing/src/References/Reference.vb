' Identifies an object by type, number and name. ToString writes the type and number with no
' separator, then a dash and the name, so type 5, number 18 and name X give "518-X".
Namespace References
Public NotInheritable Class Reference

    Public Sub New()

    End Sub

    Friend Property ObjectType As Integer

    Public Property ObjectNo As Integer

    Public Property ObjectName As String

    Friend Property IsExternal As Boolean

    Public Overrides Function ToString() As String

        Return String.Format("{0}{1}-{2}", Me.ObjectType, Me.ObjectNo, Me.ObjectName)

    End Function

    ''' <summary>
    ''' Gives public read-only access to the Friend ObjectType.
    ''' </summary>
    Public ReadOnly Property ObjectTypeInteger As Integer
        Get
            Return Me.ObjectType
        End Get
    End Property
End Class
End Namespace
