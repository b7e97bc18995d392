Namespace Global.___codefort
Partial Friend NotInheritable Class SourceCursor

#Region "Data"

    ''' <summary>
    ''' The bytes of the source.
    ''' </summary>
    Friend Property CALCode As Byte()
        Get
            Return Me.CodeBuffer
        End Get
        Set(ByVal value As Byte())
            Me.CodeBuffer = value
        End Set
    End Property

    ''' <summary>
    ''' The length of the source.
    ''' </summary>
    Friend Property CP As Integer
        Get
            Return Me.CC
        End Get
        Set(ByVal value As Integer)
            Me.CC = value
        End Set
    End Property

    ''' <summary>
    ''' The offset at which the current line starts.
    ''' </summary>
    Private ReadOnly Property fn As Integer
        Get
            Return Me.CLineStartPos
        End Get
    End Property

    ''' <summary>
    ''' Property-value mode: only CloseProperty ends the value.
    ''' </summary>
    Friend Property EJ As Boolean
        Get
            Return Me.PrepCache
        End Get
        Set(ByVal value As Boolean)
            Me.PrepCache = value
        End Set
    End Property

#End Region

#Region "Read"

    ''' <summary>
    ''' True at the end of the source.
    ''' </summary>
    Private Function aes() As Boolean
        Return Me.C1 >= Me.CP
    End Function

    ''' <summary>
    ''' True when the current character is the stop character and is not doubled.
    ''' </summary>
    Private Function aer(ByVal stopCharacter As Integer) As Boolean
        If Me.aes() Then Return False
        Return Me.CALCode(Me.C1) = stopCharacter AndAlso Not Me.aek(stopCharacter)
    End Function

    ''' <summary>
    ''' True when the current character and the next one are both the stop character.
    ''' </summary>
    Private Function aek(ByVal stopCharacter As Integer) As Boolean
        If Me.C1 + 1 >= Me.CP Then Return False
        Return Me.CALCode(Me.C1) = stopCharacter AndAlso Me.CALCode(Me.C1 + 1) = stopCharacter
    End Function

    ''' <summary>
    ''' Reads the next token. False at the end of the source.
    ''' </summary>
    Friend Function aej(ByRef token As Global.RalvaRel.Navgate.Parsing.Compiler.Tokens.IToken) As Boolean
        Throw New NotImplementedException("[P2]")
    End Function

    ''' <summary>
    ''' Moves the cursor back (or on) to the start of the token.
    ''' </summary>
    Friend Sub aeu(ByVal token As Global.RalvaRel.Navgate.Parsing.Compiler.Tokens.IToken)
        Me.C1 = token.StartOffset
        Me.CLine = token.StartLine
        Me.CLineStartPos = token.StartOffset - token.StartCharacter
    End Sub

#End Region

End Class
End Namespace
