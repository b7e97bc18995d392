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
            ' AtEnd and Peek compare C1 against this length, not against the buffer size.
            Return Me.CC
        End Get
        Set(ByVal value As Integer)
            Me.CC = value
        End Set
    End Property

    ''' <summary>
    ''' The offset at which the current line starts.
    ''' </summary>
    Private ReadOnly Property LineStart As Integer
        Get
            Return Me.CLineStartPos
        End Get
    End Property

    ''' <summary>
    ''' Property-value mode: only CloseProperty ends the value.
    ''' </summary>
    Friend Property PropertyValueMode As Boolean
        Get
            ' When on, ReadSymbol returns CloseProperty for "]" instead of CloseSquareBrace.
            Return Me.PropertyValueModeOn
        End Get
        Set(ByVal value As Boolean)
            Me.PropertyValueModeOn = value
        End Set
    End Property

#End Region

#Region "Read"

    ''' <summary>
    ''' True at the end of the source.
    ''' </summary>
    Private Function AtEnd() As Boolean
        ' C1 is the cursor offset; once it reaches CP, no character is left to read.
        Return Me.C1 >= Me.CP
    End Function

    ''' <summary>
    ''' True when the current character is the stop character and is not doubled.
    ''' </summary>
    Private Function IsStopCharacter(ByVal stopCharacter As Integer) As Boolean
        If Me.AtEnd() Then Return False
        ' A doubled stop character stands for one literal character, so it does not end the text.
        Return Me.CALCode(Me.C1) = stopCharacter AndAlso Not Me.IsDoubledStopCharacter(stopCharacter)
    End Function

    ''' <summary>
    ''' True when the current character and the next one are both the stop character.
    ''' </summary>
    Private Function IsDoubledStopCharacter(ByVal stopCharacter As Integer) As Boolean
        ' Checked first so the second character is never read past the source length.
        If Me.C1 + 1 >= Me.CP Then Return False
        Return Me.CALCode(Me.C1) = stopCharacter AndAlso Me.CALCode(Me.C1 + 1) = stopCharacter
    End Function

    ''' <summary>
    ''' Reads the next token. False at the end of the source.
    ''' </summary>
    Friend Function ReadToken(ByRef token As Global.RalvaRel.Navgate.Parsing.Compiler.Tokens.IToken) As Boolean
        ' Each branch below advances the cursor by at least one character, so repeated calls
        ' always reach the end.
        If Me.AtEnd() Then Return False
        Dim startOffset As Integer = Me.C1
        Dim start As New Global.RalvaRel.Navgate.Parsing.Navigate.Location(Me.Position, startOffset)
        Dim c As Integer = Me.CALCode(Me.C1)
        Dim id As TokenId
        Dim text As String = Nothing
        Select Case c
            Case 13, 10
                id = TokenId.NewLine
                ' CR LF counts as one NewLine token; a lone CR or LF is one too.
                If c = 13 AndAlso Me.Peek(1) = 10 Then Me.OffSet += 2 Else Me.OffSet += 1
            Case 32, 9
                id = TokenId.Whitespace
                ' A run of spaces and tabs becomes a single Whitespace token.
                Do While Not Me.AtEnd() AndAlso (Me.Peek(0) = 32 OrElse Me.Peek(0) = 9)
                    Me.OffSet += 1
                Loop
            Case 123
                id = TokenId.MultiLineCommentText
                ' The brace comment runs up to the closing brace that ReadTill looks for.
                Me.ReadTill(125)
            Case 34
                ' A quoted name: the text is the name without its quotes.
                id = TokenId.Identifier
                Me.OffSet += 1
                Do While Not Me.AtEnd() AndAlso Me.Peek(0) <> 34 AndAlso Me.Peek(0) <> 13 AndAlso Me.Peek(0) <> 10
                    Me.OffSet += 1
                Loop
                ' The token spans both quotes, but its text leaves them out: "Sales Header" gives
                ' Sales Header. An unclosed name ends at the line break.
                text = Me.BaMid(startOffset + 1, Me.C1 - startOffset - 1)
                If Not Me.AtEnd() AndAlso Me.Peek(0) = 34 Then Me.OffSet += 1
            Case AscW(StaticInitializer.awo(ChrW(24)))
                id = TokenId.Text
                Me.OffSet += 1
                ' Text runs until a single stop character, the end of the source or a line break;
                ' each doubled stop character is stepped over as a pair.
                Do While Not Me.IsStopCharacter(c) AndAlso Not Me.AtEnd() AndAlso Me.Peek(0) <> 13 AndAlso Me.Peek(0) <> 10
                    If Me.IsDoubledStopCharacter(c) Then Me.OffSet += 2 Else Me.OffSet += 1
                Loop
                ' The closing stop character belongs to the token; at a line break it is left for
                ' the NewLine token.
                If Me.IsStopCharacter(c) Then Me.OffSet += 1
            Case 48 To 57
                ' ReadNumber leaves the cursor after the literal and its D, T or DT suffix.
                id = Me.ReadNumber()
            ' A name starts with a letter, an underscore or any byte above 127; digits may follow,
            ' so Cust2 is one token, then checked against the keywords.
            Case 65 To 90, 97 To 122, 95, Is > 127
                Do While Not Me.AtEnd() AndAlso IsNameCharacter(Me.Peek(0))
                    Me.OffSet += 1
                Loop
                text = Me.BaMid(startOffset, Me.C1 - startOffset)
                id = KeywordId(text)
            Case Else
                id = Me.ReadSymbol(c)
        End Select
        ' Unless a branch set it, the text is the raw slice from the token start to the cursor.
        If text Is Nothing Then text = Me.BaMid(startOffset, Me.C1 - startOffset)
        ' NewToken picks the token class from the id; the id, text and locations are then set on
        ' it.
        token = NewToken(id)
        token.Id = id
        token.Text = text
        token.StartLocation = start
        ' The end location is the offset just past the token, so the next token starts there.
        token.EndLocation = New Global.RalvaRel.Navgate.Parsing.Navigate.Location(Me.Position, Me.C1)
        Return True
    End Function

    ''' <summary>
    ''' Moves the cursor back (or on) to the start of the token.
    ''' </summary>
    Friend Sub MoveToToken(ByVal token As Global.RalvaRel.Navgate.Parsing.Compiler.Tokens.IToken)
        ' The line start is rebuilt from the token's offset and column: offset 120 at character 8
        ' gives a line starting at 112.
        Me.C1 = token.StartOffset
        Me.CLine = token.StartLine
        Me.CLineStartPos = token.StartOffset - token.StartCharacter
    End Sub

#End Region

#Region "Tokens"

    ''' <summary>
    ''' The keywords of Compiler.Keywords under any casing: C/AL keywords are case-insensitive.
    ''' </summary>
    Private Shared ReadOnly KeywordsByText As New Dictionary(Of String, TokenId)(StringComparer.OrdinalIgnoreCase)

    Private Shared Function KeywordId(ByVal text As String) As TokenId
        Dim id As TokenId = TokenId.Identifier
        SyncLock KeywordsByText
            ' The table is filled on first use and refilled whenever its count differs from
            ' Compiler.Keywords; the lock serializes this shared work across threads.
            If KeywordsByText.Count <> Global.RalvaRel.Navgate.Parsing.Compiler.Keywords.KeywordTokens.Count Then
                KeywordsByText.Clear()
                For Each keyword In Global.RalvaRel.Navgate.Parsing.Compiler.Keywords.KeywordTokens
                    KeywordsByText(keyword.Key) = keyword.Value
                Next
            End If
            ' A word that is not a keyword is an Identifier.
            If Not KeywordsByText.TryGetValue(text, id) Then id = TokenId.Identifier
        End SyncLock
        Return id
    End Function

    Private Shared Function IsNameCharacter(ByVal c As Integer) As Boolean
        ' Digits are allowed only after the first character of a name; ReadToken checks the first
        ' character on its own.
        Return (c >= 48 AndAlso c <= 57) OrElse (c >= 65 AndAlso c <= 90) OrElse (c >= 97 AndAlso c <= 122) OrElse c = 95 OrElse c > 127
    End Function

    ''' <summary>
    ''' The character n places after the cursor, 0 past the end.
    ''' </summary>
    Private Function Peek(ByVal n As Integer) As Integer
        ' Returning 0 past the end makes every digit, symbol and name test fail there, so the
        ' loops stop.
        If Me.C1 + n >= Me.CP Then Return 0
        Return Me.CALCode(Me.C1 + n)
    End Function

    ''' <summary>
    ''' An integer, a decimal, or a date (D), time (T) or datetime (DT) literal.
    ''' </summary>
    Private Function ReadNumber() As TokenId
        Dim id As TokenId = TokenId.Integer
        Do While Me.Peek(0) >= 48 AndAlso Me.Peek(0) <= 57
            Me.OffSet += 1
        Loop
        ' A dot counts as a decimal point only when a digit follows; 1..5 reads as Integer,
        ' DoubleDot, Integer.
        If Me.Peek(0) = 46 AndAlso Me.Peek(1) >= 48 AndAlso Me.Peek(1) <= 57 Then
            id = TokenId.Decimal
            Me.OffSet += 1
            Do While Me.Peek(0) >= 48 AndAlso Me.Peek(0) <= 57
                Me.OffSet += 1
            Loop
        End If
        ' The suffix is read case-insensitively: 5D gives Date, 5DT DateTime, 5T Time. A letter
        ' after a decimal still turns the token into Date or Time.
        Select Case ChrW(Me.Peek(0))
            Case "D"c, "d"c
                Me.OffSet += 1
                id = TokenId.Date
                If ChrW(Me.Peek(0)) = "T"c OrElse ChrW(Me.Peek(0)) = "t"c Then
                    Me.OffSet += 1
                    id = TokenId.DateTime
                End If
            Case "T"c, "t"c
                Me.OffSet += 1
                id = TokenId.Time
        End Select
        Return id
    End Function

    ''' <summary>
    ''' An operator or punctuation of one or two characters, or a // or /* */ comment.
    ''' </summary>
    Private Function ReadSymbol(ByVal c As Integer) As TokenId
        ' Two-character symbols are tried first, pairing the current character with the next; past
        ' the end the next is 0 and no pair matches.
        Select Case ChrW(c) & ChrW(Me.Peek(1))
            Case ":=" : Me.OffSet += 2 : Return TokenId.Assignment
            Case "+=" : Me.OffSet += 2 : Return TokenId.AdditionMe
            Case "-=" : Me.OffSet += 2 : Return TokenId.SubtractionMe
            Case "*=" : Me.OffSet += 2 : Return TokenId.MultiplicationMe
            Case "/=" : Me.OffSet += 2 : Return TokenId.DivisionMe
            Case "<>", "<=", ">=" : Me.OffSet += 2 : Return TokenId.Compare
            Case "::" : Me.OffSet += 2 : Return TokenId.DoubleColon
            Case ".." : Me.OffSet += 2 : Return TokenId.DoubleDot
            Case "//"
                ' The line break is not taken, so a NewLine token follows the comment.
                Do While Not Me.AtEnd() AndAlso Me.Peek(0) <> 13 AndAlso Me.Peek(0) <> 10
                    Me.OffSet += 1
                Loop
                Return TokenId.SingleLineCommentText
            Case "/*"
                Me.OffSet += 2
                Do While Not Me.AtEnd() AndAlso Not (Me.Peek(0) = 42 AndAlso Me.Peek(1) = 47)
                    Me.OffSet += 1
                Loop
                If Not Me.AtEnd() Then Me.OffSet += 2
                Return TokenId.MultiLineCommentText
        End Select
        ' Only one-character symbols get here; an unknown character is still consumed and yields
        ' AssertError, so reading goes on.
        Me.OffSet += 1
        Select Case ChrW(c)
            Case "+"c : Return TokenId.Addition
            Case "-"c : Return TokenId.Subtraction
            Case "*"c : Return TokenId.Multiplication
            Case "/"c : Return TokenId.Division
            Case "="c, "<"c, ">"c : Return TokenId.Compare
            Case "."c : Return TokenId.Dot
            Case ":"c : Return TokenId.Colon
            Case ","c : Return TokenId.Comma
            Case ";"c : Return TokenId.SemiColon
            Case "("c : Return TokenId.OpenParenthesis
            Case ")"c : Return TokenId.CloseParenthesis
            Case "["c : Return TokenId.OpenSquareBrace
            Case "]"c : Return If(Me.PropertyValueMode, TokenId.CloseProperty, TokenId.CloseSquareBrace)
        End Select
        ' AssertError is the fallback for a character that none of the cases above match.
        Return TokenId.AssertError
    End Function

    ''' <summary>
    ''' A new token of the class that the id belongs to.
    ''' </summary>
    Private Shared Function NewToken(ByVal id As TokenId) As Global.RalvaRel.Navgate.Parsing.Compiler.Tokens.IToken
        Select Case id
            Case TokenId.NewLine, TokenId.Whitespace, TokenId.SingleLineCommentText, TokenId.MultiLineCommentText
                Return New EmptyToken
            Case TokenId.Identifier
                Return New IdentifierToken
            Case TokenId.Date, TokenId.DateTime, TokenId.Decimal, TokenId.False, TokenId.Integer, TokenId.Text, TokenId.Time, TokenId.True
                Return New ValueToken
            Case TokenId.Begin, TokenId.Case, TokenId.For, TokenId.ForEach, TokenId.If, TokenId.Repeat, TokenId.With, TokenId.While
                Return New OpenKeywordToken
            Case TokenId.Assignment, TokenId.AdditionMe, TokenId.SubtractionMe, TokenId.MultiplicationMe, TokenId.DivisionMe
                Return New AssignmentToken
            Case TokenId.Addition, TokenId.And, TokenId.Compare, TokenId.Div, TokenId.Division, TokenId.Mod, TokenId.Multiplication, TokenId.Not, TokenId.Or, TokenId.Subtraction, TokenId.Xor, TokenId.In
                Return New OperatorToken
            Case TokenId.OpenParenthesis, TokenId.OpenSquareBrace
                Return New OpenToken
            Case TokenId.CloseParenthesis, TokenId.CloseSquareBrace, TokenId.CloseProperty, TokenId.End, TokenId.Until
                Return New CloseToken
            Case TokenId.Dot, TokenId.DoubleColon
                Return New GlueToken
            Case TokenId.Break
                Return New BreakToken
            Case TokenId.Exit
                Return New ExitToken
            Case TokenId.AssertError
                Return New AssertErrorToken
        End Select
        ' Any id not listed above, such as another keyword, gets a plain KeywordToken.
        Return New KeywordToken
    End Function

#End Region

End Class
