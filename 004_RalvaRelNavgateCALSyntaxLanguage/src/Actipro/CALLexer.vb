#Region "Namespaces"

Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Lexing
Imports ActiproSoftware.Text.Lexing.Implementation
Imports CALTokens = RalvaRel.Navgate.Parsing.Compiler.Tokens

#End Region

Namespace Actipro

''' <summary>
''' The C/AL lexer: the parser library's tokens of the text, each classified into a lexical state of
''' CalLexicalStateIds.
''' </summary>
Friend NotInheritable Class CALLexer
    Implements ILexer

#Region " Private Members "

    ''' <summary>One scope-state node for each lexical state of CalLexicalStateIds, by its id.</summary>
    Private ReadOnly stateNodes As New Dictionary(Of Integer, ILexicalScopeStateNode)

#End Region

    Public Sub New()
        Dim ids As New CalLexicalStateIds()
        For id As Integer = ids.MinId To ids.MaxId
            If ids.GetKey(id) IsNot Nothing Then
                Me.stateNodes(id) = New LexicalScopeStateNode(Nothing, New LexicalState(id, ids.GetKey(id)), Nothing)
            End If
        Next
    End Sub

#Region " Properties "

    Public ReadOnly Property Key As String Implements ILexer.Key
        Get
            Return GetType(CALLexer).Name
        End Get
    End Property

    ''' <summary>The token ids are the lexical state ids, which the language serves as CalLexicalStateIds.</summary>
    Public ReadOnly Property TokenIdProvider As ITokenIdProvider Implements ILexer.TokenIdProvider
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region " Parse "

    ''' <summary>
    ''' Hands the tokens of the snapshot from the target's start offset on to the target, each with the
    ''' node of its lexical state, until the target wants no more or the text ends.
    ''' </summary>
    Public Function Parse(ByVal snapshotRange As TextSnapshotRange, ByVal parseTarget As ILexerTarget) As TextRange Implements ILexer.Parse
        Dim startOffset As Integer = snapshotRange.StartOffset
        parseTarget.OnPreParse(startOffset)
        Dim snapshot As ITextSnapshot = snapshotRange.Snapshot
        Dim endOffset As Integer = startOffset
        ' The text is read from its start, as a comment or code may open before the start offset.
        For Each token In Classify(snapshot.GetText(LineTerminator.Newline))
            If token(1) <= startOffset Then Continue For
            Dim node As ILexicalScopeStateNode = Me.stateNodes(token(2))
            endOffset = token(1)
            If Not parseTarget.OnTokenParsed(New CALToken(node.LexicalState, token(0), token(1) - token(0), snapshot.OffsetToPosition(token(0)), snapshot.OffsetToPosition(token(1))), node) Then
                Exit For
            End If
        Next
        parseTarget.OnPostParse(endOffset)
        Return New TextRange(startOffset, endOffset)
    End Function

    ''' <summary>
    ''' The tokens of the text as start offset, end offset and lexical state. Code (the block after
    ''' the word CODE, and a trigger from a BEGIN that ends its line to its END) is read as one run of
    ''' the parser library's tokens, in which braces enclose comments. Elsewhere the text is the
    ''' object's own: its braces are symbols, and a token ends with its line.
    ''' </summary>
    Private Shared Iterator Function Classify(ByVal text As String) As IEnumerable(Of Integer())
        Dim offset As Integer = 0
        Dim inCode As Boolean = False
        ' The code is the CODE block, which its closing brace ends, not a trigger.
        Dim inBlock As Boolean = False
        ' The BEGINs and CASEs of a trigger that no END has closed yet.
        Dim depth As Integer = 0
        ' The word CODE was read, so the next brace opens the CODE block.
        Dim afterCodeWord As Boolean = False
        Do
            Dim restart As Integer = -1
            For Each token In RalvaRel.Navgate.Parsing.Parsing.Parser.Tokenize(text.Substring(offset))
                Dim start As Integer = offset + token.StartOffset
                Dim tokenEnd As Integer = offset + token.EndOffset
                Dim state As Integer = StateId(token)
                If inCode AndAlso inBlock Then
                    If token.Id = CALTokens.TokenId.AssertError AndAlso token.Text = "}" Then
                        inCode = False
                        state = CalLexicalStateIds.Symbol
                    End If
                ElseIf inCode Then
                    If token.Id = CALTokens.TokenId.Begin OrElse token.Id = CALTokens.TokenId.Case Then depth += 1
                    If token.Id = CALTokens.TokenId.End Then depth -= 1
                    inCode = depth > 0
                ElseIf token.Id = CALTokens.TokenId.MultiLineCommentText Then
                    ' A brace of the object; the text after it is read again.
                    Yield {start, start + 1, CalLexicalStateIds.Symbol}
                    inCode = afterCodeWord
                    inBlock = afterCodeWord
                    afterCodeWord = False
                    restart = start + 1
                    Exit For
                Else
                    Dim lineEnd As Integer = text.IndexOf(vbLf, start)
                    If lineEnd < 0 Then lineEnd = text.Length
                    If start < lineEnd AndAlso lineEnd < tokenEnd Then
                        Yield {start, lineEnd, state}
                        restart = lineEnd
                        Exit For
                    End If
                    If token.Id = CALTokens.TokenId.AssertError Then state = CalLexicalStateIds.Symbol
                    If token.Id = CALTokens.TokenId.Begin AndAlso text.Substring(tokenEnd, lineEnd - tokenEnd).Trim() = "" Then
                        inCode = True
                        inBlock = False
                        depth = 1
                    End If
                    If token.Id <> CALTokens.TokenId.Whitespace AndAlso token.Id <> CALTokens.TokenId.NewLine Then
                        afterCodeWord = token.Id = CALTokens.TokenId.Identifier AndAlso token.Text = "CODE"
                    End If
                End If
                Yield {start, tokenEnd, state}
            Next
            If restart < 0 Then Return
            offset = restart
        Loop
    End Function

    ''' <summary>
    ''' The lexical state of a token: comments, strings, numbers and identifiers by their id, the words
    ''' of Compiler.Keywords as keywords, operators as operators and the other punctuation as symbols.
    ''' </summary>
    Private Shared Function StateId(ByVal token As CALTokens.IToken) As Integer
        Select Case token.Id
            Case CALTokens.TokenId.SingleLineCommentText, CALTokens.TokenId.MultiLineCommentText
                Return CalLexicalStateIds.Comment
            Case CALTokens.TokenId.Text
                Return CalLexicalStateIds.StringLiteral
            Case CALTokens.TokenId.Integer, CALTokens.TokenId.Decimal, CALTokens.TokenId.Date, CALTokens.TokenId.Time, CALTokens.TokenId.DateTime
                Return CalLexicalStateIds.Number
            Case CALTokens.TokenId.Identifier
                Return CalLexicalStateIds.Identifier
            Case CALTokens.TokenId.Whitespace, CALTokens.TokenId.NewLine, CALTokens.TokenId.AssertError
                Return CalLexicalStateIds.Default
        End Select
        If Char.IsLetter(token.Text, 0) Then
            Return CalLexicalStateIds.Keyword
        ElseIf token.Type = CALTokens.TokenType.Operator OrElse token.Type = CALTokens.TokenType.Assignment Then
            Return CalLexicalStateIds.Operator
        End If
        Return CalLexicalStateIds.Symbol
    End Function

#End Region

#Region " CALToken "

    ''' <summary>
    ''' A token of the text, with the id and key of its lexical state.
    ''' </summary>
    Private NotInheritable Class CALToken
        Inherits TokenBase

        Private ReadOnly state As ILexicalState

        Public Sub New(ByVal state As ILexicalState, ByVal startOffset As Integer, ByVal length As Integer, ByVal startPosition As TextPosition, ByVal endPosition As TextPosition)
            MyBase.New(startOffset, length, startPosition, endPosition)
            Me.state = state
        End Sub

        Public Overrides ReadOnly Property Id As Integer
            Get
                Return Me.state.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Key As String
            Get
                Return Me.state.Key
            End Get
        End Property

    End Class

#End Region

End Class

End Namespace
