' Wraps source code as a byte buffer and walks it with a forward-tracking offset, so that line
' numbers and line starts stay current as reading advances. Setting OffSet forward scans every
' skipped byte for CR, LF or CRLF breaks, and CP marks the buffer length as the scan bound. Read
' and ReadTill pull delimited text from the current offset and leave it past the delimiter.
' Position and ToString report where the cursor stands.
Friend NotInheritable Partial Class SourceCursor
    
#Region "Constructor"

    Public Sub New(ByVal newCode As String)
        ' Text is encoded with the platform default encoding, so every offset counts bytes, not
        ' characters.
        Me.CALCode = System.Text.Encoding.Default.GetBytes(newCode)
        Me.CP = Me.CALCode.Length
    End Sub
    Public Sub New(ByVal newCALCode As Byte())
        Me.CALCode = newCALCode
        Me.CP = Me.CALCode.Length
    End Sub

#End Region


#Region "Data"


    Private CodeBuffer As Byte()
    Private CC As Integer
    Private PropertyValueModeOn As Boolean
    Private C1 As Integer
    Private CLine As Integer
    Private CLineStartPos As Integer

#End Region

#Region "Read"

    Public Property OffSet() As Integer
        Private Get
            Return Me.C1
        End Get
        Set(ByVal value As Integer)
            ' Moving back only resets the offset; the line count and line start keep their values
            ' from earlier forward scans.
            If value <= Me.C1 Then
                Me.C1 = value
            Else
                Do While value > Me.C1
                    ' A CRLF pair counts as one break: the CR advances the line and sets the start
                    ' past the LF, and the next branch then skips that LF because a CR precedes
                    ' it.
                    If Me.CALCode(Me.C1) = 13 Then
                        If Me.C1 + 1 < Me.CP AndAlso Me.CALCode(Me.C1 + 1) = 10 Then
                            Me.CLineStartPos = Me.C1 + 2
                        Else
                            Me.CLineStartPos = Me.C1 + 1
                        End If
                        Me.CLine += 1
                    ElseIf Me.CALCode(Me.C1) = 10 AndAlso Me.C1 > 0 AndAlso Me.CALCode(Me.C1 - 1) <> 13 Then
                        Me.CLineStartPos = Me.C1 + 1
                        Me.CLine += 1
                    End If
                    Me.C1 += 1
                Loop
            End If
        End Set
    End Property

    Private Function ActiveCharacter() As Byte
        Return Me.CALCode(Me.OffSet)
    End Function

    Private Function Read(ByRef stopCharacter As Integer) As String
        Dim start As Integer = Me.OffSet
        ' A doubled stop character is stepped over as a pair. For example, with stop 34 and input
        ' ab""c" the loop passes ab, jumps "", passes c and stops at the final quote.
        Do While Not Me.IsStopCharacter(stopCharacter) And Not Me.AtEnd()
            If Me.IsDoubledStopCharacter(stopCharacter) Then Me.OffSet += 2 Else Me.OffSet += 1
        Loop
        If Not Me.AtEnd() Then Me.OffSet += 1
        ' This is reached only when reading began at the end; the extra step keeps repeated calls
        ' moving.
        If start = Me.OffSet Then
            Me.OffSet += 1
            Return ""
        End If
        Dim readtoString As String = Me.BaMid(startPos:=start, length:=(Me.OffSet - start) - 1)
        ' Continuing the example, ab""c becomes ab"c.
        readtoString = Replace(readtoString, ChrW(stopCharacter) & ChrW(stopCharacter), ChrW(stopCharacter))

        Return (readtoString)
    End Function
    ''' <summary>
    ''' Unlike Read, the first byte is always taken, even when it is a stop character, and the
    ''' returned text keeps the closing stop character.
    ''' </summary>
    Private Function ReadTill(ByRef stopCharacter As Integer) As String
        Dim start As Integer = Me.OffSet
        Me.OffSet += 1
        Do While Not Me.IsStopCharacter(stopCharacter) And Not Me.AtEnd()
            If Me.IsDoubledStopCharacter(stopCharacter) Then Me.OffSet += 2 Else Me.OffSet += 1
        Loop
        If Not Me.AtEnd() Then Me.OffSet += 1
        Return Me.BaMid(startPos:=start, length:=(Me.OffSet - start))
    End Function

    Private Function BaMid(ByVal startPos As Integer, ByVal length As Integer) As String
        Return System.Text.Encoding.Default.GetString(Me.CALCode, startPos, length)
    End Function

    Private ReadOnly Property Line() As Integer
        Get
            Return Me.CLine
        End Get
    End Property
    Private ReadOnly Property Character() As Integer
        Get
            Return Me.OffSet - Me.LineStart
        End Get
    End Property
    Private ReadOnly Property Position() As Global.RalvaRel.Navgate.Parsing.Navigate.Position
        Get
            Return New Global.RalvaRel.Navgate.Parsing.Navigate.Position(Me.Line, Me.Character)
        End Get
    End Property
    Public Overrides Function ToString() As String
        ' The column is shown 1-based, while Character itself is 0-based.
        Return String.Format("Line {0},Character {1},[{2}]", Me.Line, (Me.Character + 1), ChrW(Me.ActiveCharacter))
    End Function

#End Region

End Class
