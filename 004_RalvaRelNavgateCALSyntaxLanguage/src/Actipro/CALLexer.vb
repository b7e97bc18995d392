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
        ' The text is read from its start, as a comment may open before the start offset.
        For Each token In RalvaRel.Navgate.Parsing.Parsing.Parser.Tokenize(snapshot.GetText(LineTerminator.Newline))
            If token.EndOffset <= startOffset Then Continue For
            Dim node As ILexicalScopeStateNode = Me.stateNodes(StateId(token))
            endOffset = token.EndOffset
            If Not parseTarget.OnTokenParsed(New CALToken(node.LexicalState, token.StartOffset, token.EndOffset - token.StartOffset, snapshot.OffsetToPosition(token.StartOffset), snapshot.OffsetToPosition(token.EndOffset)), node) Then
                Exit For
            End If
        Next
        parseTarget.OnPostParse(endOffset)
        Return New TextRange(startOffset, endOffset)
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

        Public Sub New(ByVal state2 As ILexicalState, ByVal startOffset As Integer, ByVal length As Integer, ByVal startPosition As TextPosition, ByVal endPosition As TextPosition)
            MyBase.New(startOffset, length, startPosition, endPosition)
            Me.state = state2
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
