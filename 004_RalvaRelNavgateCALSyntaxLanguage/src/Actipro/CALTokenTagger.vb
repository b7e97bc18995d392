Imports ActiproSoftware.Text.Lexing
Imports ActiproSoftware.Text.Tagging.Implementation

Namespace Actipro

''' <summary>
''' The token tagger of the language: classifies CALLexer's tokens by their lexical state, for the
''' highlighting styles that CAL registers.
''' </summary>
Friend NotInheritable Class CALTokenTagger
    Inherits TokenTagger

    Public Sub New(ByVal document As ICodeDocument)
        MyBase.New(document)
    End Sub

    ''' <summary>
    ''' Token ids are CalLexicalStateIds values, because CALToken reports the id of its lexical
    ''' state. Default and Symbol tokens fall through to Nothing, so whitespace, the object's braces
    ''' and other punctuation get no classification and therefore no highlighting style.
    ''' </summary>
    Public Overrides Function ClassifyToken(ByVal token As IToken) As IClassificationType
        Select Case token.Id
            Case CalLexicalStateIds.Comment
                Return ClassificationTypes.Comment
            Case CalLexicalStateIds.StringLiteral
                Return ClassificationTypes.String
            Case CalLexicalStateIds.Number
                Return ClassificationTypes.Number
            Case CalLexicalStateIds.Identifier
                Return ClassificationTypes.Identifier
            Case CalLexicalStateIds.Keyword
                Return ClassificationTypes.Keyword
            Case CalLexicalStateIds.Operator
                Return ClassificationTypes.Operator
        End Select
        Return Nothing
    End Function

End Class

End Namespace
