#Region " Namespaces "

Imports ActiproSoftware.Text.Lexing

#End Region

''' <summary>
''' Represents a lexer for a specific language.
''' </summary>
Friend NotInheritable Class NullLexer
    Implements ILexer

#Region " Properties "

    Public ReadOnly Property Key As String Implements ILexer.Key
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>The lexer emits no tokens, so it has no token IDs.</summary>
    Public ReadOnly Property TokenIdProvider As ITokenIdProvider Implements ILexer.TokenIdProvider
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region " Parse "

    ''' <summary>
    ''' Emits nothing to the target and reports the whole range as lexed.
    ''' </summary>
    Public Function Parse(ByVal snapshotRange As ActiproSoftware.Text.TextSnapshotRange, ByVal parseTarget As ILexerTarget) As ActiproSoftware.Text.TextRange Implements ILexer.Parse
        Return New ActiproSoftware.Text.TextRange(snapshotRange.StartOffset, snapshotRange.EndOffset)
    End Function

#End Region

End Class
