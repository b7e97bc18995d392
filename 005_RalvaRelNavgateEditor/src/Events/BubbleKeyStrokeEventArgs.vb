' Carries a key stroke together with its Ctrl, Shift and Alt state.
Namespace Events

    Public Class BubbleKeyStrokeEventArgs
        Inherits EventArgs

        Public Property Key As String

        Public Property Control As Boolean

        Public Property Shift As Boolean

        Public Property Alt As Boolean

        ''' <summary>
        ''' Example: Key "S" with only Control held gives "S-1-0-0".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}-{1}-{2}-{3}", Me.Key, IIf(Me.Control, 1, 0), IIf(Me.Shift, 1, 0), IIf(Me.Alt, 1, 0))
        End Function

    End Class

End Namespace
