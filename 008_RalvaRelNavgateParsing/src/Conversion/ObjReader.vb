' Reads a byte buffer of text through a single forward cursor and slices it into names, values,
' quoted strings and bracketed blocks for a parser. The OffSet setter is the only place that moves
' the cursor, and while moving forward it counts line breaks, so Line, Character and Location
' always describe the cursor. Read and Skip helpers all go through OffSet and test bytes with
' IsCharacter and IsSingleCharacter, where a doubled quote or stop byte counts as an escaped
' literal. The buffer must be assigned to CALCode before any read, and decoding goes through
' BaMid.
Imports RalvaRel.Navgate.Parsing.Navigate
Imports System.Text

Namespace Conversion
    Public NotInheritable Class ObjReader
        ''' <summary>
        ''' Raw source bytes, indexed directly by the cursor, so each position is one byte rather
        ''' than one character.
        ''' </summary>
        Private _calCode() As Byte
        Private _currentPos As Integer
        ''' <summary>
        ''' Backs CodePos only; it is stored separately and nothing in this class moves it with
        ''' OffSet.
        ''' </summary>
        Private _curChar As Integer
        Private _textLocation As Location = New Location(New Position(0, 0), 0)
        Friend Property CALCode() As Byte()
            Get
                Return _calCode
            End Get
            Set(value As Byte())
                _calCode = value
            End Set
        End Property

        Friend Property CodePos() As Integer
            Get
                Return _curChar
            End Get
            Set(value As Integer)
                _curChar = value
            End Set
        End Property

        Friend Property CurrentLocation As Location
            Get
                Return _textLocation
            End Get
            Set(value As Location)
                _textLocation = value
            End Set
        End Property

        Private ReadOnly Property Line() As Integer
            Get
                Return _iCurrentLine
            End Get
        End Property

        ''' <summary>
        ''' Number of line breaks passed so far, counting from zero; CRLF counts once.
        ''' </summary>
        Private _iCurrentLine As Integer
        ''' <summary>
        ''' Index of the first byte of the current line, used to turn the absolute offset into a
        ''' column.
        ''' </summary>
        Private _lineOffSet As Integer

        Friend Property OffSet() As Integer
            Get
                Return _currentPos
            End Get
            Set(value As Integer)
                ' Moving backward, or staying put, only sets the index; the line count and line
                ' start keep the values of the furthest point reached.
                If value <= _currentPos Then
                    _currentPos = value
                    Exit Property
                End If

                'bereken aantal regel nummer
                Do While value > _currentPos
                    If CALCode(_currentPos) = 13 Then
                        If CALCode(_currentPos + 1) = 10 Then
                            _lineOffSet = _currentPos + 2
                        Else
                            _lineOffSet = _currentPos + 1
                        End If
                        _iCurrentLine += 1
                    ElseIf CALCode(_currentPos) = 10 AndAlso _currentPos > 0 AndAlso CALCode(_currentPos - 1) <> 13 Then
                        _lineOffSet = _currentPos + 1
                        _iCurrentLine += 1
                    End If
                    _currentPos += 1
                Loop
            End Set
        End Property

        Private ReadOnly Property LineOffSet() As Integer
            Get
                Return _lineOffSet
            End Get
        End Property

        Friend Property Character As Integer
            Get
                ' Column is the distance from the current line's first byte, so it is zero-based.
                Return OffSet - LineOffSet
            End Get
            Set(value As Integer)
                ' Sets the column on the current line; going right goes through the OffSet scan,
                ' so line tracking stays correct.
                OffSet = LineOffSet + value
            End Set
        End Property

        Private ReadOnly Property Position() As Position
            Get
                Return New Position(Line, Character)
            End Get
        End Property

        Friend ReadOnly Property Location() As Location
            Get
                ' Reading this property also replaces CurrentLocation with a snapshot of the
                ' cursor.
                CurrentLocation = New Location(Position, OffSet)
                Return CurrentLocation
            End Get
        End Property

        ''' <summary>
        ''' Reads a reference value in one of three forms: a bracketed block, a single line ending
        ''' in ';' or '}', or several lines joined until a line ends in ';' or '}'. A ';' is left
        ''' under the cursor; for '}' the cursor stops on the byte before it.
        ''' </summary>
        Friend Function ReadReference() As String
            Dim start As Integer = OffSet
            Dim column As Integer = Character
            Dim value As String
            Dim sb As StringBuilder

            ' Continuation lines inside the brackets are expected to be indented to the column
            ' just after '[', which ReadBlock drops from each line.
            If ActiveCharacter() = AscW("["c) Then
                OffSet += 1
                value = ReadBlock(column + 1, AscW("]"c))
                OffSet += 1
                Return value
            End If

            ' The cursor now sits on the last byte before the line break, so the checks below test
            ' the line's final character.
            SkipToLineEnd()
            If ActiveCharacter() = AscW(";"c) Then
                Return BaMid(start, OffSet - start)
            End If
            If ActiveCharacter() = AscW("}"c) Then
                ' Steps back over the byte before '}' as well, so for "abc }" the result is "abc"
                ' and the cursor rests on the space.
                OffSet -= 1
                Return BaMid(start, OffSet - start)
            End If

            ' Keeps the final byte, as the line ended in neither ';' nor '}'.
            value = BaMid(start, OffSet - start + 1)
            If value = "STRING_1" Or value = "STRING_2" Or value = "STRING_3" Or value = "STRING_4" Then
                Return value
            End If

            sb = New StringBuilder
            ' The first line is appended again inside the loop, as value was never added to sb.
            ' Each later line is read from the original column, so its leading indentation is
            ' dropped and lines join without a separator.
            Do While ActiveCharacter() <> AscW(";"c) And ActiveCharacter() <> AscW("}"c)
                sb.Append(BaMid(start, OffSet - start + 1))
                SkipLineEnding()
                Character = column
                start = OffSet
                SkipToLineEnd()
            Loop

            ' The closing line is added without its terminator, trimmed the same way as the
            ' single-line cases above.
            If ActiveCharacter() = AscW(";"c) Then
                sb.Append(BaMid(start, OffSet - start))
            Else
                sb.Append(BaMid(start, OffSet - start - 1))
                OffSet -= 1
            End If
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Reads "name=value". A value opened by '"' or ChrW(29) is read until that quote or the
        ''' deliminator; otherwise it ends at ';' or the deliminator. In both cases a doubled quote
        ''' or stop byte stays as a literal.
        ''' </summary>
        Friend Sub ReadAttribute(ByRef name As String, ByRef value As String, deliminator As Integer)
            name = ReadTill(AscW("="c))
            OffSet += 1
            ' The quote of the text or the one Caption writes (ChrW(29)).
            If ActiveCharacter() = AscW(""""c) OrElse ActiveCharacter() = 29 Then
                Dim quote As Integer = ActiveCharacter()
                OffSet += 1
                value = ReadEscapedTerm(quote, deliminator)
                ' Moves past the closing byte that ReadEscapedTerm stopped on.
                OffSet += 1
                Exit Sub
            End If

            value = ReadEscapedTerm(AscW(";"c), deliminator)
            If deliminator = AscW("}"c) Then
                If ActiveCharacter() = AscW("}"c) Then
                    ' With '}' as terminator, trailing spaces are trimmed and the cursor is put on
                    ' the byte before '}', matching ReadReference.
                    value = value.TrimEnd()
                    OffSet -= 1
                End If
            End If
        End Sub

        Friend Function PreviousByte() As Byte
            Return Me.CALCode(Me.OffSet - 1)
        End Function

        ''' <summary>
        ''' If the cursor is on the escape byte, reads a quoted term and ends after its closing
        ''' quote; otherwise reads up to the first stop byte and leaves the cursor on it. A stop
        ''' value of -1 matches CR or LF.
        ''' </summary>
        Friend Function GetEscaped(escapeCharacter As Integer, stopCharacter As Integer, stopCharacter2 As Integer, stopCharacter3 As Integer) As String
            If IsCharacter(escapeCharacter) Then
                OffSet += 1
                Return ReadEscaped(escapeCharacter)
            Else
                Return ReadTill(stopCharacter, stopCharacter2, stopCharacter3)
            End If
        End Function

        Friend Function GetEscaped(escapeCharacter As Integer, stopCharacter As Integer, stopCharacter2 As Integer, stopCharacter3 As Integer, stopCharacter4 As Integer) As String
            If IsCharacter(escapeCharacter) Then
                OffSet += 1
                Return ReadEscaped(escapeCharacter)
            Else
                Return ReadTill(stopCharacter, stopCharacter2, stopCharacter3, stopCharacter4)
            End If
        End Function

        Friend Function GetEscaped(escapeCharacter As Integer, stopCharacter As Integer, stopCharacter2 As Integer, stopCharacter3 As Integer, stopCharacter4 As Integer, stopCharacter5 As Integer) As String
            If IsCharacter(escapeCharacter) Then
                OffSet += 1
                Return ReadEscaped(escapeCharacter)
            Else
                Return ReadTill(stopCharacter, stopCharacter2, stopCharacter3, stopCharacter4, stopCharacter5)
            End If
        End Function

        ''' <summary>
        ''' Returns the rest of the line without the break and leaves the cursor at the start of the
        ''' next line.
        ''' </summary>
        Friend Function ReadLine() As String
            Dim start As Integer = OffSet
            Do Until AtLineEnd()
                OffSet += 1
            Loop
            Dim text As String = BaMid(start, OffSet - start)
            SkipLineBreak()
            Return text
        End Function

        ''' <summary>
        ''' Skips spaces and line-break bytes, then reads up to the next space or line break. The
        ''' result is True in every case, and the word goes out through name.
        ''' </summary>
        Friend Function ReadUntilSpace(ByRef name As String) As Boolean
            Do While CALCode(OffSet) = 32 Or AtLineEnd()
                OffSet += 1
            Loop
            Dim start As Integer = OffSet
            Do While CALCode(OffSet) <> 32 And Not AtLineEnd()
                OffSet += 1
            Loop
            name = BaMid(start, OffSet - start)

            Return True
        End Function

        Private Function IsCharacter(ByRef charCode As Integer) As Boolean
            ' -1 is the sentinel for "any line-break byte".
            If charCode = -1 Then
                Return CALCode(OffSet) = 13 Or CALCode(OffSet) = 10
            End If
            Return CALCode(OffSet) = charCode
        End Function

        ''' <summary>
        ''' The wider overloads match when the current byte equals any of the given codes.
        ''' </summary>
        Private Function IsCharacter(ByRef charCode As Integer, ByRef charCode2 As Integer) As Boolean
            Return IsCharacter(charCode) Or IsCharacter(charCode2)
        End Function

        Private Function IsCharacter(ByRef charCode As Integer, ByRef charCode2 As Integer, ByRef charCode3 As Integer) As Boolean
            Return IsCharacter(charCode) Or IsCharacter(charCode2) Or IsCharacter(charCode3)
        End Function

        Private Function IsCharacter(ByRef charCode As Integer, ByRef charCode2 As Integer, ByRef charCode3 As Integer, ByRef charCode4 As Integer) As Boolean
            Return IsCharacter(charCode) Or IsCharacter(charCode2) Or IsCharacter(charCode3) Or IsCharacter(charCode4)
        End Function

        Private Function IsCharacter(ByRef charCode As Integer, ByRef charCode2 As Integer, ByRef charCode3 As Integer, ByRef charCode4 As Integer, ByRef charCode5 As Integer) As Boolean
            Return IsCharacter(charCode) Or IsCharacter(charCode2) Or IsCharacter(charCode3) Or IsCharacter(charCode4) Or IsCharacter(charCode5)
        End Function

        Private Function IsSingleCharacter(ByRef charCode As Integer) As Boolean
            ' True only for a lone occurrence, so in a""b" the pair is stepped over and the final
            ' quote ends the read.
            Return CALCode(OffSet) = charCode And CALCode(OffSet + 1) <> charCode
        End Function

        ''' <summary>
        ''' Does not advance first, so a cursor already on content stays where it is.
        ''' </summary>
        Friend Sub GotoFirstCharacter()
            Do While IsCharacter(13) Or IsCharacter(10) Or IsCharacter(32)
                OffSet += 1
            Loop
        End Sub

        Friend Sub GotoNextCharacter()
            ' Always leaves the current byte first, even when it is content, then skips CR, LF and
            ' spaces.
            OffSet += 1
            Do While IsCharacter(13) Or IsCharacter(10) Or IsCharacter(32)
                OffSet += 1
            Loop
        End Sub

        Friend Sub SkipSpace()
            ' Leaves the current byte first, then skips spaces only; line breaks stop it.
            OffSet += 1
            Do While IsCharacter(32)
                OffSet += 1
            Loop
        End Sub

        Friend Sub SkipLineEnding()
            Do Until AtLineEnd()
                OffSet += 1
            Loop
            SkipLineBreak()
        End Sub

        Friend Sub SkipToLineEnd()
            ' Looks one byte ahead, so the cursor stops on the last content byte of the line and
            ' not on the break.
            Do While CALCode(OffSet + 1) <> 13 And CALCode(OffSet + 1) <> 10
                OffSet += 1
            Loop
        End Sub

        Friend Sub SkipLineBreak()
            ' CRLF is consumed as one break; any other byte, including a lone CR or LF, advances
            ' by one.
            If CALCode(OffSet) = 13 And CALCode(OffSet + 1) = 10 Then
                OffSet += 2
            Else
                OffSet += 1
            End If
        End Sub

        ''' <summary>
        ''' Unlike ReadTill, this consumes the stop byte; the result leaves it out and the cursor
        ''' ends just past it.
        ''' </summary>
        Friend Function Read(ByRef stopCharacter As Integer, ByRef stopCharacter2 As Integer) As String
            Dim start As Integer = OffSet
            Do Until IsCharacter(stopCharacter, stopCharacter2)
                OffSet += 1
            Loop
            OffSet += 1

            Return BaMid(start, OffSet - start - 1)
        End Function

        ''' <summary>
        ''' Called with the cursor just past the opening quote. Doubled quotes are stepped over two
        ''' bytes at a time and collapsed afterwards, so He said ""hi""" gives He said "hi" with the
        ''' cursor after the closing quote.
        ''' </summary>
        Private Function ReadEscaped(ByRef quote As Integer) As String
            Dim start As Integer = OffSet
            Do Until IsSingleCharacter(quote)
                If IsCharacter(quote) Then
                    OffSet += 2
                Else
                    OffSet += 1
                End If
            Loop
            OffSet += 1

            Dim store As String = BaMid(start, OffSet - start - 1)
            store = Replace(store, ChrW(quote) & ChrW(quote), ChrW(quote))
            Return store
        End Function

        ''' <summary>
        ''' Leaves the cursor on the stop byte, and the result leaves it out; if the cursor is
        ''' already on it, the result is empty.
        ''' </summary>
        Friend Function ReadTill(ByRef stopCharacter As Integer) As String
            Dim start As Integer = OffSet
            Do Until IsCharacter(stopCharacter)
                OffSet += 1
            Loop
            Return BaMid(start, OffSet - start)
        End Function

        Friend Function ReadTill(ByRef stopCharacter As Integer, ByRef stopCharacter2 As Integer) As String
            Dim start As Integer = OffSet
            Do Until IsCharacter(stopCharacter, stopCharacter2)
                OffSet += 1
            Loop
            Return BaMid(start, OffSet - start)
        End Function

        Friend Function ReadTill(ByRef stopCharacter As Integer, ByRef stopCharacter2 As Integer, ByRef stopCharacter3 As Integer) As String
            Dim start As Integer = OffSet
            Do Until IsCharacter(stopCharacter, stopCharacter2, stopCharacter3)
                OffSet += 1
            Loop
            Return BaMid(start, OffSet - start)
        End Function

        Friend Function ReadTill(ByRef stopCharacter As Integer, ByRef stopCharacter2 As Integer, ByRef stopCharacter3 As Integer, ByRef stopCharacter4 As Integer) As String
            Dim start As Integer = OffSet
            Do Until IsCharacter(stopCharacter, stopCharacter2, stopCharacter3, stopCharacter4)
                OffSet += 1
            Loop
            Return BaMid(start, OffSet - start)
        End Function

        Friend Function ReadTill(ByRef stopCharacter As Integer, ByRef stopCharacter2 As Integer, ByRef stopCharacter3 As Integer, ByRef stopCharacter4 As Integer, ByRef stopCharacter5 As Integer) As String
            Dim start As Integer = OffSet
            Do Until IsCharacter(stopCharacter, stopCharacter2, stopCharacter3, stopCharacter4, stopCharacter5)
                OffSet += 1
            Loop
            Return BaMid(start, OffSet - start)
        End Function

        ''' <summary>
        ''' Same as ReadEscaped, except the cursor stays on the closing quote, so the caller must
        ''' step past it.
        ''' </summary>
        Friend Function ReadEscapedTerm(ByRef quote As Integer) As String
            Dim start As Integer = OffSet
            Do Until IsSingleCharacter(quote)
                If IsCharacter(quote) Then
                    OffSet += 2
                Else
                    OffSet += 1
                End If
            Loop

            Dim store As String = BaMid(start, OffSet - start)
            store = Replace(store, ChrW(quote) & ChrW(quote), ChrW(quote))
            Return store
        End Function

        ''' <summary>
        ''' Reads up to a lone closeCharacter, which stays under the cursor, and may span lines.
        ''' Doubled close bytes are literals. Line breaks are dropped and each continuation line
        ''' loses indent leading bytes before reading goes on.
        ''' </summary>
        Private Function ReadBlock(indent As Integer, ByRef closeCharacter As Integer) As String
            Dim start As Integer = OffSet
            Dim sb As StringBuilder = Nothing
            Dim part As String
            Dim result As String

            Do Until IsSingleCharacter(closeCharacter)
                If IsCharacter(closeCharacter) Then
                    OffSet += 2
                Else
                    OffSet += 1
                End If

                ' The line end is checked after each step, so a block that breaks is gathered
                ' piece by piece into sb, while a one-line block never creates it.
                If AtLineEnd() Then
                    If IsNothing(sb) Then
                        sb = New StringBuilder
                    End If
                    part = BaMid(start, OffSet - start)
                    ' Each piece has its doubled close bytes collapsed before being joined,
                    ' because the break is skipped before the next piece starts.
                    sb.Append(Replace(part, ChrW(closeCharacter) & ChrW(closeCharacter), ChrW(closeCharacter)))
                    SkipLineBreak()
                    OffSet += indent
                    start = OffSet
                End If
            Loop

            If IsNothing(sb) Then
                result = BaMid(start, OffSet - start)
                result = Replace(result, ChrW(closeCharacter) & ChrW(closeCharacter), ChrW(closeCharacter))
            Else
                part = BaMid(start, OffSet - start)
                sb.Append(Replace(part, ChrW(closeCharacter) & ChrW(closeCharacter), ChrW(closeCharacter)))
                result = sb.ToString()
            End If
            Return result
        End Function

        Private Function ReadEscapedTerm(ByRef quote As Integer, ByRef stopCharacter As Integer) As String
            Dim start As Integer = OffSet
            ' Stops at whichever of quote or stopCharacter first appears alone; a doubled one of
            ' either kind is stepped over as a literal pair, and the cursor stays on the stopping
            ' byte.
            Do While Not IsSingleCharacter(quote) And Not IsSingleCharacter(stopCharacter)
                If IsCharacter(quote) Or IsCharacter(stopCharacter) Then
                    OffSet += 2
                Else
                    OffSet += 1
                End If
            Loop

            Dim store As String = BaMid(start, OffSet - start)
            store = Replace(store, ChrW(quote) & ChrW(quote), ChrW(quote))
            ' Both kinds of doubled pair are collapsed, so with ';' as stop, "a;;b;" gives "a;b".
            store = Replace(store, ChrW(stopCharacter) & ChrW(stopCharacter), ChrW(stopCharacter))
            Return store
        End Function

        Friend Function ActiveCharacter() As Byte
            ' Returns the raw byte at the cursor without moving it.
            Return Me.CALCode(Me.OffSet)
        End Function

        ''' <summary>
        ''' Either CR or LF counts, so on a CRLF this is true at both bytes.
        ''' </summary>
        Friend Function AtLineEnd() As Boolean
            Return CALCode(OffSet) = 13 Or CALCode(OffSet) = 10
        End Function

        Friend Function ReadCharAt(ByRef index As Integer) As String
            ' Reads at any index without moving the cursor, and maps the byte value straight to a
            ' character, without the decoding BaMid uses.
            Return ChrW(CALCode(index))
        End Function

        Private Function BaMid(startPos As Integer, length As Integer) As String
            ' Bytes are decoded with Encoding.Default, so text outside ASCII depends on the
            ' platform's default encoding, and length counts bytes, not characters.
            Return Encoding.Default.GetString(CALCode, startPos, length)
        End Function
    End Class
End Namespace
