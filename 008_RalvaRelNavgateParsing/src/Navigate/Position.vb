' Holds a line and character pair and defines arithmetic and ordering on it. Adding or subtracting
' an integer shifts only the character, while Position + Position adds lines and characters
' separately. All comparisons order by line first and look at the character only when the lines
' are equal.
Namespace Navigate

    Public NotInheritable Class Position

        Public Sub New(line As Integer, character As Integer)
            Me.Line = line
            Me.Character = character
        End Sub

        ''' <summary>
        ''' Copies the two fields, so the new Position does not change when the one passed in is
        ''' modified.
        ''' </summary>
        Public Sub New(position As Position)
            Me.Line = position.Line
            Me.Character = position.Character
        End Sub

        Public Overrides Function ToString() As String
            Return "" & Me.Line & ":" & Me.Character
        End Function

        Public Shared Operator +(position1 As Position, int As Integer) As Position
            Return New Position(position1.Line, position1.Character + int)
        End Operator

        Public Shared Operator -(position1 As Position, int As Integer) As Position
            Return New Position(position1.Line, position1.Character - int)
        End Operator

        Public Shared Operator +(position1 As Position, position2 As Position) As Position
            Return New Position(position1.Line + position2.Line, position1.Character + position2.Character)
        End Operator

        ''' <summary>
        ''' For example, 3:9 &lt; 4:1 is true from the line test alone, and 4:2 &lt; 3:9 is false at
        ''' the second test. Only equal lines reach the character test, as in 4:1 &lt; 4:5.
        ''' </summary>
        Public Shared Operator <(position1 As Position, position2 As Position) As Boolean
            If position1.Line < position2.Line Then
                Return True
            End If
            If Not position1.Line <= position2.Line Then
                Return False
            End If
            Return position1.Character < position2.Character
        End Operator

        Public Shared Operator <=(position1 As Position, position2 As Position) As Boolean
            If position1.Line < position2.Line Then
                Return True
            End If
            If Not position1.Line <= position2.Line Then
                Return False
            End If
            Return position1.Character <= position2.Character
        End Operator

        Public Shared Operator >(position1 As Position, position2 As Position) As Boolean
            If position1.Line > position2.Line Then
                Return True
            End If
            If Not position1.Line >= position2.Line Then
                Return False
            End If
            Return position1.Character > position2.Character
        End Operator

        Public Shared Operator >=(position1 As Position, position2 As Position) As Boolean
            If position1.Line > position2.Line Then
                Return True
            End If
            If Not position1.Line >= position2.Line Then
                Return False
            End If
            Return position1.Character >= position2.Character
        End Operator

        ''' <summary>
        ''' Compares values, not references; And evaluates both sides.
        ''' </summary>
        Public Shared Operator =(position1 As Position, position2 As Position) As Boolean
            Return position1.Line = position2.Line _
                   And position1.Character = position2.Character
        End Operator

        ''' <summary>
        ''' True when either field differs, the exact negation of =.
        ''' </summary>
        Public Shared Operator <>(position1 As Position, position2 As Position) As Boolean
            Return Not position1.Line = position2.Line _
                   Or Not position1.Character = position2.Character
        End Operator

        Public Property Line As Integer

        Public Property Character As Integer

    End Class

End Namespace
