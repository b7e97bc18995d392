Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

''' <summary>
''' The tokens that the editor's lexer classifies, through Parser.Tokenize.
''' </summary>
Public Class TokenizeTests

    <Fact>
    Public Sub CommentLeftOpenAtTheEndRunsToTheEnd()
        Dim tokens = RalvaRel.Navgate.Parsing.Parsing.Parser.Tokenize("Total := 1; { open").ToList()
        Assert.Equal(TokenId.MultiLineCommentText, tokens.Last().Id)
        Assert.Equal(12, tokens.Last().StartOffset)
        Assert.Equal(18, tokens.Last().EndOffset)
    End Sub

End Class
